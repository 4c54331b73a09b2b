''' <summary>
''' Checks the store return view: return 7 yields a PDF whose text holds its header and both items,
''' while an unknown code gives the not-found message.
''' </summary>
Public Class StoreReturnTests
    <Fact>
    Public Sub StoreReturnPrintsItsItems()
        Dim Text As String = PdfText("Page=StoreReturn&Code=7", "RequisitionPrint.pdf")
        ContainsAll(Text, "STORE RETURN", "RET/007", "05/11/2026", "Main Pharmacy", "Central Store", "Ben", "Near expiry",
            "Paracetamol 500mg", "B101", "30/06/2027", "2.000", "Amoxicillin 250mg", "A22", "5.000")
    End Sub

    <Fact>
    Public Sub UnknownReturnIsNotFound()
        Assert.Contains("No Data Found !", Html("Page=StoreReturn&Code=999"))
    End Sub
End Class
