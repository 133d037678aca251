' Stand-in for the larger program's sign-in service, which is not part of this page: it asks for
' a user name (no password), signs that user in for the session and returns to the path given.
Imports System.Configuration
Imports System.Web.SessionState

Namespace Stubs
    Public Class SignIn
        Implements IHttpHandler, IRequiresSessionState

        Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
            Get
                Return True
            End Get
        End Property

        Public Sub ProcessRequest(context As HttpContext) Implements IHttpHandler.ProcessRequest
            If context.Request.HttpMethod = "POST" Then
                context.Session("UserID") = context.Request.Form("UserName")
                context.Session("ScreenResolution") = context.Request.Form("ScreenResolution")
                context.Session("PassiveNode") = CBool(If(ConfigurationManager.AppSettings("PassiveNode"), "False"))
                context.Response.Redirect(If(context.Request.QueryString("ReturnUrl"), "/"), False)
                Return
            End If
            context.Response.ContentType = "text/html"
            context.Response.Write("<!DOCTYPE html><html><head><title>Sign In</title></head><body><form method=""post"">" &
                "<label>User name: <input name=""UserName"" autofocus=""autofocus"" /></label>" &
                "<input type=""hidden"" name=""ScreenResolution"" id=""ScreenResolution"" />" &
                "<script type=""text/javascript"">document.getElementById('ScreenResolution').value = screen.width + 'x' + screen.height;</script>" &
                " <input type=""submit"" value=""Sign In"" /></form></body></html>")
        End Sub
    End Class
End Namespace
