' Stand-in for the directory sign-in service: it asks for a user ID, the screen resolution (the browser's own) and
' whether this node is passive, puts them into the session and sends the browser back to ReturnUrl. It checks no
' password and grants no role: the page's security-admin check stays in force.
Imports System.Web
Imports System.Web.SessionState

Public Class SignIn
    Implements IHttpHandler, IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim request As HttpRequest = context.Request
        If request.HttpMethod = "POST" Then
            context.Session("UserID") = request.Form("UserID")
            context.Session("ScreenResolution") = request.Form("ScreenResolution")
            context.Session("PassiveNode") = request.Form("PassiveNode") = "on"
            context.Response.Redirect(If(request.QueryString("ReturnUrl"), "/"))
        Else
            context.Response.Write("<!DOCTYPE html><html><head><title>Sign In</title></head><body><form method=""post"">" &
                "<p>User ID <input name=""UserID"" /></p><p>Screen resolution <input name=""ScreenResolution"" id=""ScreenResolution"" /></p>" &
                "<p><label><input type=""checkbox"" name=""PassiveNode"" /> Passive node</label></p><p><button>Sign In</button></p></form>" &
                "<script>document.getElementById('ScreenResolution').value = screen.width + 'x' + screen.height;</script></body></html>")
        End If
    End Sub
End Class
