Imports System.Web
Imports System.Web.UI

Namespace Cylaza.Mediware.CAS.Domain
Public Class GenFunction
    ''' <summary>
    ''' With no user code in the session, sends the browser to the sign-in page and ends the request.
    ''' </summary>
    Public Sub CheckSession()
        If Len(Convert.ToString(HttpContext.Current.Session("UserCode"))) = 0 Then
            HttpContext.Current.Response.Redirect("~/Login.aspx", True)
        End If
    End Sub
    ''' <summary>
    ''' Registers the script through the ScriptManager, so it also runs after an async postback. Each
    ''' call gets its own key, so every script registered runs, in the order of the calls.
    ''' </summary>
    Public Sub RunScript(ByVal oPage As Page, ByVal sScript As String, ByVal bAddScriptTags As Boolean)
        ScriptManager.RegisterStartupScript(oPage, oPage.GetType(), Guid.NewGuid().ToString, sScript, bAddScriptTags)
    End Sub
    Public Function GetDateString(ByVal dDate As Date, ByVal sFormat As String) As String
        Return dDate.ToString(sFormat, System.Globalization.CultureInfo.InvariantCulture)
    End Function
End Class
End Namespace
