' Static factory that creates dashboard page instances; its private constructor stops the factory
' itself from being instantiated.
Namespace __ASP
Friend Class FastObjectFactory_app_web_theatredashboard_aspx_baf75564
    Private Sub New()
    End Sub
    Public Shared Function Create_ASP_theatre_theatredashboard_aspx() As Object
        Return New ASP.theatre_theatredashboard_aspx
    End Function
End Class
End Namespace
