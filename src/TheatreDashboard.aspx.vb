' Builds a theatre dashboard page that lays out the panels set for the user's group and serves the
' data those panels show. On a first load the hospital name is put in session and page one is
' drawn. Next and Prev clicks carry the page number through the hidCurpage hidden field, because
' nDashPgCount starts at 1 on every request. DrawDashboard writes a header and an empty div for
' each settings row, then queues client load calls. The four shared web methods, whose names match
' the DBC_UNIQUEID values, read the hospital code from session, take a D, W or M period and return
' chart XML or a table with a hidden txtDtStr input holding the period's date range.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Text
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web.UI


Partial Class Theatre_TheatreDashboard
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Used to check the session on each load and to register the client scripts that fill the
    ''' panels.
    ''' </summary>
    Private _genFun As New GenFunction
    ''' <summary>
    ''' Page number for this request only; it resets to 1 each time, and only the paging handler
    ''' changes it before drawing.
    ''' </summary>
    Private nDashPgCount As Integer = 1
    ''' <summary>
    ''' HTML-encodes any value after converting it to text, so database fields go into attribute
    ''' values and element content as text, not markup.
    ''' </summary>
    Private Shared Function HtmlText(ByVal value As Object) As String
        Return HttpUtility.HtmlEncode(Convert.ToString(value))
    End Function
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Runs before any Session read, on postbacks too.
        _genFun.CheckSession()
        ' Only the first request draws here; on a postback the dashboard is drawn by the paging
        ' handler instead.
        If Not Me.Page.IsPostBack Then
            If Len(Session("HoCode").ToString.Trim) > 0 Then
                ' Fetched with all three filters empty, so the full list is searched in memory.
                Dim dtMH As DataTable = New IndentBLL().GetMultiHospitalList("", "", "")
                ' Takes the first row whose MH_CODE equals the session hospital code; a matching
                ' row must exist for the index (0) to succeed.
                Session("HoName") = dtMH.Select("MH_CODE='" & Session("HoCode") & "'")(0).Item("MHC_DESC")
            End If
            DrawUserDashboard()
        End If
    End Sub
    ''' <summary>
    ''' Draws page nDashPgCount of the panels of the user's first group.
    ''' </summary>
    Private Sub DrawUserDashboard()
        ' Only the first returned group is used; with no rows nothing is drawn and divDash keeps
        ' whatever markup it had.
        Dim dtuserGrpcode As DataTable = New TheaterBLL().GetgroupCodeForUser(Session("UserCode"), Session("HoCode"))
        If Not IsNothing(dtuserGrpcode) AndAlso dtuserGrpcode.Rows.Count > 0 Then
            ' "TH" selects the theatre module's settings in GetDashboardSettings.
            DrawDashboard(dtuserGrpcode.Rows(0).Item("GRP_KEY"), "TH", nDashPgCount)
        End If
    End Sub
    ''' <summary>
    ''' Next and Prev step the page number kept in hidCurpage (empty is page 1) and redraw the
    ''' dashboard for it.
    ''' </summary>
    Protected Sub btnNext_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNext.ServerClick, btnPrev.ServerClick
        ' Val turns a non-numeric or empty value into 0, which Max raises to 1. Example:
        ' hidCurpage "2" gives 3 on Next and 1 on Prev; empty gives 2 on Next.
        nDashPgCount = Math.Max(Val(hidCurpage.Value), 1) + IIf(sender Is btnNext, 1, -1)
        ' Written back so the next click steps on from this page.
        hidCurpage.Value = nDashPgCount
        DrawUserDashboard()
    End Sub
    ''' <summary>
    ''' Lays out one page of panels from the group's settings rows, shows or hides the paging
    ''' buttons, and registers the load script for each panel drawn.
    ''' </summary>
    Private Sub DrawDashboard(ByVal GrpCode As Object, ByVal ModuleName As String, ByVal nDashpgCount As Integer)
        Dim dtDbSettings As DataTable = New TheaterBLL().GetDashboardSettings(GrpCode, ModuleName)
        Dim i, nDbCntOnPage As Integer
        Dim stbHtml As New System.Text.StringBuilder
        Dim sLoadFns As String = ""
        ' Four panels fit on a page.
        Dim nTotCntOnpg As Integer = 4
        nDbCntOnPage = 0
        i = 0
        If Not IsNothing(dtDbSettings) AndAlso dtDbSettings.Rows.Count > 0 Then
            Dim nRowsCount As Integer = dtDbSettings.Rows.Count
            ' The paging buttons only matter when there are more panels than fit on one page.
            If nRowsCount > nTotCntOnpg Then
                Me.divButtons.Style.Remove("display")
            Else
                Me.divButtons.Style.Add("display", "none")
            End If
            ' Prev shows from page 2 onward.
            If nDashpgCount > 1 Then
                btnPrev.Visible = True
            Else
                btnPrev.Visible = False
            End If

            ' Example with 7 rows: page 1 ends at 4 and starts at 0, drawing rows 0–3; any later
            ' page ends at 7 and starts at 4, drawing rows 4–6. Since i is 0 before the next step,
            ' every page past the first draws the same rows.
            nDbCntOnPage = IIf(nDashpgCount = 1, nTotCntOnpg, nRowsCount)
            If nRowsCount < nDbCntOnPage Then
                nDbCntOnPage = nRowsCount
            End If

            i = IIf(nDashpgCount = 1, 0, i + nTotCntOnpg)

            ' Next shows only when the end index is below the row count, which here means page 1
            ' with more than four rows.
            If nDbCntOnPage = nRowsCount Then
                btnNext.Visible = False
            Else
                btnNext.Visible = True
            End If

            While i < nDbCntOnPage
                ' The outer panel div takes its id from DB_CODE.
                stbHtml.AppendLine("<div  class='LGBorder LGShadow LabDashBoard' id='" & HtmlText(dtDbSettings.Rows(i).Item("DB_CODE")) & "'>")
                ' The four known ids get a period dropdown with id "cmb" plus the unique id; its
                ' D, W and M values are the Type values the web methods accept. This panel starts
                ' on Monthly.
                If dtDbSettings.Rows(i).Item("DBC_UNIQUEID") = "THBOOKCANCEL" Then
                    stbHtml.AppendLine("<h1 data-name='" & HtmlText(dtDbSettings.Rows(i).Item("DBC_DISPLAYNAME")) & "' title='" & HtmlText(dtDbSettings.Rows(i).Item("DBC_DASHBOARDNOTE")) & "'>" & HtmlText(dtDbSettings.Rows(i).Item("DBC_DISPLAYNAME")) & "<select class='Timepicker' id='cmb" & HtmlText(dtDbSettings.Rows(i).Item("DBC_UNIQUEID")) & "'><option value='D'>Today</option><option value='W'>Weekly</option><option value='M' selected='true'>Monthly</option></select></h1>")
                ElseIf dtDbSettings.Rows(i).Item("DBC_UNIQUEID") = "TOP10SURGERIES" Then
                    ' This panel alone starts on Weekly.
                    stbHtml.AppendLine("<h1 data-name='" & HtmlText(dtDbSettings.Rows(i).Item("DBC_DISPLAYNAME")) & "' title='" & HtmlText(dtDbSettings.Rows(i).Item("DBC_DASHBOARDNOTE")) & "'>" & HtmlText(dtDbSettings.Rows(i).Item("DBC_DISPLAYNAME")) & "    <select class='Timepicker' id='cmb" & HtmlText(dtDbSettings.Rows(i).Item("DBC_UNIQUEID")) & "'><option value='D'>Today</option><option value='W' selected='true'>Weekly</option><option value='M'>Monthly</option></select> </h1>")
                ElseIf dtDbSettings.Rows(i).Item("DBC_UNIQUEID") = "SURGERYDIAGNOSIS" Then
                    stbHtml.AppendLine("<h1 data-name='" & HtmlText(dtDbSettings.Rows(i).Item("DBC_DISPLAYNAME")) & "' title='" & HtmlText(dtDbSettings.Rows(i).Item("DBC_DASHBOARDNOTE")) & "'>" & HtmlText(dtDbSettings.Rows(i).Item("DBC_DISPLAYNAME")) & "<select class='Timepicker' id='cmb" & HtmlText(dtDbSettings.Rows(i).Item("DBC_UNIQUEID")) & "'><option value='D'>Today</option><option value='W'>Weekly</option><option value='M' selected='true'>Monthly</option></select></h1>")
                ElseIf dtDbSettings.Rows(i).Item("DBC_UNIQUEID") = "SURGERYCOMPLETED" Then
                    stbHtml.AppendLine("<h1 data-name='" & HtmlText(dtDbSettings.Rows(i).Item("DBC_DISPLAYNAME")) & "' title='" & HtmlText(dtDbSettings.Rows(i).Item("DBC_DASHBOARDNOTE")) & "'>" & HtmlText(dtDbSettings.Rows(i).Item("DBC_DISPLAYNAME")) & "<select class='Timepicker' id='cmb" & HtmlText(dtDbSettings.Rows(i).Item("DBC_UNIQUEID")) & "'><option value='D'>Today</option><option value='W'>Weekly</option><option value='M' selected='true'>Monthly</option></select></h1>")
                Else
                    ' Other ids get a plain header with no data-name and no dropdown.
                    stbHtml.AppendLine("<h1 title='" & HtmlText(dtDbSettings.Rows(i).Item("DBC_DASHBOARDNOTE")) & "'>" & HtmlText(dtDbSettings.Rows(i).Item("DBC_DISPLAYNAME")) & "</h1>")
                End If

                ' Left empty; its id, data-dim and data-type give the client script where to draw
                ' and which chart size and type to use.
                stbHtml.AppendLine(" <div class='DashBoardDiv' id='div" & HtmlText(dtDbSettings.Rows(i).Item("DBC_UNIQUEID")) & "' data-dim='" & HtmlText(dtDbSettings.Rows(i).Item("GRAPHDIMENSION")) & "' data-type='" & HtmlText(dtDbSettings.Rows(i).Item("GRAPHTYPE")) & "'>")
                stbHtml.AppendLine("</div>")
                stbHtml.AppendLine("</div>")

                ' add script for loading each dashboard
                Select Case dtDbSettings.Rows(i).Item("DBC_UNIQUEID")
                    ' Ids outside these four get no load call.
                    Case "THBOOKCANCEL"
                        sLoadFns = sLoadFns + "LoadBookingORcancellation();"
                    Case "TOP10SURGERIES"
                        sLoadFns = sLoadFns + "LoadTopSurgeries();"
                    Case "SURGERYDIAGNOSIS"
                        sLoadFns = sLoadFns + "LoadSurgerydiagnosis();"
                    Case "SURGERYCOMPLETED"
                        sLoadFns = sLoadFns + "LoadSurgeryCompleted();"

                End Select
                i = i + 1
            End While
        End If
        ' Replaces the whole panel area on each draw, so an empty settings table clears it.
        Me.divDash.InnerHtml = stbHtml.ToString
        ' The panel load calls are registered before FillFourDivsInPage; sLoadFns is empty when no
        ' known panel was drawn.
        _genFun.RunScript(Me, sLoadFns, True)
        _genFun.RunScript(Me, "FillFourDivsInPage();", True)
    End Sub
    <WebMethod()> _
    Public Shared Function THBOOKCANCEL(ByVal Type As String) As String
        Dim dtTHBOOKCANCEL As New DataTable
        Dim stbLabels As New StringBuilder
        Dim stbSet1values As New StringBuilder
        Dim stbSet2values As New StringBuilder
        Dim sGraph As New System.Text.StringBuilder
        Dim sdate As String = ""
        ' D is today only; W spans from seven days before today to today, M from thirty days
        ' before. Any other Type leaves sdate empty while the query still runs with that Type.
        If Type = "D" Then
            sdate = New GenFunction().GetDateString(Date.Now.Date, "dd/MM/yyyy")
        ElseIf Type = "W" Then
            sdate = New GenFunction().GetDateString(Date.Now.Date.AddDays(-7), "dd/MM/yyyy") & " - " & New GenFunction().GetDateString(Date.Now.Date, "dd/MM/yyyy")
        ElseIf Type = "M" Then
            sdate = New GenFunction().GetDateString(Date.Now.Date.AddDays(-30), "dd/MM/yyyy") & " - " & New GenFunction().GetDateString(Date.Now.Date, "dd/MM/yyyy")
        End If
        ' Type goes to the query unchanged, and the hospital comes from the caller's session.
        dtTHBOOKCANCEL = New TheaterBLL().GetTheatreBookingAndCancelDashBoardData(HttpContext.Current.Session("HoCode"), Type)

        sGraph.Append("<graph  labelDisplay='Wrap' maxLabelWidthPercent='100' slantLabels='1' xAxisName='Theatre' yAxisName='Count' rotatevalues='1' placevaluesinside='0' ")


        If Not IsNothing(dtTHBOOKCANCEL) AndAlso dtTHBOOKCANCEL.Rows.Count > 0 Then
            ' Categories and both datasets are filled in one pass, so the nth set in each dataset
            ' lines up with the nth theatre.
            For Each dr As DataRow In dtTHBOOKCANCEL.Rows
                stbLabels.AppendLine("<category label='" & HtmlText(dr("THC_DESC").ToString.Trim) & "' />")
                stbSet1values.AppendLine("<set value='" & HtmlText(dr("SBOOKING").ToString.Trim) & "' />")
                stbSet2values.AppendLine("<set value='" & HtmlText(dr("SCANCEL").ToString.Trim) & "' />")
            Next
            ' Ends the attribute list of the graph tag opened above before its children are added.
            sGraph.Append(" decimals='1' useEllipsesWhenOverflow='0' legendshadow='0' legendborderalpha='0' legendbgcolor='FFFFFF'  pieSliceDepth='30'>")
            sGraph.Append("<categories>")
            sGraph.Append(stbLabels.ToString())
            sGraph.Append("</categories>")
            ' Series names and colours are fixed; SBOOKING feeds the first series and SCANCEL the
            ' second.
            sGraph.Append("<dataset seriesname='Booking' color='91C728' showvalues='1'>")
            sGraph.Append(stbSet1values.ToString())
            sGraph.Append("</dataset>")
            sGraph.Append("<dataset seriesname='Cancellation' color='AFD8F8' showvalues='1'>")
            sGraph.Append(stbSet2values.ToString())
            sGraph.Append(" </dataset>")
        End If
        sGraph.Append(" </graph>")
        ' The date range travels after the chart XML in the same string.
        sGraph.Append("   <input type='hidden' id='txtDtStr' value='" & Trim(sdate) & "' />")

        Return sGraph.ToString
    End Function
    <WebMethod()> _
    Public Shared Function TOP10SURGERIES(ByVal Type As String, ByVal LastValue As String) As Dictionary(Of String, String)
        Dim dtTop10Surgeries As New DataTable
        Dim stbTable As New StringBuilder
        Dim sdate As String
        Dim nRowCount As Integer = 1
        ' Never changes here, so LastTotal is always returned as 0.
        Dim LastTotal As Integer = 0
        sdate = ""
        If Type = "D" Then
            sdate = New GenFunction().GetDateString(Date.Now.Date, "dd/MM/yyyy")
        ElseIf Type = "W" Then
            sdate = New GenFunction().GetDateString(Date.Now.Date.AddDays(-7), "dd/MM/yyyy") & " - " & New GenFunction().GetDateString(Date.Now.Date, "dd/MM/yyyy")
        ElseIf Type = "M" Then
            sdate = New GenFunction().GetDateString(Date.Now.Date.AddDays(-30), "dd/MM/yyyy") & " - " & New GenFunction().GetDateString(Date.Now.Date, "dd/MM/yyyy")
        End If
        ' Here the hidden date input comes before the table, not after it.
        stbTable.Append("<input type='hidden' id='txtDtStr' value='" & Trim(sdate) & "' />")
        ' Ranks follow the row order the query returns; nothing is sorted here.
        dtTop10Surgeries = New TheaterBLL().GetTOP10Surgeries(HttpContext.Current.Session("HoCode"), Type)
        If Not IsNothing(dtTop10Surgeries) AndAlso dtTop10Surgeries.Rows.Count > 0 Then
            stbTable.Append("<table id='tblprocedures' class='gradienttable' width='100%' border='0' cellpadding='0' cellspacing='1' style='color:black !important;'>")
            stbTable.Append("<thead><tr bgcolor='#e3e3e3'>")
            stbTable.Append("<th><p>Rank#</p></th>")
            stbTable.Append("<th align='left'><p>Surgery</p></th>")
            stbTable.Append("<th><p>Count</p></th>")
            stbTable.Append("</tr></thead>")
            For Each drow As DataRow In dtTop10Surgeries.Rows
                stbTable.Append("<tr>")
                ' Rank is the running row number, starting at 1.
                stbTable.Append("<td align='center'><p>" & nRowCount & "</p></td>")
                ' Surgery names are shown in proper case.
                stbTable.Append("<td><p>" & HtmlText(StrConv(drow("SRC_DESC").ToString.Trim, VbStrConv.ProperCase)) & "</p></td>")
                stbTable.Append("<td align='center'><p>" & HtmlText(drow("CNT").ToString.Trim) & "</p></td>")
                stbTable.Append("</tr>")
                ' The check runs after the increment, so at most LastValue rows are written and
                ' nRowCount - 1 counts them; a LastValue of 0 or less still writes one row.
                nRowCount = nRowCount + 1
                ' LastValue is text, so the comparison converts it to a number. Example: "10" with
                ' 15 rows writes 10 rows and stops.
                If nRowCount > LastValue Then Exit For
            Next
            stbTable.Append("</table>")
        End If
        ' Keys are Table, RowsCount and LastTotal, with the numbers stored as strings; with no
        ' data, Table holds only the hidden input and RowsCount is "0".
        Dim dReturn As New Dictionary(Of String, String)
        dReturn.Add("Table", stbTable.ToString)
        dReturn.Add("RowsCount", nRowCount - 1)
        dReturn.Add("LastTotal", LastTotal)
        Return dReturn
    End Function
    <WebMethod()> _
    Public Shared Function SURGERYDIAGNOSIS(ByVal Type As String) As String
        Dim dtSURGERYDIAGNOSIS As New DataTable
        Dim stbGraph As New StringBuilder
        Dim sdate As String = ""
        If Type = "D" Then
            sdate = New GenFunction().GetDateString(Date.Now.Date, "dd/MM/yyyy")
        ElseIf Type = "W" Then
            sdate = New GenFunction().GetDateString(Date.Now.Date.AddDays(-7), "dd/MM/yyyy") & " - " & New GenFunction().GetDateString(Date.Now.Date, "dd/MM/yyyy")
        ElseIf Type = "M" Then
            sdate = New GenFunction().GetDateString(Date.Now.Date.AddDays(-30), "dd/MM/yyyy") & " - " & New GenFunction().GetDateString(Date.Now.Date, "dd/MM/yyyy")
        End If
        dtSURGERYDIAGNOSIS = New TheaterBLL().GetDiagnosisWiseSurgeryDetails(HttpContext.Current.Session("HoCode"), Type)

        ' The graph element is closed even when there are no rows, giving an empty chart.
        stbGraph.Append("<graph xAxisName='ICDS Codes' yAxisName='Count' pieSliceDepth='30' >")
        If Not IsNothing(dtSURGERYDIAGNOSIS) AndAlso dtSURGERYDIAGNOSIS.Rows.Count > 0 Then
            For Each dRow As DataRow In dtSURGERYDIAGNOSIS.Rows
                ' The short ICC_ALIAS is the set name but hidden by showName='0'; the full
                ' description, in proper case, goes in the tooltip.
                stbGraph.Append("<set name='" & HtmlText(dRow("ICC_ALIAS").ToString.Trim) & "'  value='" & HtmlText(dRow("CNT").ToString.Trim) & "' toolText='" & HtmlText(StrConv(dRow("ICC_DESC"), VbStrConv.ProperCase)) & "' showName='0' />")
            Next
        End If
        stbGraph.Append("</graph>")
        stbGraph.Append("   <input type='hidden' id='txtDtStr' value='" & Trim(sdate) & "' />")

        Return stbGraph.ToString
    End Function
    <WebMethod()> _
    Public Shared Function SURGERYCOMPLETED(ByVal Type As String) As String
        Dim dtSURGERYCOMPLETED As New DataTable
        Dim stbGraph As New StringBuilder
        Dim sdate As String = ""
        If Type = "D" Then
            sdate = New GenFunction().GetDateString(Date.Now.Date, "dd/MM/yyyy")
        ElseIf Type = "W" Then
            sdate = New GenFunction().GetDateString(Date.Now.Date.AddDays(-7), "dd/MM/yyyy") & " - " & New GenFunction().GetDateString(Date.Now.Date, "dd/MM/yyyy")
        ElseIf Type = "M" Then
            sdate = New GenFunction().GetDateString(Date.Now.Date.AddDays(-30), "dd/MM/yyyy") & " - " & New GenFunction().GetDateString(Date.Now.Date, "dd/MM/yyyy")
        End If
        ' Period handling and the hospital lookup match the other web methods.
        dtSURGERYCOMPLETED = New TheaterBLL().GetDoctorWiseSurgeryCompletedDetails(HttpContext.Current.Session("HoCode"), Type)
        stbGraph.Append("<graph xAxisName='Doctor' yAxisName='Count' pieSliceDepth='30' >")
        If Not IsNothing(dtSURGERYCOMPLETED) AndAlso dtSURGERYCOMPLETED.Rows.Count > 0 Then
            For Each dRow As DataRow In dtSURGERYCOMPLETED.Rows
                ' Each doctor's alias names the set and the full name, in proper case, is its
                ' tooltip.
                stbGraph.Append("<set name='" & HtmlText(dRow("ALIASNAME").ToString.Trim) & "'  value='" & HtmlText(dRow("CNT").ToString.Trim) & "' toolText='" & HtmlText(StrConv(dRow("DOCTORNAME"), VbStrConv.ProperCase)) & "' showName='0' />")
            Next
        End If
        stbGraph.Append("</graph>")
        stbGraph.Append("   <input type='hidden' id='txtDtStr' value='" & Trim(sdate) & "' />")

        Return stbGraph.ToString
    End Function
End Class
