''' <summary>
''' Checks requisition prints: Type S prints a store requisition with the hospital header and items,
''' Type P a pharmacy one, and a number not sent to that destination gives no data.
''' </summary>
Public Class RequisitionTests
    <Fact>
    Public Sub StoreRequisitionOfOneCharacterCodePrintsItsItems()
        Dim Text As String = PdfText("Page=StoreReq&Code=1&Type=S", "RequisitionPrint.pdf")
        ContainsAll(Text, "City Care Hospital", "12 Lake Road, Kochi", "STORE REQUISITION", "REQ/001", "02/11/2026", "Main Pharmacy", "Central Store", "Anna", "High", "Specific",
            "PARA500", "Paracetamol 500mg", "AMOX250", "Amoxicillin 250mg", "urgent", "Printed by anna")
        Assert.DoesNotContain("Qty Req. (Nos)", Text)
    End Sub

    <Fact>
    Public Sub PharmacyRequisitionGoesToThePharmacy()
        Dim Text As String = PdfText("Page=StoreReq&Code=12&Type=P", "RequisitionPrint.pdf")
        ContainsAll(Text, "PHARMACY REQUISITION", "REQ/012", "Ward Pharmacy", "Low", "Based on Sales", "Gauze Roll", "Paracetamol 500mg")
        Assert.DoesNotContain("Central Store", Text)
    End Sub

    <Theory>
    <InlineData("Page=StoreReq&Code=999&Type=S")>
    <InlineData("Page=StoreReq&Code=12&Type=S")>
    Public Sub RequisitionNotSentThereIsNotFound(ByVal Query As String)
        ' Requisition 12 was sent to the pharmacy, so with Type S the SRM_REQTO filter matches
        ' nothing; 999 matches no requisition.
        Assert.Contains("No Data Found !", Html(Query))
    End Sub
End Class
