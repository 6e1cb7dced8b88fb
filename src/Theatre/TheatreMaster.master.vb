Partial Public Class Theatre_TheatreMaster
    Inherits System.Web.UI.MasterPage
    Protected litHoName As System.Web.UI.WebControls.Literal
    ''' <summary>
    ''' Shows the hospital's name, which the content page's Page_Load puts into the session before
    ''' this runs.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        litHoName.Text = System.Web.HttpUtility.HtmlEncode(Convert.ToString(Session("HoName")))
    End Sub
End Class
