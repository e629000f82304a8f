Imports System.Net.Http
Imports MySqlConnector
Imports Xunit

''' <summary>
''' Runs against a live site and database: it seeds rows with t- keys, then checks the HTML and JSON
''' served.
''' </summary>
Public Class SiteTests
    Private Shared ReadOnly Site As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://localhost:8080/")

    ''' <summary>
    ''' Runs once before the first test; deleting the t- rows first lets reruns start from the same
    ''' data, and doubled quotes store Test 'B' with its apostrophes.
    ''' </summary>
    Shared Sub New()
        Using conn As New MySqlConnection("Server=localhost;Database=autoprov;User ID=autoprov;Password=autoprov")
            conn.Open()
            ' Seed: t-a has active 10.5 and 4.5 plus an inactive 100, t-b one active 7, t-c none;
            ' t-a's poll rows go in later date first.
            Call New MySqlCommand("DELETE FROM ninja_schemes WHERE GUID LIKE 't-%'; DELETE FROM ninja_licenses WHERE GUID LIKE 't-%'; DELETE FROM ninja_poll_counter WHERE SchemeGUID LIKE 't-%';" &
                "INSERT INTO ninja_schemes VALUES ('t-a', 'Test A'), ('t-b', 'Test ''B'''), ('t-c', 'Test C');" &
                "INSERT INTO ninja_licenses VALUES ('t-1', 't-a', 10.5, 1), ('t-2', 't-a', 4.5, 1), ('t-3', 't-a', 100, 0), ('t-4', 't-b', 7, 1);" &
                "INSERT INTO ninja_poll_counter VALUES ('t-a', '2026-10-02', 8), ('t-a', '2026-10-01', 5), ('t-b', '2026-10-01', 2);", conn).ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Function GetPage(agentGUID As String, page As String) As HttpResponseMessage
        ' A fresh cookie container per call carries the session cookie from sign-in to the next
        ' request, so each call is a new session.
        Dim client As New HttpClient(New HttpClientHandler With {.CookieContainer = New Net.CookieContainer})
        ' Nothing skips sign-in; the sign-in response itself is ignored.
        If agentGUID IsNot Nothing Then client.GetAsync(Site & "signin.axd?GUID=" & agentGUID & "&ReturnUrl=/editor/builder/error.aspx").Wait()
        Return client.GetAsync(Site & page).Result
    End Function

    Private Shared Function GetHtml(page As String) As String
        Return GetPage("agent-1", page).Content.ReadAsStringAsync().Result
    End Function

    <Fact>
    Public Sub AllSchemesPage_ListsActiveLicenceCountersAndChartLegend()
        Dim html As String = GetHtml("editor/stats/statsAllDEV.aspx")
        ' 2 and 15.00 come from t-a's active licences alone; the inactive 100 is left out.
        Assert.Contains("<tr><td>Test A</td><td>2</td><td>15.00</td></tr>", html)
        ' HtmlEncode writes each apostrophe as &#39;.
        Assert.Contains("<tr><td>Test &#39;B&#39;</td><td>1</td><td>7.00</td></tr>", html)
        ' A scheme without licences still has a row, with COUNT 0 and COALESCE 0.
        Assert.Contains("<tr><td>Test C</td><td>0</td><td>0.00</td></tr>", html)
        Assert.Contains("schemeDescs.push({ SchemeGUID:'t-b', SchemeDesc:'Test \u0027B\u0027' });", html)
        Assert.DoesNotContain("SchemeGUID:'t-c'", html)
        Assert.Contains("url: '/handlers/stats/StatsAllDEV.ashx'", html)
        Assert.Contains("schema: {", html)
    End Sub

    <Theory>
    <InlineData(Nothing, "editor/stats/statsAllDEV.aspx")>
    <InlineData("", "editor/stats/statsDEV.aspx?SchemeGUID=t-a")>
    Public Sub StatsPages_WithoutSignedInAgent_EndOnErrorPage(agentGUID As String, page As String)
        Dim response As HttpResponseMessage = GetPage(agentGUID, page)
        ' HttpClient follows the redirect, so RequestUri is the error page's.
        Assert.EndsWith("/editor/builder/error.aspx", response.RequestMessage.RequestUri.AbsolutePath)
        Assert.Contains("No agent is signed in.", response.Content.ReadAsStringAsync().Result)
    End Sub

    <Fact>
    Public Sub ChartData_ListsPollCountsByDate_OptionallyOfOneScheme()
        Assert.Contains("{""SchemeGUID"":""t-b"",""PollsDate"":""2026-10-01"",""PollsCount"":2}", GetHtml("handlers/stats/StatsAllDEV.ashx"))
        ' Filtered to t-a and sorted by date, although the later date was inserted first.
        Assert.Equal("[{""SchemeGUID"":""t-a"",""PollsDate"":""2026-10-01"",""PollsCount"":5},{""SchemeGUID"":""t-a"",""PollsDate"":""2026-10-02"",""PollsCount"":8}]", GetHtml("handlers/stats/StatsAllDEV.ashx?SchemeGUID=t-a"))
    End Sub

    <Fact>
    Public Sub OneSchemePage_ShowsThatSchemeAlone()
        Dim html As String = GetHtml("editor/stats/statsDEV.aspx?SchemeGUID=t-a")
        Assert.Contains("<tr><td>Test A</td><td>2</td><td>15.00</td></tr>", html)
        Assert.DoesNotContain("Test C", html)
        Assert.Contains("url: '/handlers/stats/StatsAllDEV.ashx?SchemeGUID=t-a'", html)
        ' The chart title is the one matching scheme's description.
        Assert.Contains("title: { text: 'Test A' }", html)
    End Sub
End Class
