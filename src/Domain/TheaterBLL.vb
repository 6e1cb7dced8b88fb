Imports System.Web.Configuration
Imports Npgsql

Namespace Cylaza.Mediware.CAS.Domain
Public Class TheaterBLL
    ''' <summary>
    ''' The hospital's (@p0) theatre bookings from the first day of the period (@p1) up to today (@p2).
    ''' </summary>
    Private Const BOOKINGS As String = " FROM theatre_booking b JOIN theatre t ON t.thc_code = b.thc_code JOIN surgery s ON s.src_code = b.src_code" &
        " JOIN diagnosis i ON i.icc_code = b.icc_code JOIN doctor d ON d.doc_code = b.doc_code WHERE t.mh_code = @p0 AND b.tb_date BETWEEN @p1::date AND @p2::date"
    ''' <summary>
    ''' Fills a table from the database named by the "Theatre" connection string in web.config; the
    ''' values take the places @p0, @p1, ... of the query in their order.
    ''' </summary>
    Friend Shared Function GetDataTable(ByVal sSql As String, ByVal ParamArray aValues() As Object) As DataTable
        Dim dt As New DataTable
        Using con As New NpgsqlConnection(WebConfigurationManager.ConnectionStrings("Theatre").ConnectionString)
            Using cmd As New NpgsqlCommand(sSql, con)
                For i As Integer = 0 To aValues.Length - 1
                    cmd.Parameters.AddWithValue("p" & i, If(aValues(i), DBNull.Value))
                Next
                Using da As New NpgsqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using
        Return dt
    End Function
    ''' <summary>
    ''' The first day of the period: D today, W seven days back, M thirty days back. Any other type
    ''' has none, and so takes in no rows.
    ''' </summary>
    Private Shared Function PeriodStart(ByVal Type As Object) As Object
        Select Case Convert.ToString(Type)
            Case "D" : Return Date.Today
            Case "W" : Return Date.Today.AddDays(-7)
            Case "M" : Return Date.Today.AddDays(-30)
        End Select
        Return Nothing
    End Function
    ''' <summary>
    ''' Runs a query over BOOKINGS for the hospital and the period of that type.
    ''' </summary>
    Private Shared Function GetPeriodData(ByVal sSql As String, ByVal HoCode As Object, ByVal Type As Object) As DataTable
        Return GetDataTable(sSql, HoCode, PeriodStart(Type), Date.Today)
    End Function
    Public Function GetgroupCodeForUser(ByVal UserCode As Object, ByVal HoCode As Object) As DataTable
        Return GetDataTable("SELECT grp_key FROM user_group WHERE user_code = @p0 AND mh_code = @p1 ORDER BY grp_key", UserCode, HoCode)
    End Function
    Public Function GetDashboardSettings(ByVal GrpCode As Object, ByVal ModuleName As String) As DataTable
        Return GetDataTable("SELECT d.db_code, d.dbc_uniqueid, d.dbc_displayname, d.dbc_dashboardnote, g.graphdimension, g.graphtype" &
            " FROM group_dashboard g JOIN dashboard d ON d.db_code = g.db_code WHERE g.grp_key = @p0 AND d.module_name = @p1 ORDER BY g.display_order", GrpCode, ModuleName)
    End Function
    Public Function GetTheatreBookingAndCancelDashBoardData(ByVal HoCode As Object, ByVal Type As Object) As DataTable
        Return GetPeriodData("SELECT t.thc_desc, COUNT(*) AS sbooking, COUNT(*) FILTER (WHERE b.status = 'CANCELLED') AS scancel" & BOOKINGS &
            " GROUP BY t.thc_code, t.thc_desc ORDER BY t.thc_desc", HoCode, Type)
    End Function
    Public Function GetTOP10Surgeries(ByVal HoCode As Object, ByVal Type As Object) As DataTable
        Return GetPeriodData("SELECT s.src_desc, COUNT(*) AS cnt" & BOOKINGS & " AND b.status <> 'CANCELLED'" &
            " GROUP BY s.src_code, s.src_desc ORDER BY cnt DESC, s.src_desc LIMIT 10", HoCode, Type)
    End Function
    Public Function GetDiagnosisWiseSurgeryDetails(ByVal HoCode As Object, ByVal Type As Object) As DataTable
        Return GetPeriodData("SELECT i.icc_alias, i.icc_desc, COUNT(*) AS cnt" & BOOKINGS &
            " GROUP BY i.icc_code, i.icc_alias, i.icc_desc ORDER BY i.icc_alias", HoCode, Type)
    End Function
    Public Function GetDoctorWiseSurgeryCompletedDetails(ByVal HoCode As Object, ByVal Type As Object) As DataTable
        Return GetPeriodData("SELECT d.aliasname, d.doctorname, COUNT(*) AS cnt" & BOOKINGS & " AND b.status = 'COMPLETED'" &
            " GROUP BY d.doc_code, d.aliasname, d.doctorname ORDER BY d.aliasname", HoCode, Type)
    End Function
End Class
End Namespace
