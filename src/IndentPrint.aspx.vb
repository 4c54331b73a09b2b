Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Text

Imports Cylaza.Mediware.CAS.SqlDataLayer
Imports Cylaza.Mediware.PdfGenerator
Imports System.IO
Imports System.Reflection

Partial Class IndentPrint
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Decimal places for inventory amounts. Page_Load sets it from hospital settings on every
    ''' request, before any print method runs. Only the SellingRate column of the store return print
    ''' reads it.
    ''' </summary>
    Dim InveDecimal As Integer
    ''' <summary>
    ''' Page-level business object that only Page_Load uses, to read hospital settings. Each print
    ''' method creates its own IndentBLL instance instead.
    ''' </summary>
    Dim _IndentBLL As IndentBLL = New IndentBLL

    ''' <summary>
    ''' Fills the [HospitalName] and [Address] placeholders of a report template from the first row
    ''' returned by HospitalBLL.RetrieveAsDt. The template is passed ByRef, so the caller's own
    ''' variable holds the replaced text afterwards. It always returns True. The department issue
    ''' and online stock prints call it instead of GenFn.HospitalInformation.
    ''' </summary>
    Private Function HospitalInformationIncReport(ByRef _FileData As String) As Boolean
        Dim _HospitalBLL As HospitalBLL
        Dim _HospitalDataTable As DataTable = New DataTable
        _HospitalBLL = New HospitalBLL
        ' The empty table created above is replaced by the one returned here. Every lookup below
        ' reads Rows(0), so at least one hospital row must exist, or indexing raises an exception.
        _HospitalDataTable = _HospitalBLL.RetrieveAsDt

        Dim Address As String = ""
        ' The name is cast straight to String, and CType fails on DBNull, so this column must hold
        ' a value. The address columns below are each tested for DBNull first.
        _FileData = _FileData.Replace("[HospitalName]", CType(_HospitalDataTable.Rows(0)("HospitalName"), String))
        If IsDBNull(_HospitalDataTable.Rows(0)("HospitalAddress1")) = False Then
            Address = CType(_HospitalDataTable.Rows(0)("HospitalAddress1"), String)
        End If
        If IsDBNull(_HospitalDataTable.Rows(0)("HospitalAddress2")) = False Then
            ' Address parts are joined left to right, with a comma added only when text is already
            ' present, so missing parts leave no stray separators. For example, Address1 "Main
            ' Rd", Address2 null and Address3 "City" give "Main Rd,City".
            If Address.Trim.Length > 0 Then
                Address = Address + "," & _HospitalDataTable.Rows(0)("HospitalAddress2")
            Else
                Address = CType(_HospitalDataTable.Rows(0)("HospitalAddress2"), String)
            End If
        End If
        If IsDBNull(_HospitalDataTable.Rows(0)("HospitalAddress3")) = False Then
            If Address.Trim.Length > 0 Then
                Address = Address + "," & _HospitalDataTable.Rows(0)("HospitalAddress3")
            Else
                Address = CType(_HospitalDataTable.Rows(0)("HospitalAddress3"), String)
            End If
        End If
        If IsDBNull(_HospitalDataTable.Rows(0)("HospitalAddress4")) = False Then
            If Address.Trim.Length > 0 Then
                ' The fourth part is joined with a comma and a space, while parts two and three
                ' use a bare comma. So "Main Rd,City" plus "Block 4" becomes "Main Rd,City, Block
                ' 4".
                Address = Address + ", " & _HospitalDataTable.Rows(0)("HospitalAddress4")
            Else
                Address = CType(_HospitalDataTable.Rows(0)("HospitalAddress4"), String)
            End If
        End If
        ' The phone goes on its own HTML line after the address. When no address part exists, the
        ' text still starts with "<br/>Phone: " (no space before the colon), so the phone renders
        ' on a new line below the name.
        If IsDBNull(_HospitalDataTable.Rows(0)("HospitalPhone")) = False Then
            If Address.Trim.Length > 0 Then
                Address = Address + "<br/>Phone : " & _HospitalDataTable.Rows(0)("HospitalPhone")
            Else
                Address = "<br/>Phone: " & _HospitalDataTable.Rows(0)("HospitalPhone")
            End If
        End If
        ' The email follows on another line. With neither address nor phone, the text is just
        ' "Email : " plus the value, with no leading break.
        If IsDBNull(_HospitalDataTable.Rows(0)("HospitalEmail")) = False Then
            If Address.Trim.Length > 0 Then
                Address = Address + "<br/> Email : " & _HospitalDataTable.Rows(0)("HospitalEmail")
            Else
                Address = "Email : " & _HospitalDataTable.Rows(0)("HospitalEmail")
            End If
        End If
        ' The assembled text is HTML rather than plain text, because it can carry <br/> tags. It
        ' replaces every [Address] occurrence in the template.
        _FileData = _FileData.Replace("[Address]", Address)
        Return True
    End Function
    ''' <summary>
    ''' Checks the session, loads decimal settings, then on the first request only dispatches on the
    ''' Page query value to one print routine. Postbacks do nothing beyond the session check and the
    ''' settings read.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim GenFn As New GenFunction
        ' Session validation runs before any data is read, so every print route goes through it,
        ' TransactionView included.
        GenFn.CheckSession()

        ' Settings are read on every request, postbacks included, so InveDecimal is always set
        ' before LoadStoreReturn formats selling rates.
        Dim hospitalsettingDto As IndentHospitalSettingsDto = _IndentBLL.GetHospitalSettings()
        InveDecimal = hospitalsettingDto.HospitalInventoryDecimal
        If Not IsPostBack Then
            ' ToString is called directly on the indexer result, so the Page value must be
            ' present. A value that matches no Case loads nothing, and the page renders without
            ' print content.
            Dim action As String = Request("Page").ToString()
            Select Case action
                Case "StoreReturn"
                    ' Each branch below needs the Code value. An empty Code skips loading, but a
                    ' Code absent from the request fails at ToString, before the length test runs.
                    If Request("Code").ToString.Length > 0 Then
                        LoadStoreReturn(Request("Code").ToString())
                    End If
                Case "StoreReq"
                    ' And is bitwise here between a Boolean and an Integer, so True becomes -1,
                    ' and -1 And the Type length is non-zero exactly when Type is non-empty. For
                    ' Code "12" and Type "P" the test is -1 And 1 = 1, so both values must be
                    ' non-empty to load.
                    If Request("Code").ToString.Length > 0 And Request("Type").ToString.Length Then
                        LoadRequesition(Request("Code").ToString(), Request("Type").ToString())
                    End If
                Case "StockConsump"
                    If Request("Code").ToString.Length > 0 Then
                        ' A typeval of "P" selects patient-wise output. Any other value prints the
                        ' plain stock consumption layout.
                        LoadStockConsump(Request("Code").ToString(), Request("typeval").ToString())
                    End If
                Case "DamageMedicine"
                    If Request("Code").ToString.Length > 0 Then
                        LoadDamageMedicine(Request("Code").ToString())
                    End If
                Case "DeptIssue"
                    ' The department issue is drawn into PrintAreaDiv on the page rather than sent
                    ' as a PDF, so the no-content panel and the close button are hidden before
                    ' loading.
                    DivNoContent.Visible = False
                    RunScript("$('#imgbtnclose').hide();", True)
                    If Request("Code").ToString.Length > 0 Then
                        LoadDeptIssue(Request("Code").ToString())
                    End If
                Case "StockAdj"
                    If Request("Code").ToString.Length > 0 Then
                        LoadStockAdj(Request("Code").ToString())
                    End If
                Case "Report"
                    If Request("Code").ToString.Length > 0 Then
                        ' All and Rights come straight from the query string. LoadStockReport may
                        ' overwrite All from the saved report file, and it compares Rights
                        ' numerically to decide whether rate columns are shown.
                        LoadStockReport(Request("Code").ToString(), Request("All").ToString, Request("Rights").ToString)
                    End If
                Case "OnlineStockReport"
                    If Request("Code").ToString.Length > 0 Then
                        ' The loading message registered here is hidden again by the Finally block
                        ' of LoadOnlineItemStockReport, whatever the load's outcome. Both scripts
                        ' run on document ready in registration order.
                        RunScript("$('#divLoadMessage').show();", True)
                        LoadOnlineItemStockReport(Request("Code").ToString(), Request("catCode").ToString(), Request("item").ToString(), Request("ItmAlias").ToString(), Request("mode").ToString())
                    End If
                Case "TransactionView"
                    ' TransactionView has no Code check, and the raw query values are passed
                    ' through as they are. The From and To dates are validated inside
                    ' IT_GetTransaction.
                    IT_GetTransaction(Request("OuCode"), Request("ActualRateParam"), Request("Type"), Request("FDate"), Request("TDate"), Request("ItCode"), Request("Alias"), Request("Item"))
            End Select

        End If
    End Sub

    ''' <summary>
    ''' Builds a stock adjustment PDF for one adjustment number. It loads the HTML template, fills
    ''' the header placeholders from the first detail row and the session, and renders an item table
    ''' whose columns follow the template's [item List] layout. The final HTML then goes to
    ''' PDFGenerator. The Catch logs and swallows the exception from any failed step, so the caller
    ''' never sees it.
    ''' </summary>
    Private Sub LoadStockAdj(ByVal st_slno As String)
        Dim IndentBLL As New Cylaza.Mediware.CAS.Domain.IndentBLL
        Dim _IndentStockAdjHistoryReturnDto As DataTable = New DataTable
        Dim tem As String = ""
        Dim str As New StringBuilder()

        Dim sr As StreamReader

        Dim PrintTable As PrintTable
        Dim PrintTableList As PrintTableList
        Dim GenFn As GenFunction
        Dim cnt1 As Integer = 0

        GenFn = New GenFunction()

        str.Append("")
        Try
            spTitle.InnerText = "Stock Adjustment "
            ' Templates live under Indent\html below the application root. MapPath("~") gives the
            ' physical root, so this becomes <root>\Indent\html\.
            Dim _ReportFolder = Me.Server.MapPath("~") + "\Indent\html\"
            Dim fi As FileInfo = New FileInfo(_ReportFolder + "StockAdjstmnt.html")
            sr = fi.OpenText
            ' The template text is HTML-decoded right after reading. Entity-encoded markup in the
            ' file therefore becomes literal tags and bracketed placeholders before any Replace
            ' runs.
            tem = Me.Server.HtmlDecode(sr.ReadToEnd)
            sr.Close()
            GenFn.HospitalInformation(tem, "")
            tem = tem.Replace("[ReportHead]", "STOCK ADJUSTMENT")
            ' The header fields come from row 0, and every row of the same table later becomes one
            ' line of the item table, so header and items share one query.
            _IndentStockAdjHistoryReturnDto = IndentBLL.GetStockAdjHistoryDetail(st_slno)
            If _IndentStockAdjHistoryReturnDto.Rows.Count > 0 Then
                If IsDBNull(_IndentStockAdjHistoryReturnDto.Rows(0)("std_date")) = False Then
                    tem = tem.Replace("[Date]", _IndentStockAdjHistoryReturnDto.Rows(0)("std_date"))
                Else
                    tem = tem.Replace("[Date]", "")
                End If
                If IsDBNull(Session("UserName")) = False Then
                    tem = tem.Replace("[User]", StrConv(Session("UserName"), VbStrConv.ProperCase))
                Else
                    tem = tem.Replace("[User]", "")
                End If

                If IsDBNull(Session("IndentOutletName")) = False Then
                    tem = tem.Replace("[Outlet]", StrConv(Session("IndentOutletName"), VbStrConv.ProperCase))
                Else
                    tem = tem.Replace("[Outlet]", "")
                End If

                ' When a hospital code is in session, its description is looked up in the
                ' multi-hospital list and cached in Session("HoName"). The department issue and
                ' consumption prints read that cached value without doing the lookup themselves.
                ' Select(...)(0) needs a row whose MH_CODE matches, or indexing fails and the
                ' Catch logs it.
                If Len(Session("HoCode").ToString.Trim) > 0 Then
                    Dim HoList As DataTable
                    HoList = IndentBLL.GetMultiHospitalList("", "", "")
                    Dim HoName = HoList.Select("MH_CODE='" & Session("HoCode") & "'")(0).Item("MHC_DESC")
                    Session("HoName") = HoName
                End If
                If IsDBNull(Session("HoName")) = False Then
                    tem = tem.Replace("[Clinic]", StrConv(Session("HoName"), VbStrConv.ProperCase))
                Else
                    tem = tem.Replace("[Clinic]", "")
                End If

                ' GenFn.GetPrintTable reads the column layout for the [item List] placeholder from
                ' the template itself. Adding, hiding or reordering columns is therefore done in
                ' the HTML file, and the Fields order drives both the header cells and the body
                ' cells.
                PrintTableList = GenFn.GetPrintTable(tem)
                PrintTable = PrintTableList.GetPrintTable("[item List]")

                str.AppendLine("<table id='tblproList'  cellspacing='0' cellpadding='2' style='" + PrintTable.TableStyle + "'>")
                str.AppendLine("<thead>")
                str.AppendLine("      <tr style='" + PrintTable.HeaderRowStyle + "' >")
                ' Only visible fields get a header cell. The body loop applies the same Visible
                ' test, which keeps the header and row cell counts aligned.
                For Each fld In PrintTable.Fields
                    If fld.Visible Then
                        str.AppendLine("<th style='" + fld.HeaderStyle + PrintTable.HeaderDefaultCellStyle + "'>" + fld.Title + "</th>")
                    End If
                Next
                str.AppendLine("      </tr>")
                str.AppendLine("     </thead>")
                str.AppendLine("     <tbody >")
                ' Select() with no filter returns every row in table order. cnt1 is incremented
                ' before any output, so serial numbers start at 1.
                For Each row In _IndentStockAdjHistoryReturnDto.Select()
                    cnt1 = cnt1 + 1
                    str.AppendLine("<tr style='" + PrintTable.ItemRowStyle + "' >")
                    For Each fld In PrintTable.Fields
                        If fld.Visible Then
                            ' Cells are matched on fld.Id. A visible field whose Id has no Case
                            ' here produces a header cell but no body cell, so a new template
                            ' column needs a matching Case in this list.
                            Select Case fld.Id
                                Case "Sl#"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" + cnt1.ToString + "</td>")
                                Case "Medicine"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" & row.Item("item") & "</td>")
                                Case "ExpiryDate"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" & row.Item("itd_expdate") & "</td>")
                                Case "Batch"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" & row.Item("batch") & "</td>")
                                Case "Qty"
                                    ' Quantities print with zero decimals and no digit grouping,
                                    ' and DBNull counts as 0. For example, 1234.6 prints as "1235"
                                    ' and a null quantity prints as "0".
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" + FormatNumber(CType(If(IsDBNull(row.Item("ITN_QTY")) = True, 0, row.Item("ITN_QTY")), Decimal), 0, TriState.UseDefault, TriState.UseDefault, TriState.False) + "</td>")
                                Case "LooseQty"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" + FormatNumber(CType(If(IsDBNull(row.Item("ITN_LOOSE")) = True, 0, row.Item("ITN_LOOSE")), Decimal), 0, TriState.UseDefault, TriState.UseDefault, TriState.False) + "</td>")
                                Case "ExcessShort"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" & row.Item("adtype") & "</td>")
                            End Select
                        End If
                    Next
                    str.AppendLine("</tr>")
                Next
                str.AppendLine("</tbody></table>")
                ' The same table HTML fills both [item List] and [RequisitionDetails], so a
                ' template may use either placeholder.
                tem = tem.Replace("[item List]", str.ToString())
                tem = tem.Replace("[RequisitionDetails]", str.ToString())
                ' Username, print time and empty remarks are filled last. [Datetime] uses a
                ' 12-hour clock with an AM/PM marker in the pattern dd/MM/yyyy hh:mm:ss tt.
                tem = tem.Replace("[Username]", Session("UserName").ToString)
                tem = tem.Replace("[Datetime]", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt"))
                tem = tem.Replace("[Remarks]", "")
                Dim objgenpdf As New PDFGenerator()

                Dim PrintFileName = "StockAdjustmentPrint.pdf"
                objgenpdf.SourceHtmlString = tem
                ' The PDF is built from the finished HTML string with the given download file
                ' name. Success is judged only by ErrorString after this call returns.
                objgenpdf.GenerateAndDownloadPdf(PrintFileName, False, False)

                ' A non-empty ErrorString means generation failed. In DebugMode the submitted HTML
                ' is saved under Errorlog for inspection. In either mode an exception then carries
                ' the message to this method's own Catch, where it is logged.
                If objgenpdf.ErrorString.Length > 0 Then
                    If objgenpdf.DebugMode = True Then
                        Dim fs As FileStream = Nothing
                        ' The file name includes the time to the second. A second failure in the
                        ' same second finds the existing file and appends to it instead of
                        ' overwriting it.
                        Dim fpath As String = Me.Server.MapPath("../Errorlog/") + "LoadStockAdj_" & DateTime.Now.ToString("dd-MM-yyyy hh-mm-ss") & ".html"
                        If Not File.Exists(fpath) Then
                            fs = File.Create(fpath)
                        Else
                            fs = File.Open(fpath, FileMode.Append)
                        End If
                        Dim sw As StreamWriter = New StreamWriter(fs)
                        sw.Write(tem)
                        sw.Close()
                        fs.Dispose()
                    End If
                    Throw New Exception(objgenpdf.ErrorString)
                End If
            Else
                ' When the adjustment has no rows, no PDF is produced and the page shows the
                ' no-content panel instead.
                DivNoContent.Visible = True
            End If
        Catch ex As Exception
            ' The log entry records the method name, message and requested URL. Nothing is
            ' rethrown, so the page completes normally after a logged failure.
            GenFn.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Renders a department issue as HTML on the page, in PrintAreaDiv, instead of producing a PDF.
    ''' The [Report] placeholder receives only table rows, so the surrounding table markup and
    ''' headers must come from DeptIssue.html.
    ''' </summary>
    Private Sub LoadDeptIssue(ByVal slno As String)
        Dim IndentBLL As New Cylaza.Mediware.CAS.Domain.IndentBLL
        Dim _IndentDeptWiseIssueReturnDto As DataTable = New DataTable
        Dim tem As String = ""
        Dim str As New StringBuilder()
        Dim cnt1 As Integer = 0
        Dim sr As StreamReader

        str.Append("")
        Try
            spTitle.InnerText = "Department Issue "
            Dim _ReportFolder = Me.Server.MapPath("~") + "\Indent\html\"
            Dim fi As FileInfo = New FileInfo(_ReportFolder + "DeptIssue.html")
            sr = fi.OpenText
            tem = Me.Server.HtmlDecode(sr.ReadToEnd)
            sr.Close()
            ' This print fills [HospitalName] and [Address] through the page's own
            ' HospitalInformationIncReport rather than through GenFn.HospitalInformation.
            Me.HospitalInformationIncReport(tem)
            tem = tem.Replace("[ReportHead]", "Department Issue")
            _IndentDeptWiseIssueReturnDto = IndentBLL.GetDeptWiseIssueItemDetails(slno)
            ' With no issue rows the template is discarded and only a not-found message is shown.
            ' Exit Sub inside the Try simply leaves the method.
            If _IndentDeptWiseIssueReturnDto.Rows.Count = 0 Then
                tem = "<div style='margin-top:10px' class='cssNoContent'>Item Details Not Found.</div>"
                PrintAreaDiv.InnerHtml = tem
                Exit Sub
            Else
                Dim k3 As Integer = 0

                If IsDBNull(_IndentDeptWiseIssueReturnDto.Rows(0)("im_no")) = False Then
                    tem = tem.Replace("[DocNo]", _IndentDeptWiseIssueReturnDto.Rows(0)("im_no"))
                Else
                    tem = tem.Replace("[DocNo]", "")
                End If
                If IsDBNull(_IndentDeptWiseIssueReturnDto.Rows(0)("imd_date")) = False Then
                    ' The issue date is cast to DateTime and printed as dd/MM/yyyy. A value that
                    ' cannot be cast throws, and the Catch logs it.
                    tem = tem.Replace("[Date]", New GenFunction().GetDateString(CType(_IndentDeptWiseIssueReturnDto.Rows(0)("imd_date"), DateTime), "dd/MM/yyyy"))
                Else
                    tem = tem.Replace("[Date]", "")
                End If
                If IsDBNull(Session("IndentOutletName")) = False Then
                    tem = tem.Replace("[FromOutlet]", StrConv(Session("IndentOutletName"), VbStrConv.ProperCase))
                Else
                    tem = tem.Replace("[FromOutlet]", "")
                End If

                ' [Clinic] relies on Session("HoName") having been cached earlier, for example by
                ' a stock adjustment print. This method does not do the hospital lookup itself.
                If IsDBNull(Session("HoName")) = False Then
                    tem = tem.Replace("[Clinic]", StrConv(Session("HoName"), VbStrConv.ProperCase))
                Else
                    tem = tem.Replace("[Clinic]", "")
                End If
                ' The destination outlet and clinic come from the first issue row rather than the
                ' session, and are proper-cased like the source outlet.
                If IsDBNull(_IndentDeptWiseIssueReturnDto.Rows(0)("toutlet")) = False Then
                    tem = tem.Replace("[ToOutlet]", StrConv(_IndentDeptWiseIssueReturnDto.Rows(0)("toutlet"), VbStrConv.ProperCase))
                Else
                    tem = tem.Replace("[ToOutlet]", "")
                End If
                If IsDBNull(_IndentDeptWiseIssueReturnDto.Rows(0)("ToClinic")) = False Then
                    tem = tem.Replace("[ToClinic]", StrConv(_IndentDeptWiseIssueReturnDto.Rows(0)("ToClinic"), VbStrConv.ProperCase))
                Else
                    tem = tem.Replace("[ToClinic]", "")
                End If

                ' Quantities on this print use HospitalDecimal from hospital settings, not the
                ' page's InveDecimal.
                Dim _hospitalData = IndentBLL.GetHospitalSettings()
                Dim hosdec As Integer = _hospitalData.HospitalDecimal

                For k3 = 0 To _IndentDeptWiseIssueReturnDto.Rows.Count - 1
                    str.AppendLine("<tr>")
                    ' The serial is cnt1 + 1 because cnt1 is incremented at the end of each row,
                    ' giving 1, 2, 3 in row order.
                    str.AppendLine("<td style='text-align:right;padding-right: 1%;' class='vsbRow0'>" + (cnt1 + 1).ToString + "</td>")
                    If IsDBNull(_IndentDeptWiseIssueReturnDto.Rows(k3)("item")) = False Then
                        str.AppendLine("<td style='text-align:left' class='vsbRow1'>" + StrConv(_IndentDeptWiseIssueReturnDto.Rows(k3)("item"), VbStrConv.ProperCase) + "</td>")
                    Else
                        str.AppendLine("<td style='text-align:left' class='vsbRow1'></td>")
                    End If

                    ' When the item category's MCC_BATCHRQD is "N", the batch and expiry cells are
                    ' printed empty whether or not values exist, keeping the columns aligned.
                    ' AndAlso skips the comparison when the flag is DBNull, and such rows take the
                    ' branch that prints batch and expiry.
                    If (IsDBNull(_IndentDeptWiseIssueReturnDto.Rows(k3)("MCC_BATCHRQD")) = False AndAlso _IndentDeptWiseIssueReturnDto.Rows(k3)("MCC_BATCHRQD") = "N") Then
                        If IsDBNull(_IndentDeptWiseIssueReturnDto.Rows(k3)("batch")) = False Then
                            str.AppendLine("<td style='text-align:left' class='vsbRow3'></td>")
                        Else
                            str.AppendLine("<td style='text-align:left' class='vsbRow3'></td>")
                        End If
                        If IsDBNull(_IndentDeptWiseIssueReturnDto.Rows(k3)("itd_expdate")) = False Then
                            str.AppendLine("<td style='text-align:left' class='vsbRow2'></td>")
                        Else
                            str.AppendLine("<td style='text-align:left' class='vsbRow2'></td>")
                        End If
                    Else
                        If IsDBNull(_IndentDeptWiseIssueReturnDto.Rows(k3)("batch")) = False Then
                            ' Batch numbers print in upper case, so "ab12x" appears as "AB12X".
                            str.AppendLine("<td style='text-align:left' class='vsbRow3'>" + StrConv(_IndentDeptWiseIssueReturnDto.Rows(k3)("batch"), VbStrConv.Uppercase) + "</td>")

                        Else
                            str.AppendLine("<td style='text-align:left' class='vsbRow3'></td>")
                        End If
                        If IsDBNull(_IndentDeptWiseIssueReturnDto.Rows(k3)("itd_expdate")) = False Then

                            str.AppendLine("<td style='text-align:left' class='vsbRow2'>" + New GenFunction().GetDateString(_IndentDeptWiseIssueReturnDto.Rows(k3)("itd_expdate"), "dd/MM/yyyy ") + "</td>")
                        Else
                            str.AppendLine("<td style='text-align:left' class='vsbRow2'></td>")
                        End If
                    End If
                    ' Issue and loose quantities use hosdec decimals with no digit grouping, and
                    ' DBNull counts as 0. With hosdec 2, a quantity of 5 prints as "5.00".
                    str.AppendLine("<td style='text-align:right;padding-right: 1%;' class='vsbRow4'>" + FormatNumber(CType(If(IsDBNull(_IndentDeptWiseIssueReturnDto.Rows(k3)("issueqty")) = True, 0, _IndentDeptWiseIssueReturnDto.Rows(k3)("issueqty")), Decimal), hosdec, TriState.UseDefault, TriState.UseDefault, TriState.False) + "</td>")
                    str.AppendLine("<td style='text-align:right;padding-right: 1%;' class='vsbRow5'>" + FormatNumber(CType(If(IsDBNull(_IndentDeptWiseIssueReturnDto.Rows(k3)("looseqty")) = True, 0, _IndentDeptWiseIssueReturnDto.Rows(k3)("looseqty")), Decimal), hosdec, TriState.UseDefault, TriState.UseDefault, TriState.False) + "</td>")
                    cnt1 = cnt1 + 1
                    str.AppendLine("</tr>")
                Next

                ' The page receives content only here. An exception before this line leaves
                ' PrintAreaDiv unchanged, and the failure is only logged.
                tem = tem.Replace("[Report]", str.ToString())
                PrintAreaDiv.InnerHtml = tem
            End If
        Catch ex As Exception
            Dim GenFn As New GenFunction
            GenFn.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a damage entry PDF for one entry number with the same flow as the stock adjustment
    ''' print. It loads the template, fills the header placeholders from row 0, renders the item
    ''' table from the template's [item List] layout, and passes the HTML to PDFGenerator. The Catch
    ''' logs any failure.
    ''' </summary>
    Private Sub LoadDamageMedicine(ByVal slno As String)
        Dim IndentBLL As New Cylaza.Mediware.CAS.Domain.IndentBLL
        Dim _IndentDamageEntryReturnDto As DataTable = New DataTable
        Dim tem As String = ""
        Dim str As New StringBuilder()

        Dim sr As StreamReader

        Dim PrintTable As PrintTable
        Dim PrintTableList As PrintTableList
        Dim GenFn As GenFunction
        Dim cnt1 As Integer = 0

        GenFn = New GenFunction()
        Dim tempFromOutlet As String = ""
        str.Append("")
        Try
            spTitle.InnerText = "Damage Entry  "
            Dim _ReportFolder = Me.Server.MapPath("~") + "\Indent\html\"
            Dim fi As FileInfo = New FileInfo(_ReportFolder + "DamageMedicine.html")
            sr = fi.OpenText
            tem = Me.Server.HtmlDecode(sr.ReadToEnd)
            sr.Close()
            GenFn.HospitalInformation(tem, "")
            tem = tem.Replace("[ReportHead]", "DAMAGE ENTRY")
            _IndentDamageEntryReturnDto = IndentBLL.GetDamageItemItemDetails(slno)
            If _IndentDamageEntryReturnDto.Rows.Count > 0 Then
                If IsDBNull(_IndentDamageEntryReturnDto.Rows(0)("dm_no")) = False Then
                    tem = tem.Replace("[ReqNo]", _IndentDamageEntryReturnDto.Rows(0)("dm_no"))
                Else
                    tem = tem.Replace("[ReqNo]", "")
                End If
                Dim dDate As DateTime

                If IsDBNull(_IndentDamageEntryReturnDto.Rows(0)("dmd_date")) = False Then
                    ' The stored date is parsed by GenFn.ConvertToDate with the pattern dd/MM/yyyy
                    ' into dDate, and GetDateString then formats dDate for [ReqDate].
                    GenFn.ConvertToDate(_IndentDamageEntryReturnDto.Rows(0)("dmd_date"), dDate, "dd/MM/yyyy")
                    tem = tem.Replace("[ReqDate]", GenFn.GetDateString(dDate, "dd/MM/yyyy "))
                Else
                    tem = tem.Replace("[ReqDate]", "")
                End If

                If IsDBNull(Session("IndentOutletName")) = False Then
                    tem = tem.Replace("[Outlet]", StrConv(Session("IndentOutletName"), VbStrConv.ProperCase))
                Else
                    tem = tem.Replace("[Outlet]", "")
                End If
                ' Unlike the stock adjustment print, the clinic name found here is kept only in
                ' tempFromOutlet and is not cached in the session.
                If Len(Session("HoCode").ToString.Trim) > 0 Then
                    Dim HoList As DataTable
                    HoList = IndentBLL.GetMultiHospitalList("", "", "")
                    Dim HoName = HoList.Select("MH_CODE='" & Session("HoCode") & "'")(0).Item("MHC_DESC")
                    tempFromOutlet = HoName
                End If
                ' tempFromOutlet is a String, so IsDBNull returns False and [Clinic] always takes
                ' its proper-cased value. That value is empty when no hospital code is in session.
                If (IsDBNull(tempFromOutlet) = False) Then
                    tem = tem.Replace("[Clinic]", StrConv(tempFromOutlet, VbStrConv.ProperCase))
                Else
                    tem = tem.Replace("[Clinic]", "")
                End If

                ' As in the other PDF prints, the template's [item List] block decides which of
                ' the Cases below appear and in what order.
                PrintTableList = GenFn.GetPrintTable(tem)
                PrintTable = PrintTableList.GetPrintTable("[item List]")
                Dim _hospitalData = IndentBLL.GetHospitalSettings()
                Dim hosdec As Integer = _hospitalData.HospitalDecimal

                str.AppendLine("<table id='tblproList'  cellspacing='0' cellpadding='2' style='" + PrintTable.TableStyle + "'>")
                str.AppendLine("<thead>")
                str.AppendLine("      <tr style='" + PrintTable.HeaderRowStyle + "' >")
                For Each fld In PrintTable.Fields
                    If fld.Visible Then
                        str.AppendLine("<th style='" + fld.HeaderStyle + PrintTable.HeaderDefaultCellStyle + "'>" + fld.Title + "</th>")
                    End If
                Next
                str.AppendLine("      </tr>")
                str.AppendLine("     </thead>")
                str.AppendLine("     <tbody >")
                For Each row In _IndentDamageEntryReturnDto.Select()
                    cnt1 = cnt1 + 1
                    str.AppendLine("<tr style='" + PrintTable.ItemRowStyle + "' >")
                    For Each fld In PrintTable.Fields
                        If fld.Visible Then
                            Select Case fld.Id
                                Case "Sl#"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" + cnt1.ToString + "</td>")
                                Case "Item"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" & row.Item("item") & "</td>")
                                Case "Type"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" & row.Item("purtype") & "</td>")
                                Case "ExpiryDate"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" + GenFn.GetDateString(row.Item("itd_expdate"), "dd/MM/yyyy ") + "</td>")
                                Case "Batch"
                                    ' Batch text is converted with CStr and shown in upper case,
                                    ' so "ab12x" appears as "AB12X".
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" + StrConv(CStr(row.Item("batch")), VbStrConv.Uppercase) + "</td>")
                                Case "QOH"
                                    ' QOH, damaged quantity and net amount all use hosdec
                                    ' decimals, and DBNull prints as zero. With hosdec 2, a
                                    ' missing amount shows "0.00".
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" + FormatNumber(CType(If(IsDBNull(row.Item("qoh")) = True, 0, row.Item("qoh")), Decimal), hosdec, TriState.UseDefault, TriState.UseDefault, TriState.False) + "</td>")
                                Case "DamagedQty"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" + FormatNumber(CType(If(IsDBNull(row.Item("issueqty")) = True, 0, row.Item("issueqty")), Decimal), hosdec, TriState.UseDefault, TriState.UseDefault, TriState.False) + "</td>")
                                Case "NetAmount"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" + FormatNumber(CType(If(IsDBNull(row.Item("amount")) = True, 0, row.Item("amount")), Decimal), hosdec, TriState.UseDefault, TriState.UseDefault, TriState.False) + "</td>")
                            End Select
                        End If
                    Next
                    str.AppendLine("</tr>")
                Next
                str.AppendLine("</tbody></table>")
                tem = tem.Replace("[item List]", str.ToString())
                tem = tem.Replace("[RequisitionDetails]", str.ToString())
                tem = tem.Replace("[Username]", Session("UserName").ToString)
                tem = tem.Replace("[Datetime]", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt"))
                tem = tem.Replace("[Remarks]", "")
                Dim objgenpdf As New PDFGenerator()

                ' The download name identifies the damage print. The failure handling that follows
                ' matches the other PDF routines, with its own Errorlog file prefix.
                Dim PrintFileName = "DamageMedicinePrint.pdf"
                objgenpdf.SourceHtmlString = tem
                objgenpdf.GenerateAndDownloadPdf(PrintFileName, False, False)

                If objgenpdf.ErrorString.Length > 0 Then
                    If objgenpdf.DebugMode = True Then
                        Dim fs As FileStream = Nothing
                        Dim fpath As String = Me.Server.MapPath("../Errorlog/") + "LoadDamageMedicine_" & DateTime.Now.ToString("dd-MM-yyyy hh-mm-ss") & ".html"
                        If Not File.Exists(fpath) Then
                            fs = File.Create(fpath)
                        Else
                            fs = File.Open(fpath, FileMode.Append)
                        End If
                        Dim sw As StreamWriter = New StreamWriter(fs)
                        sw.Write(tem)
                        sw.Close()
                        fs.Dispose()
                    End If
                    Throw New Exception(objgenpdf.ErrorString)
                End If
            Else
                DivNoContent.Visible = True
            End If
        Catch ex As Exception
            GenFn.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a store return PDF from two queries. GetStoreReturnList, keyed by StoreRetSmcSlno,
    ''' gives the header row, and GetReturnItemList, keyed by StoreRetSlno, gives the item rows.
    ''' Both keys are read from the Code query value rather than the slno argument, which Page_Load
    ''' passes from that same value.
    ''' </summary>
    Private Sub LoadStoreReturn(ByVal slno As String)
        Dim StoreReturnDto As StoreNewReturnDto
        Dim IndentBLL As IndentBLL
        StoreReturnDto = New StoreNewReturnDto
        IndentBLL = New IndentBLL
        Dim _IndentStoreReturnListDto As DataTable = New DataTable
        Dim SerInv As String = ""
        Dim tem As String = ""
        Dim str As New StringBuilder()

        Dim sr As StreamReader

        Dim PrintTable As PrintTable
        Dim PrintTableList As PrintTableList
        Dim GenFn As GenFunction
        Dim cnt1 As Integer = 0

        GenFn = New GenFunction()
        str.Append("")
        Try
            spTitle.InnerText = "Store Return "
            Dim _ReportFolder = Me.Server.MapPath("~") + "\Indent\html\"
            Dim fi As FileInfo = New FileInfo(_ReportFolder + "StoreReturnPrint.html")
            sr = fi.OpenText
            tem = Me.Server.HtmlDecode(sr.ReadToEnd)
            sr.Close()
            GenFn.HospitalInformation(tem, "")
            tem = tem.Replace("[ReportHead]", "STORE RETURN")
            SerInv = Request("Code").ToString()
            StoreReturnDto.StoreRetSmcSlno = SerInv
            ' The False argument is passed through to GetStoreReturnList unchanged. Only row 0 of
            ' the result is read for the header fields.
            _IndentStoreReturnListDto = IndentBLL.GetStoreReturnList(StoreReturnDto, False)
            If _IndentStoreReturnListDto.Rows.Count > 0 Then
                If IsDBNull(_IndentStoreReturnListDto.Rows(0)("SrNo")) = False Then
                    tem = tem.Replace("[ReqNo]", _IndentStoreReturnListDto.Rows(0)("SrNo"))
                Else
                    tem = tem.Replace("[ReqNo]", "")
                End If
                If IsDBNull(_IndentStoreReturnListDto.Rows(0)("ReqDate")) = False Then
                    ' The request date is converted with CDate and printed with a 12-hour time and
                    ' an AM/PM marker.
                    tem = tem.Replace("[ReqDate]", GenFn.GetDateString(CDate(_IndentStoreReturnListDto.Rows(0)("ReqDate")), "dd/MM/yyyy hh:mm:ss tt"))
                Else
                    tem = tem.Replace("[ReqDate]", "")
                End If
                If IsDBNull(_IndentStoreReturnListDto.Rows(0)("OUTLETNAME")) = False Then
                    tem = tem.Replace("[ReqFrom]", StrConv(_IndentStoreReturnListDto.Rows(0)("OUTLETNAME"), VbStrConv.ProperCase))
                Else
                    tem = tem.Replace("[ReqFrom]", "")
                End If
                If IsDBNull(_IndentStoreReturnListDto.Rows(0)("StoreDesc")) = False Then
                    tem = tem.Replace("[ReqTo]", StrConv(_IndentStoreReturnListDto.Rows(0)("StoreDesc"), VbStrConv.ProperCase))
                Else
                    tem = tem.Replace("[ReqTo]", "")
                End If

                If IsDBNull(_IndentStoreReturnListDto.Rows(0)("ReqUser")) = False Then
                    tem = tem.Replace("[ReqBy]", StrConv(_IndentStoreReturnListDto.Rows(0)("ReqUser"), VbStrConv.ProperCase))
                Else
                    tem = tem.Replace("[ReqBy]", "")

                End If
                ' Entry remarks are inserted as stored, without case conversion. The trailing
                ' [Remarks] placeholder is blanked separately at the end.
                If IsDBNull(_IndentStoreReturnListDto.Rows(0)("SMC_ENTREMARKS")) = False Then
                    tem = tem.Replace("[EntryRemarks]", _IndentStoreReturnListDto.Rows(0)("SMC_ENTREMARKS"))
                Else
                    tem = tem.Replace("[EntryRemarks]", "")
                End If

                PrintTableList = GenFn.GetPrintTable(tem)
                PrintTable = PrintTableList.GetPrintTable("[item List]")
                ' The same table variable is reused for the item list, so after this line row 0 no
                ' longer holds the header data.
                StoreReturnDto.StoreRetSlno = SerInv
                _IndentStoreReturnListDto = IndentBLL.GetReturnItemList(StoreReturnDto)

                str.AppendLine("<table id='tblproList'  cellspacing='0' cellpadding='2' style='" + PrintTable.TableStyle + "'>")
                str.AppendLine("<thead>")
                str.AppendLine("      <tr style='" + PrintTable.HeaderRowStyle + "' >")
                For Each fld In PrintTable.Fields
                    If fld.Visible Then
                        str.AppendLine("<th style='" + fld.HeaderStyle + PrintTable.HeaderDefaultCellStyle + "'>" + fld.Title + "</th>")
                    End If
                Next
                str.AppendLine("      </tr>")
                str.AppendLine("     </thead>")
                str.AppendLine("     <tbody >")
                For Each row In _IndentStoreReturnListDto.Select()
                    cnt1 = cnt1 + 1
                    str.AppendLine("<tr style='" + PrintTable.ItemRowStyle + "' >")
                    For Each fld In PrintTable.Fields
                        If fld.Visible Then
                            Select Case fld.Id
                                Case "Sl#"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" + cnt1.ToString + "</td>")
                                Case "Category"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" & row.Item("MedCatName") & "</td>")
                                Case "ItemAlias"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" & row.Item("MedAlias") & "</td>")
                                Case "Item"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" & row.Item("MedDesc") & "</td>")
                                Case "Batch"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" & row.Item("BATCH") & "</td>")
                                Case "Expiry"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" + GenFn.GetDateString(CDate(row.Item("EXPIRY")), "dd/MM/yyyy") + "</td>")
                                Case "Qty"
                                    ' Qty prints as stored, without number formatting, while
                                    ' SellingRate uses InveDecimal from hospital settings. With
                                    ' InveDecimal 3, a rate of 12.5 prints as "12.500".
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" & If(IsDBNull(row.Item("SupQty")) = True, 0, row.Item("SupQty")) & "</td>")
                                Case "SellingRate"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" + FormatNumber(CType(If(IsDBNull(row.Item("SDN_AMOUNT")) = True, 0, row.Item("SDN_AMOUNT")), Decimal), InveDecimal, TriState.UseDefault, TriState.UseDefault, TriState.False) + "</td>")
                            End Select
                        End If
                    Next
                    str.AppendLine("</tr>")
                Next
                str.AppendLine("</tbody></table>")
                tem = tem.Replace("[item List]", str.ToString())
                tem = tem.Replace("[RequisitionDetails]", str.ToString())
                tem = tem.Replace("[Username]", Session("UserName").ToString)
                tem = tem.Replace("[Datetime]", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt"))
                tem = tem.Replace("[Remarks]", "")
                Dim objgenpdf As New PDFGenerator()

                ' This print downloads under the same file name as the requisition print.
                Dim PrintFileName = "RequisitionPrint.pdf"
                objgenpdf.SourceHtmlString = tem
                objgenpdf.GenerateAndDownloadPdf(PrintFileName, False, False)

                If objgenpdf.ErrorString.Length > 0 Then
                    If objgenpdf.DebugMode = True Then
                        Dim fs As FileStream = Nothing
                        Dim fpath As String = Me.Server.MapPath("../Errorlog/") + "LoadStoreReturn_" & DateTime.Now.ToString("dd-MM-yyyy hh-mm-ss") & ".html"
                        If Not File.Exists(fpath) Then
                            fs = File.Create(fpath)
                        Else
                            fs = File.Open(fpath, FileMode.Append)
                        End If
                        Dim sw As StreamWriter = New StreamWriter(fs)
                        sw.Write(tem)
                        sw.Close()
                        fs.Dispose()
                    End If
                    Throw New Exception(objgenpdf.ErrorString)
                End If
            Else
                DivNoContent.Visible = True
            End If
        Catch ex As Exception
            GenFn.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a consumption PDF from GetHistoryDetails. A typeval of "P" switches the title and
    ''' heading to patient consumption and adds patient ID and name from GetConsumpMastDetails. Any
    ''' other value blanks the patient placeholders.
    ''' </summary>
    Private Sub LoadStockConsump(ByVal slno As String, ByVal typeval As String)
        Dim IndentBLL As IndentBLL
        IndentBLL = New IndentBLL
        Dim _IndentStoreconsumplistDto As DataTable = New DataTable
        Dim _dt4 As DataTable = New DataTable
        Dim tem As String = ""
        Dim str As New StringBuilder()

        Dim sr As StreamReader

        Dim PrintTable As PrintTable
        Dim PrintTableList As PrintTableList
        Dim GenFn As GenFunction
        Dim cnt1 As Integer = 0

        GenFn = New GenFunction()
        str.Append("")
        Try
            If (typeval = "P") Then
                spTitle.InnerText = "Patient Wise Consumption"
            Else
                spTitle.InnerText = " Stock Consumption"
            End If

            Dim _ReportFolder = Me.Server.MapPath("~") + "\Indent\html\"
            Dim fi As FileInfo = New FileInfo(_ReportFolder + "StockConsumption.html")
            sr = fi.OpenText
            tem = Me.Server.HtmlDecode(sr.ReadToEnd)
            sr.Close()
            GenFn.HospitalInformation(tem, "")
            If (typeval = "P") Then
                tem = tem.Replace("[ReportHead]", "PATIENT CONSUMPTION")
            Else
                tem = tem.Replace("[ReportHead]", "STOCK CONSUMPTION")
            End If

            _IndentStoreconsumplistDto = IndentBLL.GetHistoryDetails(slno)

            If (typeval = "P") Then
                ' Master details are fetched only for patient-wise prints. For other types _dt4
                ' stays an empty table and is never indexed.
                _dt4 = IndentBLL.GetConsumpMastDetails(slno)
            End If

            If _IndentStoreconsumplistDto.Rows.Count > 0 Then
                If IsDBNull(_IndentStoreconsumplistDto.Rows(0)("dec_no")) = False Then
                    tem = tem.Replace("[ReqNo]", _IndentStoreconsumplistDto.Rows(0)("dec_no"))
                Else
                    tem = tem.Replace("[ReqNo]", "")
                End If
                ' The date is read as text before the DBNull test, then parsed with dd/MM/yyyy and
                ' printed in that same pattern.
                Dim ConsumpDate As String = _IndentStoreconsumplistDto.Rows(0)("ded_date").ToString()
                If IsDBNull(_IndentStoreconsumplistDto.Rows(0)("ded_date")) = False Then
                    Dim FDate As Date
                    GenFn.ConvertToDate(ConsumpDate, FDate, "dd/MM/yyyy")
                    tem = tem.Replace("[ReqDate]", GenFn.GetDateString(FDate, "dd/MM/yyyy"))
                Else
                    tem = tem.Replace("[ReqDate]", "")
                End If

                If IsDBNull(Session("IndentOutletName")) = False Then
                    tem = tem.Replace("[Outlet]", StrConv(Session("IndentOutletName"), VbStrConv.ProperCase))
                Else
                    tem = tem.Replace("[Outlet]", "")
                End If
                If IsDBNull(Session("HoName")) = False Then
                    tem = tem.Replace("[Clinic]", StrConv(Session("HoName"), VbStrConv.ProperCase))
                Else
                    tem = tem.Replace("[Clinic]", "")
                End If

                If (typeval = "P") Then
                    ' A patient-wise print needs at least one master row. Each label placeholder
                    ' ([Patient No], [PatientName]) is replaced in the same branch as its value,
                    ' so label and value appear together.
                    If IsDBNull(_dt4.Rows(0)("pt_no")) = False Then
                        tem = tem.Replace("[Patient No]", "Patient ID")
                        tem = tem.Replace("[Pt-No]", _dt4.Rows(0)("pt_no"))
                    Else
                        tem = tem.Replace("[Pt-No]", "")
                    End If
                    If IsDBNull(_dt4.Rows(0)("ptc_ptname")) = False Then
                        tem = tem.Replace("[PatientName]", StrConv("Patient Name", VbStrConv.ProperCase))
                        tem = tem.Replace("[Pt-Name]", _dt4.Rows(0)("ptc_ptname"))
                    Else
                        tem = tem.Replace("[Pt-Name]", "")
                    End If
                Else
                    ' Non-patient prints clear both the labels and the values, so no patient
                    ' section text remains in the PDF.
                    tem = tem.Replace("[Pt-No]", "")
                    tem = tem.Replace("[Pt-Name]", "")

                    tem = tem.Replace("[Patient No]", "")
                    tem = tem.Replace("[PatientName]", "")
                End If
                ' Consumption quantities and QOH use HospitalDecimal, read fresh here rather than
                ' taken from the page field.
                Dim _hospitalData = IndentBLL.GetHospitalSettings()
                Dim hosdec As Integer = _hospitalData.HospitalDecimal

                PrintTableList = GenFn.GetPrintTable(tem)
                PrintTable = PrintTableList.GetPrintTable("[item List]")

                str.AppendLine("<table id='tblproList'  cellspacing='0' cellpadding='2' style='" + PrintTable.TableStyle + "'>")
                str.AppendLine("<thead>")
                str.AppendLine("      <tr style='" + PrintTable.HeaderRowStyle + "' >")
                For Each fld In PrintTable.Fields
                    If fld.Visible Then
                        str.AppendLine("<th style='" + fld.HeaderStyle + PrintTable.HeaderDefaultCellStyle + "'>" + fld.Title + "</th>")
                    End If
                Next
                str.AppendLine("      </tr>")
                str.AppendLine("     </thead>")
                str.AppendLine("     <tbody >")
                For Each row In _IndentStoreconsumplistDto.Select()
                    cnt1 = cnt1 + 1
                    str.AppendLine("<tr style='" + PrintTable.ItemRowStyle + "' >")
                    For Each fld In PrintTable.Fields
                        If fld.Visible Then
                            Select Case fld.Id
                                Case "Sl#"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" + cnt1.ToString + "</td>")
                                Case "Category"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" & row.Item("mcc_desc") & "</td>")
                                Case "Medicine"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" & row.Item("itc_desc") & "</td>")
                                Case "Batch"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" & row.Item("batch") & "</td>")
                                Case "QOH"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" + FormatNumber(CType(If(IsDBNull(row.Item("qoh")) = True, 0, row.Item("qoh")), Decimal), hosdec, TriState.UseDefault, TriState.UseDefault, TriState.False) + "</td>")
                                Case "QtyConsumed"
                                    ' The consumed and loose quantities use hosdec decimals with
                                    ' DBNull as zero. With hosdec 2, a consumption of 3 prints as
                                    ' "3.00".
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" + FormatNumber(CType(If(IsDBNull(row.Item("qtyconsum")) = True, 0, row.Item("qtyconsum")), Decimal), hosdec, TriState.UseDefault, TriState.UseDefault, TriState.False) + "</td>")
                                Case "LConsumed"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" + FormatNumber(CType(If(IsDBNull(row.Item("looseconsum")) = True, 0, row.Item("looseconsum")), Decimal), hosdec, TriState.UseDefault, TriState.UseDefault, TriState.False) + "</td>")
                                Case "Remarks"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" & row.Item("Remarks") & "</td>")
                            End Select
                        End If
                    Next
                    str.AppendLine("</tr>")
                Next
                str.AppendLine("</tbody></table>")
                tem = tem.Replace("[item List]", str.ToString())
                tem = tem.Replace("[RequisitionDetails]", str.ToString())
                tem = tem.Replace("[Username]", Session("UserName").ToString)
                tem = tem.Replace("[Datetime]", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt"))
                tem = tem.Replace("[Remarks]", "")
                Dim objgenpdf As New PDFGenerator()

                Dim PrintFileName = "ConsumptionPrint.pdf"
                objgenpdf.SourceHtmlString = tem
                objgenpdf.GenerateAndDownloadPdf(PrintFileName, False, False)

                If objgenpdf.ErrorString.Length > 0 Then
                    If objgenpdf.DebugMode = True Then
                        Dim fs As FileStream = Nothing
                        Dim fpath As String = Me.Server.MapPath("../Errorlog/") + "LoadStockConsump_" & DateTime.Now.ToString("dd-MM-yyyy hh-mm-ss") & ".html"
                        If Not File.Exists(fpath) Then
                            fs = File.Create(fpath)
                        Else
                            fs = File.Open(fpath, FileMode.Append)
                        End If
                        Dim sw As StreamWriter = New StreamWriter(fs)
                        sw.Write(tem)
                        sw.Close()
                        fs.Dispose()
                    End If
                    Throw New Exception(objgenpdf.ErrorString)
                End If
            Else
                DivNoContent.Visible = True
            End If
        Catch ex As Exception
            GenFn.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a requisition PDF. A type of "P" titles it as a pharmacy requisition and anything
    ''' else as a store requisition, and the same type is passed as StoreRqtTo to filter the request
    ''' list. The header comes from row 0, and the items come from GetRequestedItemList.
    ''' </summary>
    Private Sub LoadRequesition(ByVal slno As String, ByVal type As String)
        Dim GenFn As New GenFunction()
        Dim StoreReqDto As StoreNewRequisitionDto
        Dim IndentBLL As IndentBLL
        StoreReqDto = New StoreNewRequisitionDto
        IndentBLL = New IndentBLL
        Dim _IndentStoreRequestlistDto As DataTable = New DataTable
        Dim SerInv As String = ""
        Dim tem As String = ""
        Dim str As New StringBuilder()

        Dim sr As StreamReader

        Dim PrintTable As PrintTable
        Dim PrintTableList As PrintTableList

        Dim PrintFileName As String
        Dim cntno As Integer = 0

        str.Append("")
        Try
            If (type = "P") Then
                spTitle.InnerText = "Pharmacy Requisition "
            Else
                spTitle.InnerText = "Store Requisition "
            End If

            Dim _ReportFolder = Me.Server.MapPath("~") + "\Indent\html\"
            Dim fi As FileInfo = New FileInfo(_ReportFolder + "RequisitionPrint.html")
            sr = fi.OpenText
            tem = Me.Server.HtmlDecode(sr.ReadToEnd)
            sr.Close()
            GenFn.HospitalInformation(tem, "")
            If (type = "P") Then
                ' This template uses the [RequisitionHead] placeholder rather than [ReportHead].
                tem = tem.Replace("[RequisitionHead]", "PHARMACY REQUISITION")
            Else
                tem = tem.Replace("[RequisitionHead]", "STORE REQUISITION")
            End If
            SerInv = Request("Code").ToString()
            StoreReqDto.StoreReqSlno = SerInv
            StoreReqDto.StoreRqtTo = type
            _IndentStoreRequestlistDto = IndentBLL.GetStoreRequestsList(StoreReqDto, False)
            If _IndentStoreRequestlistDto.Rows.Count > 0 Then
                If IsDBNull(_IndentStoreRequestlistDto.Rows(0)("SrNo")) = False Then
                    tem = tem.Replace("[ReqNo]", _IndentStoreRequestlistDto.Rows(0)("SrNo"))
                Else
                    tem = tem.Replace("[ReqNo]", "")
                End If
                If IsDBNull(_IndentStoreRequestlistDto.Rows(0)("ReqDate")) = False Then
                    tem = tem.Replace("[ReqDate]", GenFn.GetDateString(CDate(_IndentStoreRequestlistDto.Rows(0)("ReqDate")), "dd/MM/yyyy hh:mm:ss tt"))
                Else
                    tem = tem.Replace("[ReqDate]", "")
                End If
                If IsDBNull(_IndentStoreRequestlistDto.Rows(0)("OUTLETNAME")) = False Then
                    tem = tem.Replace("[ReqFrom]", StrConv(_IndentStoreRequestlistDto.Rows(0)("OUTLETNAME"), VbStrConv.ProperCase))
                Else
                    tem = tem.Replace("[ReqFrom]", "")
                End If
                ' A REQTO of "S" means the request went to a store, so StoreDesc fills [ReqTo].
                ' Any other value reads PharmDesc instead.
                If _IndentStoreRequestlistDto.Rows(0)("REQTO") = "S" Then '//Store//
                    If IsDBNull(_IndentStoreRequestlistDto.Rows(0)("StoreDesc")) = False Then
                        tem = tem.Replace("[ReqTo]", StrConv(_IndentStoreRequestlistDto.Rows(0)("StoreDesc"), VbStrConv.ProperCase))
                    Else
                        tem = tem.Replace("[ReqTo]", "")
                    End If
                Else
                    If IsDBNull(_IndentStoreRequestlistDto.Rows(0)("PharmDesc")) = False Then
                        tem = tem.Replace("[ReqTo]", StrConv(_IndentStoreRequestlistDto.Rows(0)("PharmDesc"), VbStrConv.ProperCase))
                    Else
                        tem = tem.Replace("[ReqTo]", "")
                    End If
                End If
                If IsDBNull(_IndentStoreRequestlistDto.Rows(0)("ReqUser")) = False Then
                    tem = tem.Replace("[ReqBy]", StrConv(_IndentStoreRequestlistDto.Rows(0)("ReqUser"), VbStrConv.ProperCase))
                Else
                    tem = tem.Replace("[ReqBy]", "")

                End If
                If IsDBNull(_IndentStoreRequestlistDto.Rows(0)("ReqPriprity")) = False Then
                    ' Priority code "H" prints as "High". Every other non-null code, for example
                    ' "N", prints as "Low".
                    tem = tem.Replace("[ReqPriority]", CStr(IIf(_IndentStoreRequestlistDto.Rows(0)("ReqPriprity") = "H", "High", "Low")))
                Else
                    tem = tem.Replace("[ReqPriority]", "")

                End If
                ' Type codes map P to Specific, S to Stock and B to Based on Sales. An
                ' unrecognised code leaves ReqType empty, so [RequisitionType] is blanked.
                If IsDBNull(_IndentStoreRequestlistDto.Rows(0)("ReqType")) = False Then
                    Dim ReqType As String = ""
                    If _IndentStoreRequestlistDto.Rows(0)("ReqType") = "P" Then
                        ReqType = "Specific"
                    Else
                        If _IndentStoreRequestlistDto.Rows(0)("ReqType") = "S" Then
                            ReqType = "Stock"
                        Else
                            If _IndentStoreRequestlistDto.Rows(0)("ReqType") = "B" Then
                                ReqType = "Based on Sales"
                            End If
                        End If
                    End If

                    tem = tem.Replace("[RequisitionType]", ReqType)
                Else
                    tem = tem.Replace("[RequisitionType]", "")
                End If


                PrintTableList = GenFn.GetPrintTable(tem)
                PrintTable = PrintTableList.GetPrintTable("[item List]")
                StoreReqDto.StoreReqSlno = SerInv
                ' The item query reuses the DTO with the same serial number and overwrites the
                ' header table, which is no longer needed after this point.
                _IndentStoreRequestlistDto = IndentBLL.GetRequestedItemList(StoreReqDto)

                str.AppendLine("<table id='tblproList'  cellspacing='0' cellpadding='2' style='" + PrintTable.TableStyle + "'>")
                str.AppendLine("<thead>")
                str.AppendLine("      <tr style='" + PrintTable.HeaderRowStyle + "' >")
                For Each fld In PrintTable.Fields
                    If fld.Visible Then
                        str.AppendLine("<th style='" + fld.HeaderStyle + PrintTable.HeaderDefaultCellStyle + "'>" + fld.Title + "</th>")
                    End If
                Next
                str.AppendLine("      </tr>")
                str.AppendLine("     </thead>")
                str.AppendLine("     <tbody >")
                For Each row In _IndentStoreRequestlistDto.Select()
                    cntno = cntno + 1
                    str.AppendLine("<tr style='" + PrintTable.ItemRowStyle + "' >")
                    For Each fld In PrintTable.Fields
                        If fld.Visible Then
                            Select Case fld.Id
                                Case "Sl#"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" + cntno.ToString + "</td>")
                                Case "Category"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" & row.Item("MedCatName") & "</td>")
                                Case "Item Alias"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" & row.Item("MedAlias") & "</td>")
                                Case "Item"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" & row.Item("MedDesc") & "</td>")
                                Case "UOM"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" & row.Item("UNC_ALIAS") & "</td>")
                                Case "QtyReq"
                                    ' QtyReq and QtyReqNo both show SRN_UOMQTY, so a template can
                                    ' label the requested quantity under either Id.
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" & row.Item("SRN_UOMQTY") & "</td>")
                                Case "QtyReqNo"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" & row.Item("SRN_UOMQTY") & "</td>")
                                Case "QtyAuthorised"

                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" & row.Item("ItemQty") & "</td>")

                                Case "QtyHeld"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" & row.Item("AQTY") & "</td>")

                                Case "QtyIssued"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" & row.Item("QOH") & "</td>")

                                Case "Remarks"
                                    str.AppendLine("<td style='" + fld.ItemStyle + PrintTable.ItemDefaultCellStyle + "'>" & row.Item("SRN_REMARK") & "</td>")

                            End Select
                        End If
                    Next
                    str.AppendLine("</tr>")
                Next
                str.AppendLine("</tbody></table>")
                tem = tem.Replace("[item List]", str.ToString())
                tem = tem.Replace("[RequisitionDetails]", str.ToString())
                tem = tem.Replace("[Username]", Session("UserName").ToString)
                tem = tem.Replace("[Datetime]", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt"))
                tem = tem.Replace("[Remarks]", "")
                Dim objgenpdf As New PDFGenerator()

                PrintFileName = "RequisitionPrint.pdf"
                objgenpdf.SourceHtmlString = tem
                objgenpdf.GenerateAndDownloadPdf(PrintFileName, False, False)

                If objgenpdf.ErrorString.Length > 0 Then
                    If objgenpdf.DebugMode = True Then
                        Dim fs As FileStream = Nothing
                        Dim fpath As String = Me.Server.MapPath("../Errorlog/") + "LoadRequesition_" & DateTime.Now.ToString("dd-MM-yyyy hh-mm-ss") & ".html"
                        If Not File.Exists(fpath) Then
                            fs = File.Create(fpath)
                        Else
                            fs = File.Open(fpath, FileMode.Append)
                        End If
                        Dim sw As StreamWriter = New StreamWriter(fs)
                        sw.Write(tem)
                        sw.Close()
                        fs.Dispose()
                    End If
                    Throw New Exception(objgenpdf.ErrorString)
                End If
            Else
                DivNoContent.Visible = True
            End If
        Catch ex As Exception
            GenFn.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try

    End Sub

    ''' <summary>
    ''' Builds a stock PDF for the current outlet from a saved report file named after the Code
    ''' query value. The file's first line is either "All" or an item alias, and that decides the
    ''' filter passed to GetStockItem.
    ''' </summary>
    Private Sub LoadStockReport(ByVal Code As String, ByVal All As String, ByVal Rights As String)
        Dim IndentBLL As New Cylaza.Mediware.CAS.Domain.IndentBLL
        Dim ItemAlias As String = ""
        Dim SerInv As String
        Dim tem As String = ""

        Dim sr As StreamReader

        Dim GenFn As GenFunction
        Dim cntrow As Integer = 0

        GenFn = New GenFunction()
        Try
            Dim _ReportFolder = Me.Server.MapPath("~") + "\Indent\html\"
            Dim fi As FileInfo = New FileInfo(_ReportFolder + "Report.html")
            sr = fi.OpenText
            tem = Me.Server.HtmlDecode(sr.ReadToEnd)
            sr.Close()
            GenFn.HospitalInformation(tem, "")
            ' The heading appends the session outlet name in upper case. A missing
            ' IndentOutletName session value raises an exception here, and the Catch logs it.
            tem = tem.Replace("[ReportHead]", "ITEM STOCK  OF OUTLET : " + System.Web.HttpContext.Current.Session("IndentOutletName").ToString().ToUpper())
            SerInv = Request("Code").ToString()
            ' The report file sits in ReportFolder, one level above this page's folder, and is
            ' named by the code followed by "StockReport.txt". Code "ab12" reads
            ' ...\ReportFolder\ab12StockReport.txt.
            Dim dirpath As String = Me.Server.MapPath("..") + "\ReportFolder\"
            Dim reportPath As String = Path.GetFullPath(dirpath + SerInv + "StockReport.txt")
            ' GetFullPath resolves any ".." segments first. A code such as "..\..\x" therefore
            ' resolves outside ReportFolder, fails the prefix test and is rejected before the file
            ' is read.
            If Not reportPath.StartsWith(Path.GetFullPath(dirpath), StringComparison.OrdinalIgnoreCase) Then
                Throw New ArgumentException("Invalid report code.")
            End If
            Dim lines = System.IO.File.ReadAllLines(reportPath)
            ' The file must have at least one line, and only the first line is used.
            Dim myval As String = lines(0)
            Dim _hospitalData = IndentBLL.GetHospitalSettings()
            Dim hosdec As Integer = _hospitalData.HospitalDecimal
            ' A HospitalDecimal of 0 is replaced by 2, so rates show two decimals in that case.
            ' With 0 configured, 12.5 prints as "12.50".
            If (hosdec = 0) Then
                hosdec = 2
            End If
            ' A blank first line keeps All as given in the query string and leaves ItemAlias
            ' empty. "All" sets All to "1" and lists everything. Any other text becomes the alias
            ' with All set to "0", so a first line of "PAR" queries GetStockItem("PAR", "0").
            If myval.Trim.Length > 0 Then
                If myval = "All" Then
                    All = 1
                Else
                    ItemAlias = myval
                    All = 0
                End If
            End If
            Dim _IndentStockReturnDto As DataTable = IndentBLL.GetStockItem(ItemAlias, All)

            ' An empty stock result produces no PDF and shows the no-content panel instead.
            If _IndentStockReturnDto.Rows.Count > 0 Then
                Dim k3 As Integer = 0
                Dim Stock As String = ""
                ' This table is fixed in code rather than taken from a template layout. It is
                ' built by plain string concatenation, row by row.
                Stock = "<table id='tblproList' cellpadding='3' cellspacing='0' border='0' width='100%' style='border-bottom:1px solid gray;width:100%;background-color:white;margin-top: 5px !important;'>"
                Stock = Stock + "<thead><tr style='border-bottom:1px solid gray;background-color:white;'>"
                Stock = Stock + "<th style='width:5%;text-align:left;' >Sl#</th>"
                Stock = Stock + "<th  style='width:20%;text-align:left;' >Item</th>"
                Stock = Stock + "<th  style='width:10%;text-align:left;padding-left:2%;' >Item Code</th>"
                Stock = Stock + "<th  style='width:10%;text-align:left;padding-left:2%;' >Batch</th>"
                Stock = Stock + "<th style='width:10%;text-align:left;padding-left:2%;'>Expiry Date</th>"
                Stock = Stock + "<th style='width:5%;text-align:right;'>QOH</th>"
                Stock = Stock + "<th  style='width:10%;text-align:right;' >Loose</th>"
                ' Rights is a string compared with 0, so VB converts it to a number. "1" adds the
                ' purchase rate, MRP and amount columns, and "0" leaves them out. Each row repeats
                ' the same test, so header and body match. A non-numeric value throws, and the
                ' Catch logs it.
                If Rights > 0 Then
                    Stock = Stock + "<th style='width:10%;text-align:right;' >Pur. Rate</th>"
                    Stock = Stock + "<th style='width:10%;text-align:right;' >MRP</th>"
                    Stock = Stock + "<th style='width:10%;text-align:right;' >Pur. Amount</th>"
                End If
                Stock = Stock + "</tr></thead><tbody>"
                For k3 = 0 To _IndentStockReturnDto.Rows.Count - 1
                    Stock = Stock + "<tr style='border-bottom:1px solid gray;background-color:white;'>"
                    Stock = Stock + "<td style='width:5%;'>" + (cntrow + 1).ToString + "</td>"
                    If IsDBNull(_IndentStockReturnDto.Rows(k3)("itc_desc")) = False Then
                        ' Ampersands in item names are escaped to &amp; before the HTML is handed
                        ' to PDFGenerator. The remaining text columns are inserted as stored.
                        Stock = Stock + "<td style='padding-left: 0px;white-space:normal;width:30%;' >" + Replace(_IndentStockReturnDto.Rows(k3)("itc_desc"), "&", "&amp;") + "</td>"
                    Else
                        Stock = Stock + "<td style='padding-left: 0px;' ></td>"
                    End If

                    If IsDBNull(_IndentStockReturnDto.Rows(k3)("itc_alias")) = False Then
                        Stock = Stock + "<td style='white-space:normal;width:10%;padding-left:2%;' >" & _IndentStockReturnDto.Rows(k3)("itc_alias") & "</td>"
                    Else
                        Stock = Stock + "<td style='padding-left: 2%;' ></td>"
                    End If
                    If IsDBNull(_IndentStockReturnDto.Rows(k3)("ITC_BATCHNO")) = False Then
                        Stock = Stock + "<td style='white-space:normal;width:10%;padding-left:2%;' >" & _IndentStockReturnDto.Rows(k3)("ITC_BATCHNO") & "</td>"
                    Else
                        Stock = Stock + "<td style='padding-left: 2%;' ></td>"
                    End If

                    If IsDBNull(_IndentStockReturnDto.Rows(k3)("ITD_EXPDATE")) = False Then
                        Stock = Stock + "<td style='padding-left: 2%' >" & _IndentStockReturnDto.Rows(k3)("ITD_EXPDATE") & "</td>"
                    Else
                        Stock = Stock + "<td style='padding-left: 2%;' ></td>"
                    End If
                    If IsDBNull(_IndentStockReturnDto.Rows(k3)("itn_qty")) = False Then
                        ' Quantity and loose values print as stored, with no formatting. Only the
                        ' three rate columns use hosdec.
                        Stock = Stock + "<td style='padding-left:0px;text-align:right;'>" & _IndentStockReturnDto.Rows(k3)("itn_qty") & "</td>"
                    Else
                        Stock = Stock + "<td style='padding-left: 0px;' ></td>"
                    End If
                    If IsDBNull(_IndentStockReturnDto.Rows(k3)("ITN_LOOSE")) = False Then
                        Stock = Stock + "<td style='padding-left:0px;text-align:right;' >" & _IndentStockReturnDto.Rows(k3)("ITN_LOOSE") & "</td>"

                    Else
                        Stock = Stock + "<td style='padding-left: 0px;' ></td>"

                    End If

                    If Rights > 0 Then
                        If IsDBNull(_IndentStockReturnDto.Rows(k3)("ITN_PRATE")) = False Then
                            Stock = Stock + "<td style='padding-left:0px;text-align:right;'>" + FormatNumber(_IndentStockReturnDto.Rows(k3)("ITN_PRATE"), hosdec, TriState.UseDefault, TriState.UseDefault, TriState.False) + "</td>"
                        Else
                            Stock = Stock + "<td style='padding-left: 0px;' ></td>"
                        End If
                        If IsDBNull(_IndentStockReturnDto.Rows(k3)("ITN_MRP")) = False Then
                            Stock = Stock + "<td style='padding-left:31px;text-align:right;'>" + FormatNumber(_IndentStockReturnDto.Rows(k3)("ITN_MRP"), hosdec, TriState.UseDefault, TriState.UseDefault, TriState.False) + "</td>"
                        Else
                            Stock = Stock + "<td style='padding-left: 31px;' ></td>"
                        End If
                        If IsDBNull(_IndentStockReturnDto.Rows(k3)("AMOUNT")) = False Then
                            Stock = Stock + "<td style='padding-left:49px;text-align:right;'>" + FormatNumber(_IndentStockReturnDto.Rows(k3)("AMOUNT"), hosdec, TriState.UseDefault, TriState.UseDefault, TriState.False) + "</td>"
                        Else
                            Stock = Stock + "<td style='padding-left: 49px;' ></td>"
                        End If
                    End If
                    Stock = Stock + "</tr>"
                    cntrow = cntrow + 1
                Next
                Stock = Stock + "</tbody></table>"
                ' Here [Report] receives a complete table with its own header, unlike the
                ' department issue print, which inserts bare rows.
                tem = tem.Replace("[Report]", Stock)
                tem = tem.Replace("[Username]", Session("UserName").ToString)
                tem = tem.Replace("[Datetime]", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt"))
                tem = tem.Replace("[Remarks]", "")
                Dim objgenpdf As New PDFGenerator()

                Dim PrintFileName = "StockReportPrint.pdf"
                objgenpdf.SourceHtmlString = tem
                objgenpdf.GenerateAndDownloadPdf(PrintFileName, False, False)

                If objgenpdf.ErrorString.Length > 0 Then
                    If objgenpdf.DebugMode = True Then
                        Dim fs As FileStream = Nothing
                        Dim fpath As String = Me.Server.MapPath("../Errorlog/") + "LoadStockReport_" & DateTime.Now.ToString("dd-MM-yyyy hh-mm-ss") & ".html"
                        If Not File.Exists(fpath) Then
                            fs = File.Create(fpath)
                        Else
                            fs = File.Open(fpath, FileMode.Append)
                        End If
                        Dim sw As StreamWriter = New StreamWriter(fs)
                        sw.Write(tem)
                        sw.Close()
                        fs.Dispose()
                    End If
                    Throw New Exception(objgenpdf.ErrorString)
                End If
            Else
                DivNoContent.Visible = True
            End If
        Catch ex As Exception
            GenFn.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Renders an item stock list onto the page from AllItemStockList. For a single outlet it
    ''' inserts a bold outlet heading row above the items. The Finally block hides the loading
    ''' message whatever happens.
    ''' </summary>
    Private Sub LoadOnlineItemStockReport(ByVal OuCode As String, Optional ByVal Catcode As String = "", Optional ByVal item As String = "", Optional ByVal itemAlias As String = "", Optional ByVal mode As String = "")
        Dim IndentBLL As New Cylaza.Mediware.CAS.Domain.IndentBLL
        Dim _IndentReportdt As DataTable = New DataTable
        Dim _IndentReportdt1 As DataTable = New DataTable
        Dim tem As String = ""
        Dim sr As StreamReader

        Dim GenFn As GenFunction

        GenFn = New GenFunction()
        Try

            Dim _ReportFolder = Me.Server.MapPath("~") + "\Indent\html\"
            Dim fi As FileInfo = New FileInfo(_ReportFolder + "Report.html")
            sr = fi.OpenText
            tem = Me.Server.HtmlDecode(sr.ReadToEnd)
            sr.Close()
            HospitalInformationIncReport(tem)

            tem = tem.Replace("[ReportHead]", "Online Item Stock ")

            ' The "--All--" choice means no outlet filter and is sent as an empty code. That empty
            ' code also decides the serial numbering below.
            If OuCode = "--All--" Then
                OuCode = ""
            End If

            ' A mode of "K" (after trimming) is sent as "Z". Any other mode is sent as given.
            _IndentReportdt = IndentBLL.AllItemStockList(OuCode, item, itemAlias, Catcode, IIf(mode.Trim = "K", "Z", mode))

            ' The Nothing check guards the Rows access. When nothing is found the message is set,
            ' but execution continues. _IndentReportdt1 is then still the fresh empty table, so
            ' the Else branch below sets the same message again.
            If Not IsNothing(_IndentReportdt) AndAlso _IndentReportdt.Rows.Count > 0 Then
                _IndentReportdt1 = _IndentReportdt
                ' For one outlet, a new first row holds only Sl set to "Outlet - " plus the outlet
                ' name of row 0, such as "Outlet - Main Pharmacy", and its other columns stay
                ' DBNull. The row goes into the very table the BLL returned, since
                ' _IndentReportdt1 refers to that object.
                If OuCode.Trim.Length > 0 Then
                    If _IndentReportdt1.Columns.Contains("Outlet") Then
                        Dim newdrow As DataRow = _IndentReportdt1.NewRow
                        newdrow("Sl") = "Outlet - " & _IndentReportdt1.Rows(0)("Outlet")
                        _IndentReportdt1.Rows.InsertAt(newdrow, 0)
                    End If
                End If
            Else
                tem = "<div style='margin-top:10px' class='cssNoContent'>Item Details Not Found.</div>"
                PrintAreaDiv.InnerHtml = tem
            End If

            If _IndentReportdt1.Rows.Count > 0 Then
                Dim k3 As Integer = 0
                Dim Stock As New StringBuilder()
                Stock.AppendLine("<table  cellpadding='3' cellspacing='1' border='0' width='100%' style='margin-bottom: 25px;margin-top: 20px; line-height: 25px;font-size: 16px'>")
                Stock.AppendLine("<tr bgcolor='#e3e2e2'>")
                Stock.AppendLine("<th  style='width:2%;text-align:left;' >Sl#</th>")
                Stock.AppendLine("<th  style='width:20%;text-align:left;' >Category</th>")
                Stock.AppendLine("<th  style='width:20%;text-align:left;' >Item</th>")
                Stock.AppendLine("<th  style='width:5%;text-align:left;'>Alias</th>")
                Stock.AppendLine("<th  style='width:5%;text-align:right;'>Qty</th>")
                Stock.AppendLine("<th  style='width:10%;text-align:right;' >Loose</th>")
                Stock.AppendLine("</tr>")
                For k3 = 0 To _IndentReportdt1.Rows.Count - 1
                    Stock.AppendLine("<tr bgcolor='white' > ")
                    ' With all outlets, serials come from the loop index. For a single outlet, the
                    ' Sl column from the data is printed instead.
                    If OuCode = "" Then
                        Stock.AppendLine("<td style='padding-left: 0px;' >" + (k3 + 1).ToString() + "</td>")
                    Else
                        If Not IsDBNull(_IndentReportdt1.Rows(k3)("Sl")) Then
                            Dim slVal As Object = _IndentReportdt1.Rows(k3)("Sl")
                            Dim slVal1 As Integer
                            ' Integer.TryParse fails for the inserted "Outlet - ..." text, so that
                            ' row prints as one bold cell spanning all six columns. Numeric Sl
                            ' values print as ordinary serial cells.
                            If Not Integer.TryParse(slVal, slVal1) Then
                                Stock.AppendLine("<td style='padding-left: 0px;font-size: 16px;font-weight: bold;' colspan='6' >" & _IndentReportdt1.Rows(k3)("Sl") & "</td>")
                            Else
                                Stock.AppendLine("<td style='padding-left: 0px;' >" & _IndentReportdt1.Rows(k3)("Sl") & "</td>")
                            End If
                        Else
                            Stock.AppendLine("<td style='padding-left: 0px;' ></td>")
                        End If

                    End If
                    ' Each remaining cell is emitted only when its value is not DBNull. The
                    ' heading row therefore gets no cells after its spanning cell, and a data row
                    ' with a null value has one cell fewer.
                    If IsDBNull(_IndentReportdt1.Rows(k3)("Category")) = False Then
                        Stock.AppendLine("<td style='padding-left: 0px;' >" & _IndentReportdt1.Rows(k3)("Category") & "</td>")
                    End If
                    If IsDBNull(_IndentReportdt1.Rows(k3)("Item")) = False Then
                        Stock.AppendLine("<td style='padding-left: 0px;' >" & _IndentReportdt1.Rows(k3)("Item") & "</td>")
                    End If
                    If IsDBNull(_IndentReportdt1.Rows(k3)("Alias")) = False Then
                        Stock.AppendLine("<td style='padding-left: 0px;' >" & _IndentReportdt1.Rows(k3)("Alias") & "</td>")
                    End If
                    If IsDBNull(_IndentReportdt1.Rows(k3)("Qty")) = False Then
                        Stock.AppendLine("<td style='padding-left:0px;' align='right' >" & _IndentReportdt1.Rows(k3)("Qty") & "</td>")
                    End If
                    If IsDBNull(_IndentReportdt1.Rows(k3)("LOOSE")) = False Then
                        Stock.AppendLine("<td style='padding-left:0px;' align='right' >" & _IndentReportdt1.Rows(k3)("LOOSE") & "</td>")
                    End If
                    Stock.AppendLine("</tr>")


                Next
                Stock.AppendLine("</table>")
                ' The result goes into PrintAreaDiv, and no PDF is generated for this report.
                tem = tem.Replace("[Report]", Stock.ToString())
                PrintAreaDiv.InnerHtml = tem
                Exit Sub
            Else
                tem = "<div style='margin-top:10px' class='cssNoContent'>Item Details Not Found.</div>"
                PrintAreaDiv.InnerHtml = tem
                Exit Sub
            End If

        Catch ex As Exception
            GenFn.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            ' The Finally block runs after Exit Sub and after a logged exception alike, so the
            ' loading message shown by Page_Load is always hidden.
            RunScript("$('#divLoadMessage').hide();", True)
        End Try

    End Sub

    ''' <summary>
    ''' Registers a script block for the page, and with addScriptTag the code is wrapped in a jQuery
    ''' document-ready handler. The key is the current time to the second plus a random number. Two
    ''' registrations in one request thus get different keys, and neither is dropped as a duplicate
    ''' by RegisterClientScriptBlock.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag Then
            Script = "$(document).ready(function() {   " + Script + "});"
        End If
        ClientScript.RegisterClientScriptBlock(Me.GetType(), DateTime.Now.ToString("yyyyMMddHHmmss") + CStr(Rnd(1500)), Script, True)
    End Sub

    ''' <summary>
    ''' Builds a transaction PDF for an outlet, type and date range, grouped first by outlet and
    ''' then by transaction. Unlike the other print routines it has no Try. An exception here
    ''' therefore leaves Page_Load, including the one thrown when PDF generation fails.
    ''' </summary>
    Private Sub IT_GetTransaction(ByVal OuCode As String, ByVal ActualRateParam As String, ByVal Type As String, ByVal FDate As String, ByVal TDate As String, ByVal ItCode As String, ByVal ItAlias As String, ByVal ItDesc As String)
        Dim tem As String = ""
        Dim GenFn As New GenFunction()

        Dim _ReportFolder = Me.Server.MapPath("~") + "\Indent\html\"
        Dim fi As FileInfo = New FileInfo(_ReportFolder + "Report.html")
        Dim sr As StreamReader = fi.OpenText
        tem = Me.Server.HtmlDecode(sr.ReadToEnd)
        sr.Close()
        GenFn.HospitalInformation(tem, "")

        Dim str As StringBuilder

        Dim TransactionDate As Date
        ' Both dates must parse as dd/MM/yyyy. Otherwise a warning script is registered through
        ' GenFn.RunScript and nothing is printed.
        If Not GenFn.ConvertToDate(FDate, TransactionDate, "dd/MM/yyyy") Then
            GenFn.RunScript(Me, "ShowError('Warning','Error in From Date');", True)
            Exit Sub
        End If

        Dim TransactionTDate As Date
        If Not GenFn.ConvertToDate(TDate, TransactionTDate, "dd/MM/yyyy") Then
            GenFn.RunScript(Me, "ShowError('Warning','Error in To Date');", True)
            Exit Sub
        End If


        ' The heading shows the parsed dates in dd/MM/yyyy, so it reflects the values actually
        ' used for the query.
        tem = tem.Replace("[ReportHead]", "INDENT TRANSACTION FROM " + Format(TransactionDate, "dd/MM/yyyy") + " TO " + Format(TransactionTDate, "dd/MM/yyyy") + "")

        str = New StringBuilder()

        Dim arrData As DataTable
        Dim cntro As Integer
        Dim cnttr As Integer
        Dim strsearch As String = ""
        Dim cntrow As Integer = 0
        ' When alias, description and code are all given, the filter matches the exact item code.
        ' Otherwise alias and description each add an upper-cased prefix LIKE condition. Single
        ' quotes are doubled, so alias "o'ne" becomes UPPER(MEDDESC.ITC_ALIAS) LIKE 'O''NE%'.
        If Not ItAlias = "" And Not ItDesc = "" And Not ItCode = "" Then
            strsearch = strsearch + " AND  MEDDESC.IT_CODE='" + ItCode.Replace("'", "''") + "'   "
        Else
            If Not ItAlias = "" Then
                strsearch = strsearch + " AND  UPPER(MEDDESC.ITC_ALIAS) LIKE '" + ItAlias.Trim.ToUpper.Replace("'", "''") + "%'   "
            End If
            If Not ItDesc = "" Then
                strsearch = strsearch + " AND  UPPER(MEDDESC.ITC_DESC) LIKE '" + ItDesc.Trim.ToUpper.Replace("'", "''") + "%'   "
            End If
        End If

        ' The search text is appended to the query as extra conditions, which is why each clause
        ' begins with AND.
        arrData = New Cylaza.Mediware.CAS.Domain.IndentBLL().GetOutletTransaction(OuCode, Type, TransactionDate, TransactionTDate, strsearch)
        Dim dtTranList As DataTable

        If arrData.Rows.Count > 0 Then
            ' ToTable with distinct set to True gives one row per outlet name, in the order first
            ' seen. Each of these becomes a group heading.
            dtTranList = arrData.DefaultView.ToTable(True, "OUC_DESC")
            Dim oucblnk As Boolean = False
            Dim transblnk As Boolean = False
            Dim dtTrans As New DataTable
            str.AppendLine("<table id='tblTranList' cellpadding='3' cellspacing='0' border='0' width='100%' style='border-bottom:1px solid gray;width:100%;background-color:white;margin-top: 5px !important;'>")
            For cntro = 0 To dtTranList.Rows.Count - 1
                oucblnk = True
                Dim Ouc = dtTranList.Rows(cntro)("OUC_DESC")
                ' oucblnk is set True just above, so every outlet writes its heading line.
                If oucblnk = True Then
                    str.AppendLine("<tr><th  colspan='11' style='text-align: left;font-size: medium;font-weight: bold;border-top: 1px solid gray;' >")
                    str.AppendLine("Outlet : " & Ouc & "</th></tr>")
                    oucblnk = False
                End If
                ' Quotes in the outlet name are doubled for the DataTable filter, and the matching
                ' rows are reduced to distinct transaction names for this outlet. CopyToDataTable
                ' needs at least one match, and that holds because the outlet name came from these
                ' same rows.
                dtTrans = arrData.Select("OUC_DESC='" & Replace(Ouc, "'", "''") & "' ").CopyToDataTable.DefaultView.ToTable(True, "TRANSACTION")
                For cnttr = 0 To dtTrans.Rows.Count - 1
                    transblnk = True
                    Dim Transaction = dtTrans.Rows(cnttr)("TRANSACTION")
                    For Each row In arrData.Select("OUC_DESC='" & Replace(Ouc, "'", "''") & "' AND TRANSACTION='" & Replace(Transaction, "'", "''") & "' ")
                        ' transblnk is True only for the first row of each outlet and transaction
                        ' group. The transaction heading and column headers therefore print once
                        ' per group, and the serial counter restarts at 1. For example, an outlet
                        ' with Issue (two rows) and Return (one row) prints Issue 1, 2 and then
                        ' Return 1.
                        If transblnk = True Then
                            cntrow = 0
                            str.AppendLine("<tr><th colspan='11' style='text-align: left;font-size: medium;border-top: 1px solid gray;' >")
                            str.AppendLine("Transaction : " & row.Item("TRANSACTION") & "</th></tr>")
                            str.AppendLine("<tr>")
                            str.AppendLine("<th style='width:3%;border-top: 1px solid gray;border-bottom: 1px solid gray;font-weight:bold'                     >Sl#</th>")
                            str.AppendLine("<th style='width:15%;border-top: 1px solid gray;border-bottom: 1px solid gray;font-weight:bold'                     >Transaction Type</th>")
                            str.AppendLine("<th style='width:7%;border-top: 1px solid gray;border-bottom: 1px solid gray;font-weight:bold'                     >Doc#</th>")
                            str.AppendLine("<th style='width:12%;border-top: 1px solid gray;border-bottom: 1px solid gray;font-weight:bold'                     >Doc Date</th>")
                            str.AppendLine("<th style='width:10%;border-top: 1px solid gray;border-bottom: 1px solid gray;font-weight:bold'                     >Alias</th>")
                            str.AppendLine("<th style='width:10%;border-top: 1px solid gray;border-bottom: 1px solid gray;font-weight:bold'                    >Item</th>")
                            str.AppendLine("<th style='text-align: right;width:5%;border-top: 1px solid gray;border-bottom: 1px solid gray;font-weight:bold'   >Qty</th>")
                            str.AppendLine("<th style='text-align: right;width:6%;border-top: 1px solid gray;border-bottom: 1px solid gray;font-weight:bold'   >Loose</th>")
                            str.AppendLine("<th style='text-align: right;width:9%;border-top: 1px solid gray;border-bottom: 1px solid gray;font-weight:bold'                     >Batch</th>")
                            ' The Rate column appears only when ActualRateParam is "Y". The row
                            ' loop applies the same test, keeping header and cells aligned.
                            If ActualRateParam = "Y" Then
                                str.AppendLine("<th style='text-align: right;width:5%;border-top: 1px solid gray;border-bottom: 1px solid gray;font-weight:bold'   >Rate</th>")
                            End If
                            str.AppendLine("<th style='text-align: right;width:8%;border-top: 1px solid gray;border-bottom: 1px solid gray;white-space: normal;font-weight:bold'>Selling Rate</th>")
                            str.AppendLine("<th style='width:10%;border-top: 1px solid gray;border-bottom: 1px solid gray;padding-left:1%;font-weight:bold'>Remarks</th>")
                            str.AppendLine("</tr>")
                        End If
                        transblnk = False
                        str.AppendLine("<tr>")
                        str.AppendLine("<td  style='width:3%;'                   >" + (cntrow + 1).ToString + "</td>")
                        str.AppendLine("<td  style='width:15%;'                   >" + CType(IIf(IsDBNull(row.Item("Value")) = True, "", StrConv(row.Item("Value").ToString, VbStrConv.ProperCase)), String) + "</td>")
                        str.AppendLine("<td  style='width:7%;'                   >" + CType(IIf(IsDBNull(row.Item("DOCNO")) = True, "", row.Item("DOCNO").ToString), String) + "</td>")
                        ' Document dates print with a 12-hour time and an AM/PM marker. A DBNull
                        ' date prints as an empty cell.
                        str.AppendLine("<td  style='width:12%;'                   >" + CType(IIf(IsDBNull(row.Item("DOCDATE")) = True, "", GenFn.GetDateString(row.Item("DOCDATE"), "dd/MM/yyyy hh:mm:ss tt")), String) + "</td>")
                        str.AppendLine("<td  style='width:10%;'                   >" + CType(IIf(IsDBNull(row.Item("ITC_ALIAS")) = True, "", row.Item("ITC_ALIAS").ToString), String) + "</td>")
                        ' The item name is proper-cased. The visible text has & escaped to &amp;,
                        ' while the title attribute holds the unescaped name.
                        str.AppendLine("<td  style='white-space: initial;width:10%;'    title='" + CType(IIf(IsDBNull(row.Item("ITC_DESC")) = True, "", StrConv(row.Item("ITC_DESC").ToString, VbStrConv.ProperCase)), String) + "' >" + CType(IIf(IsDBNull(row.Item("ITC_DESC")) = True, "", Replace(StrConv(row.Item("ITC_DESC").ToString, VbStrConv.ProperCase), "&", "&amp;")), String) + "</td>")
                        str.AppendLine("<td  style='text-align: right;width:5%;' >" + CType(IIf(IsDBNull(row.Item("QTY")) = True, "", row.Item("QTY").ToString), String) + "</td>")
                        str.AppendLine("<td  style='text-align: right;width:6%;' >" + CType(IIf(IsDBNull(row.Item("LOOSE")) = True, "", row.Item("LOOSE").ToString), String) + "</td>")
                        str.AppendLine("<td  style='text-align: right;width:9%;'                   >" + CType(IIf(IsDBNull(row.Item("BATCH")) = True, "", row.Item("BATCH").ToString), String) + "</td>")
                        If ActualRateParam = "Y" Then
                            ' Rate and selling rate are converted with Val and shown with two
                            ' decimals. "12.5" prints as "12.50", and text with no leading number
                            ' prints as "0.00".
                            str.AppendLine("<td  style='text-align: right;width:5%;' >" + CType(IIf(IsDBNull(row.Item("Rate")) = True, "", Format(Val(row.Item("Rate").ToString), "#0.00")), String) + "</td>")
                        End If
                        str.AppendLine("<td  style='text-align: right;width:8%;white-space: normal;' >" + CType(IIf(IsDBNull(row.Item("MRP")) = True, "", Format(Val(row.Item("MRP").ToString), "#0.00")), String) + "</td>")
                        str.AppendLine("<td  style='white-space: initial;width:10%;padding-left:1%;' >" + CType(IIf(IsDBNull(row.Item("REMARKS")) = True, "", row.Item("REMARKS").ToString), String) + "</td>")
                        str.AppendLine("</tr>")
                        cntrow = cntrow + 1
                    Next
                    oucblnk = True
                Next
            Next

            str.AppendLine("</table>")

            ' [Report] receives the whole grouped table, and the user, time and remarks
            ' placeholders are filled as in the other PDF prints.
            tem = tem.Replace("[Report]", str.ToString())
            tem = tem.Replace("[Username]", Session("UserName").ToString)
            tem = tem.Replace("[Datetime]", DateTime.Now.ToString("dd/MM/yyyy hh:mm:ss tt"))
            tem = tem.Replace("[Remarks]", "")
            Dim objgenpdf As New PDFGenerator()

            Dim PrintFileName = "TransactionPrint.pdf"
            objgenpdf.SourceHtmlString = tem
            objgenpdf.GenerateAndDownloadPdf(PrintFileName, False, False)

            If objgenpdf.ErrorString.Length > 0 Then
                If objgenpdf.DebugMode = True Then
                    Dim fs As FileStream = Nothing
                    Dim fpath As String = Me.Server.MapPath("../Errorlog/") + "IT_GetTransaction_" & DateTime.Now.ToString("dd-MM-yyyy hh-mm-ss") & ".html"
                    If Not File.Exists(fpath) Then
                        fs = File.Create(fpath)
                    Else
                        fs = File.Open(fpath, FileMode.Append)
                    End If
                    Dim sw As StreamWriter = New StreamWriter(fs)
                    sw.Write(tem)
                    sw.Close()
                    fs.Dispose()
                End If
                ' With no Try in this method, this exception is not logged here and propagates to
                ' the page.
                Throw New Exception(objgenpdf.ErrorString)
            End If
        Else
            ' No transactions in the range means no PDF, and the no-content panel is shown
            ' instead.
            DivNoContent.Visible = True
        End If
    End Sub
End Class
