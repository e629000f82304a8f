Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports TelerikGridStateMng = HelpersObnorelTelerik.RadGrid


''' <summary>
''' Licence counters of the scheme named in the query string, shown in a grid above a Kendo stock
''' chart of that scheme's poll counts read from StatsAllDEV.ashx.
''' </summary>
Public Class editor_stats_statsDEV
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents rGrid As Telerik.Web.UI.RadGrid
    Protected WithEvents div_chart As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents hid_schemeGUID As HiddenField

    Protected vars As SessionVars
    ''' <summary>
    ''' Filled in Load and handed to the grid in NeedDataSource, so the grid must not ask for data
    ''' before Load.
    ''' </summary>
    Private pCounters As List(Of AutoprovLibs.v2017.Structures.StatsLicensesCounters)
    ''' <summary>
    ''' Page Init and grid Init both call _initPage, and the grid's Init runs first, so this flag
    ''' makes the session check and resource registration happen once.
    ''' </summary>
    Private pPageInitialized As Boolean = False


    Private Sub editor_stats_statsDEV_Init(sender As Object, e As EventArgs) Handles Me.Init
        _initPage()
    End Sub

    Private Sub _initPage()
        '//init page
        If pPageInitialized Then Return
        pPageInitialized = True

        '//recupero le variabili di sessione
        vars = Session("SessionVariables")
        ' Redirect with one argument ends the response, so nothing below runs when the agent is
        ' missing or empty.
        If vars Is Nothing OrElse vars.agent.GUID = "" Then
            Response.Redirect("../../editor/builder/error.aspx")
        End If
        ' Only the first GET reads the query string; on postbacks the hidden field gets its posted
        ' value back.
        If Not IsPostBack Then hid_schemeGUID.Value = Request.QueryString("SchemeGUID")

        ' kendo.all supplies kendoStockChart, which the script registered in Load calls.
        HelpersObnorelPublic.Scripts.RegisterFileHeader(Me.Page, "~/js/kendo.all.min.js", False)
        HelpersObnorelPublic.Styles.RegisterStyleFile(Me.Page, Consts.URLs.CSS.kendoCommon, False)
        HelpersObnorelPublic.Styles.RegisterStyleFile(Me.Page, Consts.URLs.CSS.kendoSilver, False)
    End Sub

    Protected Sub rGrid_Init(sender As Object, e As EventArgs) Handles rGrid.Init
        _initPage()

        TelerikGridStateMng.SetGeneralSettings(rGrid, True, "Default", 250, 0)
        HelpersObnorelTelerik.Style.RadGrid.SetStyle_Autoprov()

        ' Data fields are property names of StatsLicensesCounters; SchemeGUID gets no column.
        Dim cols As New List(Of TelerikGridStateMng.GridColumn)
        With cols
            .Add(New TelerikGridStateMng.GridColumn("SchemeDescription", True, "Scheme", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New TelerikGridStateMng.GridColumn("LicensesQty", True, "Lic.Qty", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New TelerikGridStateMng.GridColumn("LicensesSum", True, "Lic.Sum", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        End With
        TelerikGridStateMng.RenderTableView(rGrid.MasterTableView, cols)
    End Sub

    Protected Sub rGrid_NeedDataSource(source As Object, e As GridNeedDataSourceEventArgs) Handles rGrid.NeedDataSource
        rGrid.DataSource = pCounters
    End Sub

    '//il campo nascosto ha il suo valore dal Load in poi: i contatori servono alla griglia e al titolo del grafico
    Private Sub editor_stats_statsDEV_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' True counts only active licences.
        pCounters = AutoprovLibs.v2017.Queries.Stats.GetLicenseCounters(True, hid_schemeGUID.Value)
        Dim sb As New Text.StringBuilder
        Dim NL As String = Environment.NewLine
        ' UrlEncode keeps a GUID containing & or spaces as one query value.
        Dim url As String = Me.ResolveUrl("~/handlers/stats/StatsAllDEV.ashx?SchemeGUID=") & HttpUtility.UrlEncode(hid_schemeGUID.Value)
        Dim schemeDesc As String = ""
        ' Keeps the last row's description, which is the chosen scheme's when one matches, and
        ' stays empty when none does.
        For Each row As AutoprovLibs.v2017.Structures.StatsLicensesCounters In pCounters
            schemeDesc = row.SchemeDescription
        Next

        ' Doubled braces are literal braces for AppendFormat; the chart is built on document
        ' ready.
        sb.AppendFormat(NL & "$(function(){{ $('#{0}').kendoStockChart({{", div_chart.ClientID)
        sb.AppendFormat(NL & "    dateField: 'PollsDate', title: {{ text: '{0}' }},", HttpUtility.JavaScriptStringEncode(schemeDesc))
        ' PollsDate and PollsCount must match the JSON the handler writes; cache false makes each
        ' load fetch again.
        sb.AppendFormat(NL & "    dataSource: {{ transport: {{ read: {{ dataType: 'json', cache: false, url: '{0}' }} }} }},", HttpUtility.JavaScriptStringEncode(url))
        sb.Append(NL & "    valueAxis: { labels: { format: 'n0' } },")
        ' A gap leaves a hole where a date has no count instead of drawing zero.
        sb.Append(NL & "    series: [{ type: 'area', field: 'PollsCount', missingValues: 'gap' }],")
        sb.Append(NL & "    navigator: { series: [{ type: 'line', field: 'PollsCount' }] }")
        sb.Append(NL & "}); });")
        HelpersObnorelPublic.Scripts.RegisterBlockHeader(sb.ToString(), "js_editor_stats_statsDEV")
    End Sub

End Class
