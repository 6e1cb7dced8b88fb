Namespace Cylaza.Mediware.CAS.Domain
Public Class IndentBLL
    ''' <summary>
    ''' The hospitals, narrowed by each filter that is not empty: the hospital's code, its name, and
    ''' a user who belongs to a group in it.
    ''' </summary>
    Public Function GetMultiHospitalList(ByVal HoCode As String, ByVal HoName As String, ByVal UserCode As String) As DataTable
        Return TheaterBLL.GetDataTable("SELECT mh_code, mhc_desc FROM hospital WHERE (@p0 = '' OR mh_code = @p0) AND (@p1 = '' OR mhc_desc = @p1)" &
            " AND (@p2 = '' OR mh_code IN (SELECT mh_code FROM user_group WHERE user_code = @p2)) ORDER BY mh_code", HoCode, HoName, UserCode)
    End Function
End Class
End Namespace
