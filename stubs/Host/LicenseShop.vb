' Stand-in for the licence shop, a billing service of the larger world that is not here: it
' answers that nothing was bought and adds no licence.
Namespace Stubs
    Public Class LicenseShop
        Implements IHttpHandler

        Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
            Get
                Return True
            End Get
        End Property

        Public Sub ProcessRequest(context As HttpContext) Implements IHttpHandler.ProcessRequest
            context.Response.ContentType = "text/html"
            context.Response.Write("<!DOCTYPE html><html><head><title>Buy Licenses</title></head><body>" &
                "<p>The licence shop is not part of this program. Nothing was bought, and no licence was added.</p></body></html>")
        End Sub
    End Class
End Namespace
