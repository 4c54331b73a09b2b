Imports Cylaza.Mediware.CAS.Domain

Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>Helpers shared by the prints: session, hospital header, print tables, dates, log and scripts.</summary>
    Public Class GenFunction

        ''' <summary>Sends a request with no signed-in user to the sign-in page, which returns to this URL.</summary>
        Public Sub CheckSession()
            Dim Context As HttpContext = HttpContext.Current
            If Context.Session("UserName") Is Nothing Then
                Context.Response.Redirect(VirtualPathUtility.ToAbsolute(ConfigurationManager.AppSettings("LoginPage")) & "?ReturnUrl=" & HttpUtility.UrlEncode(Context.Request.RawUrl), True)
            End If
        End Sub

        ''' <summary>Fills [HospitalName] and [Address] of a template from the hospital record.</summary>
        Public Function HospitalInformation(ByRef FileData As String, ByVal HoCode As String) As Boolean
            Dim Hospital As DataRow = New HospitalBLL().RetrieveAsDt.Rows(0)
            Dim Parts As New List(Of String)
            For Each Column In {"HospitalAddress1", "HospitalAddress2", "HospitalAddress3", "HospitalAddress4"}
                If Not IsDBNull(Hospital(Column)) Then Parts.Add(Hospital(Column))
            Next
            Dim Address As String = String.Join(", ", Parts)
            If Not IsDBNull(Hospital("HospitalPhone")) Then Address &= "<br/>Phone : " & Hospital("HospitalPhone")
            If Not IsDBNull(Hospital("HospitalEmail")) Then Address &= "<br/>Email : " & Hospital("HospitalEmail")
            FileData = FileData.Replace("[HospitalName]", Hospital("HospitalName")).Replace("[Address]", Address)
            Return True
        End Function

        ''' <summary>
        ''' Reads the table definitions of a template. Each is an HTML comment:
        ''' "&lt;!--PrintTable name", then lines "Key=value" for the styles, and a line
        ''' "Field=Id|Title|Visible|HeaderStyle|ItemStyle" for each column, in order.
        ''' </summary>
        Public Function GetPrintTable(ByVal Html As String) As PrintTableList
            Dim List As New PrintTableList
            For Each Definition As Match In Regex.Matches(Html, "<!--PrintTable (.+?)\r?\n(.*?)-->", RegexOptions.Singleline)
                Dim Table As New PrintTable With {.Name = Definition.Groups(1).Value.Trim}
                For Each Line In Definition.Groups(2).Value.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                    Dim KeyValue = Line.Trim.Split({"="c}, 2)
                    Dim Value As String = If(KeyValue.Length > 1, KeyValue(1).Trim, "")
                    Select Case KeyValue(0)
                        Case "TableStyle" : Table.TableStyle = Value
                        Case "HeaderRowStyle" : Table.HeaderRowStyle = Value
                        Case "HeaderDefaultCellStyle" : Table.HeaderDefaultCellStyle = Value
                        Case "ItemRowStyle" : Table.ItemRowStyle = Value
                        Case "ItemDefaultCellStyle" : Table.ItemDefaultCellStyle = Value
                        Case "Field"
                            Dim Cells = (Value & "||||").Split("|"c)
                            Table.Fields.Add(New PrintTableField With {.Id = Cells(0), .Title = Cells(1), .Visible = Cells(2) <> "False", .HeaderStyle = Cells(3), .ItemStyle = Cells(4)})
                    End Select
                Next
                List.Add(Table)
            Next
            Return List
        End Function

        Public Function GetDateString(ByVal Value As Date, ByVal Format As String) As String
            Return Value.ToString(Format, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Parses a date written in Format; False when it does not parse.</summary>
        Public Function ConvertToDate(ByVal Value As String, ByRef Result As Date, ByVal Format As String) As Boolean
            Return Date.TryParseExact(Value, Format, CultureInfo.InvariantCulture, DateTimeStyles.None, Result)
        End Function

        ''' <summary>Appends a line to the day's log file in Errorlog/ under the site root.</summary>
        Public Sub AddToLogFile(ByVal Message As String, ByVal Ex As Exception, ByVal FormName As String, ByVal FunctionName As String)
            Dim Folder As String = HttpContext.Current.Server.MapPath("~/Errorlog/")
            Directory.CreateDirectory(Folder)
            File.AppendAllText(Folder & "ErrorLog_" & Date.Now.ToString("yyyyMMdd") & ".txt",
                String.Join(" | ", Date.Now.ToString("dd/MM/yyyy HH:mm:ss"), Message, FormName, FunctionName, If(Ex Is Nothing, "", Ex.ToString)) & Environment.NewLine)
        End Sub

        ''' <summary>Registers a script block on the page; addScriptTag wraps it in a script element.</summary>
        Public Sub RunScript(ByVal Page As UI.Page, ByVal Script As String, ByVal addScriptTag As Boolean)
            Page.ClientScript.RegisterClientScriptBlock(Page.GetType(), Script, Script, addScriptTag)
        End Sub
    End Class
End Namespace
