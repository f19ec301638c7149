' Sign-in stand-in: logon.aspx?UserID=... signs that user in and returns to ReturnUrl.
Public Class Logon
    Implements IHttpHandler, SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest

        Dim query As Specialized.NameValueCollection = context.Request.QueryString

        If query("UserID") <> "" Then
            context.Session("UserID") = query("UserID")
            context.Session("ScreenResolution") = query("ScreenResolution")
            context.Session("PassiveNode") = query("PassiveNode") = "True"
            context.Response.Redirect(If(query("ReturnUrl"), "default.aspx"))
        End If

    End Sub

End Class
