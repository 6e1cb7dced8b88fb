Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports Xunit

''' <summary>
''' Drives the running site (start.sh) on 127.0.0.1:8080 as a signed-in browser does, on the data
''' set in data.sql, which is loaded afresh before the tests run.
''' </summary>
Public Class DashboardTests
    Private Const DASHBOARD As String = "http://127.0.0.1:8080/Theatre/TheatreDashboard.aspx"
    ''' <summary>
    ''' A new instance, and so a new client and an empty cookie jar, is made for each test, so every
    ''' test starts signed out; the jar then carries the session cookie from SignIn to later
    ''' requests in the same test.
    ''' </summary>
    Private ReadOnly Client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer})

    ''' <summary>
    ''' Runs once, before the first test touches the class; ON_ERROR_STOP makes psql exit non-zero
    ''' at the first failing statement, so the tests never run on half-loaded data. UseShellExecute
    ''' must be False for EnvironmentVariables to reach psql.
    ''' </summary>
    Shared Sub New()
        Dim oStart As New ProcessStartInfo("psql", "-q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U theatre -d theatre -f data.sql") With {.UseShellExecute = False}
        oStart.EnvironmentVariables("PGPASSWORD") = "theatre"
        Using oPsql As Process = Process.Start(oStart)
            oPsql.WaitForExit()
            If oPsql.ExitCode <> 0 Then Throw New Exception("data.sql did not load")
        End Using
    End Sub

    ''' <summary>
    ''' The handler follows redirects, so the status checked and the text returned are those of the
    ''' last page reached, such as the dashboard after the sign-in post.
    ''' </summary>
    Private Function Send(ByVal oRequest As HttpRequestMessage) As String
        Dim oResponse As HttpResponseMessage = Client.SendAsync(oRequest).Result
        Assert.Equal(HttpStatusCode.OK, oResponse.StatusCode)
        Return oResponse.Content.ReadAsStringAsync().Result
    End Function
    ''' <summary>Signs in through the stand-in and returns the dashboard it opens.</summary>
    Private Function SignIn(ByVal sUserCode As String) As String
        ' The post puts the user code and hospital code TST into the session and is redirected to
        ' the dashboard, whose HTML Send returns.
        Dim oRequest As New HttpRequestMessage(HttpMethod.Post, "http://127.0.0.1:8080/Login.aspx")
        oRequest.Content = New FormUrlEncodedContent(New Dictionary(Of String, String) From {{"UserCode", sUserCode}, {"HoCode", "TST"}})
        Return Send(oRequest)
    End Function
    ''' <summary>Calls a page method as the PageMethods proxy does and returns its "d".</summary>
    Private Function CallMethod(ByVal sName As String, ByVal sJson As String) As Object
        ' Signs in first, so the call carries a session even when it is the test's first request.
        SignIn("TUSER")
        Dim oRequest As New HttpRequestMessage(HttpMethod.Post, DASHBOARD & "/" & sName)
        oRequest.Content = New StringContent(sJson, Text.Encoding.UTF8, "application/json")
        ' The page-method answer is a JSON object whose "d" holds the result: a string, or a
        ' dictionary such as the one with "Table" and "RowsCount".
        Return New JavaScriptSerializer().Deserialize(Of Dictionary(Of String, Object))(Send(oRequest))("d")
    End Function
    ''' <summary>Clicks Next or Prev as the UpdatePanel's async postback does.</summary>
    Private Function Click(ByVal sPage As String, ByVal sButton As String) As String
        ' __EVENTTARGET names the button, the ScriptManager field names the UpdatePanel and the
        ' button, and __ASYNCPOST with the X-MicrosoftAjax header asks for the partial,
        ' pipe-delimited answer instead of a full page.
        Dim oFields As New Dictionary(Of String, String) From {{"__EVENTTARGET", "ctl00$ContentPlaceHolder1$" & sButton}, {"__EVENTARGUMENT", ""},
            {"ctl00$ScriptManager1", "ctl00$ContentPlaceHolder1$UpdatePanel1|ctl00$ContentPlaceHolder1$" & sButton}, {"__ASYNCPOST", "true"}}
        ' View state and event validation must be sent back unchanged, and hidCurpage carries the
        ' page of panels now shown, which Next and Prev move from.
        For Each sName As String In {"__VIEWSTATE", "__EVENTVALIDATION", "hidCurpage"}
            ' A hidden field's value, from the page's HTML or from the last async answer.
            Dim sValue As String = Regex.Match(sPage, "(?:id=""(?:\w+_)?" & sName & """[^>]*?value=""|\|hiddenField\|" & sName & "\|)([^""|]*)").Groups(1).Value
            ' hidCurpage sits inside the content placeholder, so it is posted under its full name;
            ' the other two keep their own names.
            oFields(If(sName = "hidCurpage", "ctl00$ContentPlaceHolder1$hidCurpage", sName)) = sValue
        Next
        Dim oRequest As New HttpRequestMessage(HttpMethod.Post, DASHBOARD) With {.Content = New FormUrlEncodedContent(oFields)}
        oRequest.Headers.Add("X-MicrosoftAjax", "Delta=true")
        Return Send(oRequest)
    End Function
    ''' <summary>Every match's groups, joined.</summary>
    Private Shared Function Found(ByVal s As String, ByVal sPattern As String) As String
        ' For a pattern with two groups that matches twice, this gives "a b;c d"; no match gives
        ' an empty string.
        Return String.Join(";", Regex.Matches(s, sPattern).Cast(Of Match).Select(Function(m) String.Join(" ", m.Groups.Cast(Of Group).Skip(1).Select(Function(g) g.Value))))
    End Function
    ''' <summary>
    ''' 0 gives today's date alone; 7 gives the date seven days back, " - ", then today, both as
    ''' dd/MM/yyyy.
    ''' </summary>
    Private Shared Function Label(ByVal nDays As Integer) As String
        Dim sToday As String = Date.Today.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
        Return If(nDays = 0, sToday, Date.Today.AddDays(-nDays).ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture) & " - " & sToday)
    End Function

    <Fact>
    Public Sub SessionCheck_SendsToSignInThenOpensForTheSignedInUser()
        ' With no session yet, the dashboard sends the client to the sign-in form, which the
        ' client follows.
        Dim oResponse As HttpResponseMessage = Client.GetAsync(DASHBOARD).Result
        Assert.EndsWith("/Login.aspx", oResponse.RequestMessage.RequestUri.AbsolutePath)
        Assert.Contains("name='UserCode'", oResponse.Content.ReadAsStringAsync().Result)
        Assert.Contains("<h2>Test General Hospital</h2>", SignIn("TUSER"))
    End Sub

    <Fact>
    Public Sub OpenDashboard_DrawsTheFourKnownPanelsWithPickersAndRegistersTheirLoads()
        Dim sPage As String = SignIn("TUSER")
        Assert.Equal("TH01;TH02;TH03;TH04", Found(sPage, "class='LGBorder LGShadow LabDashBoard' id='(\w+)'"))
        ' Pairs each period picker with its selected option; the lazy .*? does not cross line
        ' breaks, so the option must follow on the same line.
        Assert.Equal("THBOOKCANCEL M;TOP10SURGERIES W;SURGERYDIAGNOSIS M;SURGERYCOMPLETED M", Found(sPage, "id='cmb(\w+)'>.*?<option value='(\w)' selected"))
        Assert.Contains("MSColumn", Found(sPage, "id='divTHBOOKCANCEL' data-dim='2D' data-type='(\w+)'"))
        Assert.Contains("LoadBookingORcancellation();LoadTopSurgeries();LoadSurgerydiagnosis();LoadSurgeryCompleted();FillFourDivsInPage();", sPage)
        ' With no more than four panels, the button bar is hidden and no Next button is drawn.
        Assert.Contains("class=""DivButtonClass"" style=""display: none;""", sPage)
        Assert.DoesNotContain("btnNext", sPage)
    End Sub

    <Fact>
    Public Sub Markup_EachPartOfTheStringResourceStandsAtItsPlace()
        Dim sText As String = IO.File.ReadAllText("theatre_theatredashboard_aspx.txt")
        Dim sPage As String = SignIn("TUSER")
        ' The hospital code from the session must stand exactly between the first and the second
        ' parts of the text.
        Assert.Contains(sText.Substring(0, 913) & "TST" & sText.Substring(913, 12667), sPage)
        Assert.Contains("function FillFourDivsInPage()", sText.Substring(913, 12667))
        ' nEnd is where the buttons div closes; the next part of the text must follow it directly,
        ' then another closing div.
        Dim nEnd As Integer = sPage.IndexOf("</div>", sPage.IndexOf("id=""ctl00_ContentPlaceHolder1_divButtons"""))
        Assert.Equal("</div>" & sText.Substring(13580, 516), sPage.Substring(nEnd, 6 + 516))
        Assert.StartsWith("</div>", sPage.Substring(nEnd + 6 + 516).TrimStart())
    End Sub

    <Fact>
    Public Sub BookCancel_CountsBookingsAndCancellationsPerTheatre()
        Dim sXml As String = CallMethod("THBOOKCANCEL", "{""Type"":""M""}")
        Assert.Equal("Theatre One;Theatre Two", Found(sXml, "<category label='([^']*)'"))
        ' Each series has one value per theatre, in category order: Theatre One had 3 bookings and
        ' 1 cancellation, Theatre Two 2 and 0.
        Assert.Equal("Booking 3 2;Cancellation 1 0", Found(sXml, "seriesname='(\w+)'[^>]*><set value='(\d+)' />\n<set value='(\d+)'"))
        Assert.EndsWith("<input type='hidden' id='txtDtStr' value='" & Label(30) & "' />", sXml)
    End Sub

    <Fact>
    Public Sub Periods_TodayWeekAndMonthTakeInTheDaysTheirLabelsName()
        ' Bookings lie 0, 7, 8, 30 and 31 days back; another hospital's booking today never counts.
        For Each aCase As String() In {({"D", "Theatre One|2;1", Label(0)}), ({"W", "Theatre One|3;1", Label(7)}),
                                        ({"M", "Theatre One;Theatre Two|3;2;1;0", Label(30)}), ({"X", "|", ""})}
            ' BETWEEN is inclusive, so W takes the bookings 0 and 7 days back but not 8, and M
            ' those from 0 to 30. For X the start date is null, so no row matches and the label is
            ' empty.
            Dim sXml As String = CallMethod("THBOOKCANCEL", "{""Type"":""" & aCase(0) & """}")
            Assert.Equal(aCase(1), Found(sXml, "<category label='([^']*)'") & "|" & Found(sXml, "<set value='(\d+)'"))
            Assert.Equal(aCase(2), Found(sXml, "id='txtDtStr' value='([^']*)'"))
        Next
    End Sub

    <Fact>
    Public Sub TopSurgeries_RanksTheMostFrequentFirstUpToLastValueRows()
        ' LastValue caps the rows shown; 10 is more than the three surgeries found, so all three
        ' come back.
        Dim oAnswer As Dictionary(Of String, Object) = CallMethod("TOP10SURGERIES", "{""Type"":""M"",""LastValue"":""10""}")
        Const ROW As String = "<td align='center'><p>(\d+)</p></td><td><p>([^<]*)</p></td><td align='center'><p>(\d+)</p>"
        ' Ties are ranked by name, so Appendectomy comes before Knee Replacement.
        Assert.Equal("1 Hernia Repair 2;2 Appendectomy 1;3 Knee Replacement 1", Found(oAnswer("Table"), ROW))
        Assert.Equal("3", oAnswer("RowsCount"))
        Assert.StartsWith("<input type='hidden' id='txtDtStr' value='" & Label(30) & "' />", oAnswer("Table"))
        ' With a cap of 2, only the first two ranked rows are kept, and RowsCount follows.
        oAnswer = CallMethod("TOP10SURGERIES", "{""Type"":""M"",""LastValue"":""2""}")
        Assert.Equal("1 Hernia Repair 2;2 Appendectomy 1", Found(oAnswer("Table"), ROW))
        Assert.Equal("2", oAnswer("RowsCount"))
    End Sub

    <Fact>
    Public Sub SurgeryDiagnosis_OnePointPerDiagnosis()
        ' Cancelled bookings count here, and the points are ordered by diagnosis alias.
        Assert.Equal("K35 3 Acute Appendicitis;K40 2 Inguinal Hernia",
                     Found(CallMethod("SURGERYDIAGNOSIS", "{""Type"":""M""}"), "<set name='(\w+)'  value='(\d+)' toolText='([^']*)'"))
    End Sub

    <Fact>
    Public Sub SurgeryCompleted_CountsOnlyCompletedSurgeriesPerDoctor()
        ' Only bookings whose status is COMPLETED count for each doctor.
        Assert.Equal("DRA 1 Anna Smith;DRB 2 Ben Jones",
                     Found(CallMethod("SURGERYCOMPLETED", "{""Type"":""M""}"), "<set name='(\w+)'  value='(\d+)' toolText='([^']*)'"))
    End Sub

    <Fact>
    Public Sub Paging_NextShowsPanelsFiveAndSixAndPrevGoesBack()
        Const PANELS As String = "class='LGBorder LGShadow LabDashBoard' id='(\w+)'"
        ' This user's group has six panels, so the first page shows four and offers Next.
        Dim sPage As String = SignIn("PUSER")
        Assert.Equal("TH01;TH02;TH03;TH04", Found(sPage, PANELS))
        Assert.Contains("class=""DivButtonClass"">", sPage)
        Assert.True(sPage.Contains("btnNext") And Not sPage.Contains("btnPrev"))
        sPage = Click(sPage, "btnNext")
        Assert.Equal("TH05;TH06", Found(sPage, PANELS))
        Assert.Contains("<h1 title='Beds in use'>Bed Status</h1>", sPage)
        Assert.True(sPage.Contains("btnPrev") And Not sPage.Contains("btnNext"))
        ' On the second page, only FillFourDivsInPage is registered as a startup script, without
        ' script tags.
        Assert.Contains("|scriptStartupBlock|ScriptContentNoTags|FillFourDivsInPage();|", sPage)
        sPage = Click(sPage, "btnPrev")
        Assert.Equal("TH01;TH02;TH03;TH04", Found(sPage, PANELS))
        Assert.True(sPage.Contains("btnNext") And Not sPage.Contains("btnPrev"))
        ' Going back registers the four load calls again, so the first-page charts are fetched
        ' once more.
        Assert.Contains("|LoadBookingORcancellation();LoadTopSurgeries();LoadSurgerydiagnosis();LoadSurgeryCompleted();|", sPage)
    End Sub
End Class
