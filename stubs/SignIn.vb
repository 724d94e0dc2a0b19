' Stand-in for the sign-in of the larger program, which is not part of this code.
' Served at login.aspx (see web.config): GET shows a form; POST checks the user and password
' against the <credentials> of web.config, sets the forms sign-in cookie and goes to ReturnUrl.
' A wrong user or password is refused with 401.
Imports System.Web.Security

Public Class SignIn
    Implements IHttpHandler

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim request As HttpRequest = context.Request
        If request.HttpMethod = "POST" Then
            Dim user As String = request.Form("user")
            If user <> "" AndAlso FormsAuthentication.Authenticate(user, request.Form("password")) Then
                FormsAuthentication.SetAuthCookie(user, False)
                context.Response.Redirect(If(String.IsNullOrEmpty(request.Form("ReturnUrl")), "TransferWithCostDocument.aspx", request.Form("ReturnUrl")), False)
                Return
            End If
            context.Response.StatusCode = 401
        End If
        context.Response.ContentType = "text/html"
        context.Response.Write("<html><body><form method=""post""><input type=""hidden"" name=""ReturnUrl"" value=""" & HttpUtility.HtmlAttributeEncode(request.QueryString("ReturnUrl")) & """>" &
                               "User <input name=""user""> Password <input name=""password"" type=""password""> <button type=""submit"">Sign in</button></form></body></html>")
    End Sub
End Class
