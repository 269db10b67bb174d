''' <summary>
''' STAND-IN for the hospital program's sign-in page, which is not rebuilt here: Login.aspx?ReturnUrl=...
''' asks for a user name, keeps the one it is given in the session as the signed-in user, and goes back
''' to the page asked for. It checks no password.
''' </summary>
Public Class SignInStandIn
    Implements IHttpHandler, SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim returnUrl As String = context.Request("ReturnUrl")
        If Not returnUrl Like "/*" Then
            returnUrl = "/EMR/TPRChart.aspx"
        End If
        If context.Request("UserName") <> "" Then
            context.Session("UserName") = context.Request("UserName")
            context.Response.Redirect(returnUrl)
        End If
        context.Response.Write("<html><head><title>Sign in</title></head><body><form method='get'><h3>Sign in (stand-in)</h3>" &
                               "<input type='hidden' name='ReturnUrl' value='" & HttpUtility.HtmlAttributeEncode(returnUrl) & "' />" &
                               "User name <input type='text' name='UserName' /> <input type='submit' value='Sign in' /></form></body></html>")
    End Sub
End Class
