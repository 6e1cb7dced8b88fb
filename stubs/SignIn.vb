Imports System.Web

''' <summary>
''' Stand-in for the hospital system's sign-in page, which is not part of this code. It checks no
''' password: it puts the user code and hospital code it is given into the session and opens the
''' dashboard.
''' </summary>
Public Class SignIn
    Implements IHttpHandler, SessionState.IRequiresSessionState
    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property
    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        If context.Request.HttpMethod = "POST" Then
            context.Session("UserCode") = context.Request.Form("UserCode")
            context.Session("HoCode") = context.Request.Form("HoCode")
            context.Response.Redirect("~/Theatre/TheatreDashboard.aspx")
        Else
            context.Response.Write("<!DOCTYPE html><html><body><h2>Sign in (stand-in)</h2><form method='post'>" &
                "User code <input name='UserCode' /> Hospital code <input name='HoCode' /> <input type='submit' value='Sign in' /></form></body></html>")
        End If
    End Sub
End Class
