''' <summary>
''' Checks the department issue and online stock pages through the markup their query strings
''' produce. Issue 51 must list its items, showing batch and expiry only where the category keeps
''' them. The stock tests compare one outlet, all outlets, and an item filter that matches nothing.
''' </summary>
Public Class ViewTests
    <Fact>
    Public Sub DepartmentIssueShowsItsItemsInThePage()
        Dim Page As String = Html("Page=DeptIssue&Code=51")
        ' The tablets' category leaves its batch flag unset: their batch and expiry are shown.
        ContainsAll(Page, "City Care Hospital", "Department Issue", "ISS/051", "20/11/2026", "Main Pharmacy", "Lake Clinic", "Casualty", "Hill Clinic",
            "Paracetamol 500Mg", "B101", "30/06/2027", "4.00", "Gauze Roll", "2.00", "$('#imgbtnclose').hide();")
        ' The gauze's category keeps no batch: its batch and expiry stay empty.
        Assert.DoesNotContain(">G1<", Page)
        Assert.DoesNotContain("31/01/2028", Page)
        Assert.DoesNotContain("No Data Found !", Page)
    End Sub

    <Fact>
    Public Sub UnknownDepartmentIssueIsNotFound()
        Assert.Contains("Item Details Not Found.", Html("Page=DeptIssue&Code=999"))
    End Sub

    ''' <summary>
    ''' Builds the stock query from the outlet code and an optional item filter, leaving category,
    ''' alias and mode empty.
    ''' </summary>
    Private Function StockView(ByVal Outlet As String, ByVal Optional Item As String = "") As String
        Return Html("Page=OnlineStockReport&Code=" & Outlet & "&catCode=&item=" & Item & "&ItmAlias=&mode=")
    End Function

    <Fact>
    Public Sub OnlineStockOfOneOutletHasItsHeading()
        Dim Page As String = StockView("O1")
        ContainsAll(Page, "Outlet - MAIN PHARMACY", "Tablets", "Paracetamol 500mg", "PARA500", "100.000", "Amoxicillin 250mg", "Gauze Roll", "$('#divLoadMessage').show();", "$('#divLoadMessage').hide();")
        ' With one outlet each item must appear once, so a repeated row fails here.
        Assert.Single(Regex.Matches(Page, "Paracetamol 500mg"))
    End Sub

    <Fact>
    Public Sub OnlineStockOfAllOutletsListsEachOutlet()
        Dim Page As String = StockView("--All--")
        ' With all outlets the outlet heading is dropped and the tablet appears once per outlet,
        ' here twice.
        Assert.DoesNotContain("Outlet - ", Page)
        Assert.Equal(2, Regex.Matches(Page, "Paracetamol 500mg").Count)
        Assert.Contains(">30.000<", Page)
    End Sub

    <Fact>
    Public Sub OnlineStockWithNoMatchIsNotFound()
        Assert.Contains("Item Details Not Found.", StockView("--All--", "Nothing"))
    End Sub
End Class
