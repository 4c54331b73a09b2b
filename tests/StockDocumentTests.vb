''' <summary>
''' Checks the consumption, damage and stock adjustment prints: each finds its document by Code and
''' downloads a PDF of its items with outlet and clinic, while an unknown code gives the HTML
''' no-data page.
''' </summary>
Public Class StockDocumentTests
    <Fact>
    Public Sub StockConsumptionPrintsItsItems()
        Dim Text As String = PdfText("Page=StockConsump&Code=21&typeval=S", "ConsumptionPrint.pdf")
        ContainsAll(Text, "STOCK CONSUMPTION", "CON/021", "10/11/2026", "Main Pharmacy", "Lake Clinic", "Tablets", "Paracetamol 500mg", "B101", "100.00", "ward use", "Gauze Roll", "G1")
        ' typeval S is a stock consumption, which prints no patient section.
        Assert.DoesNotContain("Patient", Text)
    End Sub

    <Fact>
    Public Sub PatientConsumptionNamesThePatient()
        ' typeval P makes it a patient consumption, adding the patient number and name.
        Dim Text As String = PdfText("Page=StockConsump&Code=22&typeval=P", "ConsumptionPrint.pdf")
        ContainsAll(Text, "PATIENT CONSUMPTION", "CON/022", "Patient ID", "P100", "Patient Name", "Mary Thomas", "Amoxicillin 250mg", "Paracetamol 500mg")
    End Sub

    <Fact>
    Public Sub DamageEntryPrintsItsItems()
        Dim Text As String = PdfText("Page=DamageMedicine&Code=31", "DamageMedicinePrint.pdf")
        ' Each row shows its purchase type, here Purchase and Free.
        ContainsAll(Text, "DAMAGE ENTRY", "DMG/031", "12/11/2026", "Main Pharmacy", "Lake Clinic", "Paracetamol 500mg", "Purchase", "30/06/2027", "B101", "6.00", "Amoxicillin 250mg", "Free", "A22", "10.00")
    End Sub

    <Fact>
    Public Sub StockAdjustmentPrintsItsItems()
        Dim Text As String = PdfText("Page=StockAdj&Code=41", "StockAdjustmentPrint.pdf")
        ContainsAll(Text, "STOCK ADJUSTMENT", "14/11/2026", "Anna", "Main Pharmacy", "Lake Clinic", "Paracetamol 500mg", "30/06/2027", "B101", "Excess", "Amoxicillin 250mg", "A22", "Short")
    End Sub

    <Theory>
    <InlineData("Page=StockConsump&Code=999&typeval=S")>
    <InlineData("Page=DamageMedicine&Code=999")>
    <InlineData("Page=StockAdj&Code=999")>
    Public Sub UnknownDocumentIsNotFound(ByVal Query As String)
        ' Code 999 names no document of any of the three kinds.
        Assert.Contains("No Data Found !", Html(Query))
    End Sub
End Class
