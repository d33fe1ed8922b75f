' Stand-in for the product's sign-in page and template list, which are not part of this
' project. It checks no password and grants no role: it puts each query-string value other
' than ReturnUrl into the session under its own name, then sends the browser to ReturnUrl.

Public Class SignInHandler
    Implements IHttpHandler, SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim query As Specialized.NameValueCollection = context.Request.QueryString
        If String.IsNullOrEmpty(query("UserID")) Then
            context.Response.ContentType = "text/plain"
            context.Response.Write("Sign in with ?UserID=...&PasswordListTemplateID=...&PasswordList=...&ScreenResolution=...&FormsBasedAuthentication=...&PassiveNode=...&MobileAccessEnabled=...&ReturnUrl=/local/path")
            Return
        End If
        For Each name As String In query.AllKeys
            If name <> "ReturnUrl" Then context.Session(name) = query(name)
        Next
        Dim returnUrl As String = query("ReturnUrl")
        If returnUrl IsNot Nothing AndAlso returnUrl.StartsWith("/") AndAlso Not returnUrl.StartsWith("//") Then context.Response.Redirect(returnUrl, False)
    End Sub

End Class
