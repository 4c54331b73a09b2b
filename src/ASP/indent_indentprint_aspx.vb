' Builds and renders a print-preview page as a fixed control tree on top of IndentPrint.
' FrameworkInitialize points the page at a shared string resource. It then calls
' __BuildControlTree, which assembles the head, the title bar, the form and the PGBorder container
' from the __BuildControl factories. The named factories also store their control in a same-named
' inherited field, so base-class code can reach it. The head skips its default rendering and goes
' through __Render__control2, which interleaves its children with literal script text and an
' encoded Module request value. Shared fields hold the resource and file dependencies, which the
' first instance loads and later instances reuse.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Namespace ASP
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class indent_indentprint_aspx
        Inherits Global.IndentPrint
        Implements System.Web.SessionState.IRequiresSessionState

        ''' <summary>
        ''' Becomes True once the first instance has filled the two fields below, so later instances
        ''' skip that work; it is shared across every instance in the application domain.
        ''' </summary>
        Private Shared __initialized As Boolean
        ''' <summary>
        ''' Holds the string resource read once; FrameworkInitialize hands it to each instance, and
        ''' literal controls and the head renderer copy slices of it by offset and length.
        ''' </summary>
        Private Shared __stringResource As Object
        ''' <summary>
        ''' Holds the wrapped paths of the markup and code-behind, registered on every instance in
        ''' FrameworkInitialize.
        ''' </summary>
        Private Shared __fileDependencies As Object

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            ' Set on every instance, before the one-time block, because it is per-instance state.
            Me.AppRelativeVirtualPath = "~/Indent/IndentPrint.aspx"
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' Upper bound 1 gives two slots, one for the markup path and one for the
                ' code-behind path.
                Dim dependencies(1) As String
                dependencies(0) = "~/Indent/IndentPrint.aspx"
                dependencies(1) = "~/Indent/IndentPrint.aspx.vb"
                __fileDependencies = GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' Runs outside the one-time block, so every instance raises the request's script
            ' timeout; the value is in seconds.
            Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' Returning False stops Page_ methods from being wired to events by name, so base-class
        ''' handlers run only if they are attached some other way.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                Return False
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control3() As HtmlTitle
            Dim pageTitle As New HtmlTitle()
            Return pageTitle
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control4() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "../CSS/bluestyle.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control5() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "../CSS/StyleReport.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control6() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "../css/EMRPatientRecord.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control7() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "../css/NSStyle.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control8() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "../css/EMRStyle.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control9() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "../jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control10() As HtmlLink
            Dim link As New HtmlLink()
            ' Unlike the other links, this path has no ../ prefix, so relative to
            ' ~/Indent/IndentPrint.aspx it resolves to ~/Indent/css/CommonStyles.css.
            link.Href = "css/CommonStyles.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control11() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "../ckeditor/contents.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControl__control2() As HtmlHead
            Dim head As New HtmlHead("head")
            Dim pageTitle As HtmlTitle = __BuildControl__control3()
            Dim blueStyleLink, reportStyleLink, recordStyleLink, nsStyleLink, emrStyleLink, jqueryUiLink, commonStyleLink, editorLink As HtmlLink
            Dim parser As IParserAccessor = head
            parser.AddParsedSubObject(pageTitle)
            blueStyleLink = __BuildControl__control4()
            parser.AddParsedSubObject(blueStyleLink)
            reportStyleLink = __BuildControl__control5()
            parser.AddParsedSubObject(reportStyleLink)
            recordStyleLink = __BuildControl__control6()
            parser.AddParsedSubObject(recordStyleLink)
            nsStyleLink = __BuildControl__control7()
            parser.AddParsedSubObject(nsStyleLink)
            emrStyleLink = __BuildControl__control8()
            parser.AddParsedSubObject(emrStyleLink)
            jqueryUiLink = __BuildControl__control9()
            parser.AddParsedSubObject(jqueryUiLink)
            commonStyleLink = __BuildControl__control10()
            parser.AddParsedSubObject(commonStyleLink)
            editorLink = __BuildControl__control11()
            parser.AddParsedSubObject(editorLink)
            ' With this delegate set, the head emits only what __Render__control2 writes instead
            ' of rendering its children by default.
            head.SetRenderMethodDelegate(New RenderMethod(AddressOf __Render__control2))
            Return head
        End Function

        ''' <summary>
        ''' Renders the head's children by fixed index, so adding, removing or reordering a call in
        ''' __BuildControl__control2 changes what each index writes. Any child added after index 8
        ''' is never written by this method.
        ''' </summary>
        Private Sub __Render__control2(ByVal __w As HtmlTextWriter, ByVal parameterContainer As Control)
            parameterContainer.Controls(0).RenderControl(__w)
            parameterContainer.Controls(1).RenderControl(__w)
            parameterContainer.Controls(2).RenderControl(__w)
            parameterContainer.Controls(3).RenderControl(__w)
            ' Puts the jQuery script after the stylesheets at indexes 1 to 3 and ahead of the
            ' remaining five.
            __w.Write(vbCrLf & "    <script type=""text/javascript"" src=""../jqueryui/js/jquery-1.9.0.js""></script>" & vbCrLf & "    ")
            parameterContainer.Controls(4).RenderControl(__w)
            parameterContainer.Controls(5).RenderControl(__w)
            parameterContainer.Controls(6).RenderControl(__w)
            parameterContainer.Controls(7).RenderControl(__w)
            parameterContainer.Controls(8).RenderControl(__w)
            ' Opens an inline document-ready handler and a single-quoted string literal that the
            ' Module value fills.
            __w.Write(vbCrLf & "    <script type=""text/javascript"">" & vbCrLf & "        $(document).ready(function () {" & vbCrLf & "            if ('")
            ' Request("Module") looks through the query string, form, cookies and server variables
            ' in turn. JavaScriptStringEncode escapes quotes, backslashes and control characters
            ' so the value stays within the quoted literal, and a missing key encodes to an empty
            ' string.
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Module")))
            ' Writes characters 0 to 904 of the shared resource right after the encoded value. The
            ' page's resource offsets run back to back: 0+905=905, 905+435=1340, 1340+328=1668,
            ' and 1668+468 ends at 2136.
            Me.WriteUTF8ResourceString(__w, 0, 905, True)
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlspTitle() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("span")
            spTitle = ctrl
            ctrl.ID = "spTitle"
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl("Print Preview"))
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControltitle() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("div")
            title = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("class", "TitleDisplay")
            ctrl.ID = "title"
            Dim titleSpan As HtmlGenericControl = __BuildControlspTitle()
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(titleSpan)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(905, 435, True))
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlimgDotMatrix() As HtmlImage
            Dim ctrl As New HtmlImage()
            imgDotMatrix = ctrl
            ctrl.Src = "../Img/matrixprint.png"
            ctrl.Alt = "Print"
            CType(ctrl, IAttributeAccessor).SetAttribute("title", "Print Report")
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "border:none;cursor:pointer;display:none;")
            ctrl.ID = "imgDotMatrix"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlhfopcslno() As HtmlInputHidden
            Dim ctrl As New HtmlInputHidden()
            hfopcslno = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hfopcslno"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlhidPatientIDOPB() As HtmlInputHidden
            Dim ctrl As New HtmlInputHidden()
            hidPatientIDOPB = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hidPatientIDOPB"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlbtPrint() As HtmlInputButton
            Dim ctrl As New HtmlInputButton()
            btPrint = ctrl
            ctrl.ID = "btPrint"
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "button")
            ctrl.Value = "button"
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "display: none;")
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlPrintAreaDiv() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("div")
            PrintAreaDiv = ctrl
            ctrl.ID = "PrintAreaDiv"
            CType(ctrl, IAttributeAccessor).SetAttribute("style", " width:100%; display:block;")
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlhdncurrency() As HtmlInputHidden
            Dim ctrl As New HtmlInputHidden()
            hdncurrency = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hdncurrency"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlhdnSession() As HtmlInputHidden
            Dim ctrl As New HtmlInputHidden()
            hdnSession = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hdnSession"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlhidNewChildptno() As HtmlInputHidden
            Dim ctrl As New HtmlInputHidden()
            hidNewChildptno = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hidNewChildptno"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlhidChildPatientAge() As HtmlInputHidden
            Dim ctrl As New HtmlInputHidden()
            hidChildPatientAge = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            ctrl.ID = "hidChildPatientAge"
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlDivNoContent() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("div")
            DivNoContent = ctrl
            CType(ctrl, IAttributeAccessor).SetAttribute("class", "cssNoContent")
            ctrl.ID = "DivNoContent"
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "margin-top: 59px; display: block ")
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            No Data Found !" & vbCrLf & "                        "))
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlPGBorder() As HtmlGenericControl
            Dim ctrl As New HtmlGenericControl("div")
            PGBorder = ctrl
            ctrl.ID = "PGBorder"
            CType(ctrl, IAttributeAccessor).SetAttribute("style", "margin-top:35px;")
            Dim dotMatrixImage As HtmlImage
            Dim noContentDiv As HtmlGenericControl
            Dim opcSlnoField, patientIdField As HtmlInputHidden
            Dim printButton As HtmlInputButton
            Dim printArea As HtmlGenericControl
            Dim currencyField, sessionField, childPtnoField, childAgeField As HtmlInputHidden
            Dim parser As IParserAccessor = ctrl
            ' Resource characters 1340 to 1667 come before the dot-matrix image, and characters
            ' 1668 to 2135 sit between that image and the hfopcslno field.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(1340, 328, True))
            dotMatrixImage = __BuildControlimgDotMatrix()
            parser.AddParsedSubObject(dotMatrixImage)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(1668, 468, True))
            opcSlnoField = __BuildControlhfopcslno()
            parser.AddParsedSubObject(opcSlnoField)
            parser.AddParsedSubObject(New LiteralControl("   " & vbCrLf & "                  "))
            patientIdField = __BuildControlhidPatientIDOPB()
            parser.AddParsedSubObject(patientIdField)
            parser.AddParsedSubObject(New LiteralControl(" " & vbCrLf & "                 "))
            printButton = __BuildControlbtPrint()
            parser.AddParsedSubObject(printButton)
            ' The closing div tag written here ends an element opened earlier in the rendered
            ' text, not PGBorder itself, which the control closes when it renders.
            parser.AddParsedSubObject(New LiteralControl("                       " & vbCrLf & "            </div>" & vbCrLf & "            "))
            printArea = __BuildControlPrintAreaDiv()
            parser.AddParsedSubObject(printArea)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            currencyField = __BuildControlhdncurrency()
            parser.AddParsedSubObject(currencyField)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            sessionField = __BuildControlhdnSession()
            parser.AddParsedSubObject(sessionField)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            childPtnoField = __BuildControlhidNewChildptno()
            parser.AddParsedSubObject(childPtnoField)
            parser.AddParsedSubObject(New LiteralControl(" " & vbCrLf & "            "))
            childAgeField = __BuildControlhidChildPatientAge()
            parser.AddParsedSubObject(childAgeField)
            parser.AddParsedSubObject(New LiteralControl(" " & vbCrLf & vbCrLf & vbCrLf & "            "))
            noContentDiv = __BuildControlDivNoContent()
            parser.AddParsedSubObject(noContentDiv)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & vbCrLf & "        "))
            Return ctrl
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Function __BuildControlfrmPrintPreview() As HtmlForm
            Dim form As New HtmlForm()
            frmPrintPreview = form
            form.ID = "frmPrintPreview"
            Dim titleDiv, borderDiv As HtmlGenericControl
            Dim parser As IParserAccessor = form
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & " " & vbCrLf & vbCrLf & vbCrLf & "      "))
            titleDiv = __BuildControltitle()
            parser.AddParsedSubObject(titleDiv)
            ' The close image is plain markup rather than a server control, and its onclick calls
            ' a closewindow function expected from the page's script. This literal also carries a
            ' closing div tag.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & " " & vbCrLf & "            <img id=""imgbtnclose"" alt=""Close"" title=""Close"" src=""../img/Icon_Close.jpg"" style=""border: none;""" & vbCrLf & "                onclick=""closewindow();"" />" & vbCrLf & "        </div>" & vbCrLf & "    " & vbCrLf & vbCrLf & "  " & vbCrLf & vbCrLf & vbCrLf & vbCrLf & "    "))
            borderDiv = __BuildControlPGBorder()
            parser.AddParsedSubObject(borderDiv)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & "    "))
            Return form
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As indent_indentprint_aspx)
            InitializeCulture()
            Dim head As HtmlHead
            Dim form As HtmlForm
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
            head = __BuildControl__control2()
            parser.AddParsedSubObject(head)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
            form = __BuildControlfrmPrintPreview()
            parser.AddParsedSubObject(form)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            ' Must come before __BuildControlTree, because the resource-based literal controls
            ' created there read from this pointer at offsets starting from 0.
            Me.SetStringResourcePointer(__stringResource, 0)
            __BuildControlTree(Me)
            AddWrappedFileDependencies(__fileDependencies)
            ' Turns on request validation for this request; Request("Module") is read later during
            ' rendering, after this call.
            Request.ValidateInput()
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return -1005169166
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
            ' Passes the request straight to the base page pipeline, which drives
            ' FrameworkInitialize and rendering.
            MyBase.ProcessRequest(context)
        End Sub

    End Class
End Namespace
