''' <summary>
''' Stand-in for the application's sign-in page, which is no part of this code. It checks no
''' password: it puts the user name, clinic (code and name) and outlet of its query string in the
''' session under the keys the print page reads, then returns to ReturnUrl.
''' </summary>
Public Class SignInStandIn
    Implements IHttpHandler, SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal Context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim Query = Context.Request.QueryString
        Context.Session("UserName") = Query("UserName")
        Context.Session("HoCode") = If(Query("HoCode"), "")
        Context.Session("HoName") = Query("HoName")
        Context.Session("IndentOutletCode") = Query("OutletCode")
        Context.Session("IndentOutletName") = Query("OutletName")
        Context.Response.Redirect(Query("ReturnUrl"), False)
    End Sub
End Class
