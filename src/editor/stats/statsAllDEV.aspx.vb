' Builds a statistics page for a logged-in session: a Telerik grid of per-scheme license counters
' and a stacked Kendo stock chart of poll counts over time. Both the page's Init and the grid's
' Init call the guarded setup routine. That routine checks the session, registers the Kendo script
' and styles, and emits the chart script. The grid declares its columns in its own Init and gets
' its rows from the license counter query on NeedDataSource. The chart script embeds scheme
' descriptions read from the database and loads its points as JSON from a handler, grouped by
' scheme.
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports TelerikGridStateMng = HelpersObnorelTelerik.RadGrid


Public Class editor_stats_statsAllDEV
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "GRID COLUMNS"
    ''' <summary>
    ''' Data field keys for the grid columns; SchemeGUID is declared but only the other three are
    ''' added as columns.
    ''' </summary>
    Private Class pGridColums
        Friend Const SchemeGUID As String = "SchemeGUID"
        Friend Const SchemeDescription As String = "SchemeDescription"
        Friend Const LicensesQty As String = "LicensesQty"
        Friend Const LicensesSum As String = "LicensesSum"
    End Class
#End Region

    Protected WithEvents rGrid As Telerik.Web.UI.RadGrid
    Protected WithEvents div_chart As System.Web.UI.HtmlControls.HtmlGenericControl

    Protected vars As SessionVars
    ''' <summary>
    ''' Guards _initPage so its work runs once per request, whichever Init event reaches it first.
    ''' </summary>
    Private pPageInitialized As Boolean = False

    ''' <summary>
    ''' Built fresh for each request in rGrid_Init and handed to RenderTableView, so the column
    ''' order here is the display order.
    ''' </summary>
    Private pGridCols As New List(Of TelerikGridStateMng.GridColumn)


    Private Sub editor_stats_statsAllDEV_Init(sender As Object, e As EventArgs) Handles Me.Init
        _initPage()
    End Sub


    Private Sub _initPage()
        '//init page
        If pPageInitialized Then Return
        ' The flag is set before any work so that the second call, from the page's or the grid's
        ' Init, returns at once and scripts are registered only once per request.
        pPageInitialized = True

        '//recupero le variabili di sessione
        vars = Session("SessionVariables")
        ' Response.Redirect with only a URL ends the response, so a missing session object or an
        ' empty agent GUID stops the page before any script is registered.
        If vars Is Nothing OrElse vars.agent.GUID = "" Then
            Response.Redirect("../../editor/builder/error.aspx")
        End If

        '//carico gli script
        HelpersObnorelPublic.Scripts.RegisterFileHeader(Me.Page, "~/js/kendo.all.min.js", False)

        '//connetto i fogli di stile
        HelpersObnorelPublic.Styles.RegisterStyleFile(Me.Page, Consts.URLs.CSS.kendoCommon, False)
        HelpersObnorelPublic.Styles.RegisterStyleFile(Me.Page, Consts.URLs.CSS.kendoSilver, False)

        ' Runs after the Kendo files are registered, so the emitted block can rely on
        ' kendoStockChart being loaded.
        LoadJS_Chart2()
    End Sub

    ''' <summary>
    ''' ASP.NET raises Init on child controls before the page, so this handler is normally the first
    ''' caller of _initPage.
    ''' </summary>
    Protected Sub rGrid_Init(sender As Object, e As EventArgs) Handles rGrid.Init
        _initPage()

        TelerikGridStateMng.SetGeneralSettings(rGrid, True, "Default", 250, 0)
        HelpersObnorelTelerik.Style.RadGrid.SetStyle_Autoprov()

        With pGridCols
            .Add(New TelerikGridStateMng.GridColumn(pGridColums.SchemeDescription, True, "Scheme", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New TelerikGridStateMng.GridColumn(pGridColums.LicensesQty, True, "Lic.Qty", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New TelerikGridStateMng.GridColumn(pGridColums.LicensesSum, True, "Lic.Sum", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
        End With
        TelerikGridStateMng.RenderTableView(rGrid.MasterTableView, pGridCols)

    End Sub

    Protected Sub rGrid_NeedDataSource(source As Object, e As GridNeedDataSourceEventArgs) Handles rGrid.NeedDataSource

        ' The grid raises NeedDataSource whenever it needs rows, such as the first load or a
        ' rebind, so the query runs again each time.
        rGrid.DataSource = AutoprovLibs.v2017.Queries.Stats.GetLicenseCounters(True, Nothing)

    End Sub


    Private Sub LoadJS_Chart2()
        '//stats
        Dim sb As New Text.StringBuilder
        Dim NL As String = Environment.NewLine

        Dim sSQL As New Text.StringBuilder
        ' The join keeps only schemes that have poll counter rows, and DISTINCT lists each GUID
        ' and description pair once.
        sSQL.Append("SELECT DISTINCT(SCH.GUID), SCH.Description")
        sSQL.Append(" FROM `ninja_schemes` As SCH, `ninja_poll_counter` As POL")
        sSQL.Append(" WHERE SCH.GUID = POL.SchemeGUID;")
        Dim data As DataTable = HelpersObnorelPublic.SQL2.GetDataTable(sSQL)

        sb.Append(NL & "var schemeDescs = [];")
        For Each dr As DataRow In data.Rows
            ' The description is escaped so quotes cannot end the literal; a description O'Neil is
            ' written as O\'Neil.
            sb.AppendFormat(NL & "schemeDescs.push({{ SchemeGUID:'{0}', SchemeDesc:'{1}' }});", dr(0), System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(dr(1))))
        Next

        sb.Append(NL & "var availColors = ['crimson', 'steelblue', 'hotpink', 'dodgerblue', 'coral', 'skyblue', 'darkkhaki', 'cadetblue', 'darkorchid', 'darkturquoise', 'forestgreen', '', '', '', '', '', ''];")


        ' Grouping by SchemeGUID gives one chart series per scheme, which stack:true then piles
        ' up. PollsDate is parsed as a date so the stock chart can bucket points by day, month or
        ' year.
        sb.Append(NL & "var dataSource = new kendo.data.DataSource({")
        sb.Append(NL & "    transport: {")
        sb.Append(NL & "        read: {")
        sb.Append(NL & "            dataType: 'json',")
        sb.Append(NL & "            cache: false,")
        sb.AppendFormat(NL & "      url: '{0}'", Me.ResolveUrl("~/handlers/stats/StatsAllDEV.ashx"))
        sb.Append(NL & "        }")
        sb.Append(NL & "    },")
        sb.Append(NL & "    group: { field: 'SchemeGUID' },")
        sb.Append(NL & "    schema: {")
        sb.Append(NL & "        model: {")
        sb.Append(NL & "            fields: {")
        sb.Append(NL & "                PollsDate: { type: 'date' }")
        sb.Append(NL & "            }")
        sb.Append(NL & "        }")
        sb.Append(NL & "    }")
        sb.Append(NL & "});")

        sb.Append(NL & "var chartData;")
        ' Keeps the loaded rows in chartData and assigns the colour list to the chart's series on
        ' each bind.
        sb.Append(NL & "function dataBound(e) {")
        sb.Append(NL & "    chartData = e.sender.dataSource.data();")
        sb.Append(NL & "    var series = e.sender.options.series;")
        sb.Append(NL & "    e.sender.options.seriesColors = availColors;")
        sb.Append(NL & "    ")
        sb.Append(NL & "}")


        sb.Append(NL & "function createChart(){")
        ' ClientID is used because the server control's rendered id may differ from its server id.
        sb.AppendFormat(NL & "  $('#{0}').kendoStockChart({{", div_chart.ClientID)
        sb.Append(NL & "            dateField: 'PollsDate',")
        sb.Append(NL & "            dataSource: dataSource,")
        sb.Append(NL & "            dataBound: dataBound,")
        sb.Append(NL & "            title: { text: 'Polls counter' },")
        sb.Append(NL & "            seriesDefaults: {")
        sb.Append(NL & "                type: 'area',")
        sb.Append(NL & "                stack: true,")
        sb.Append(NL & "                missingValues: 'gap'")
        sb.Append(NL & "            },")
        sb.Append(NL & "            valueAxis: {")
        ' The quotes are escaped for the JavaScript string; the '00' format pads to two digits, so
        ' 7 shows as 07.
        sb.Append(NL & "                labels: { template: '#= kendo.toString(value, \'00\') #' }")
        sb.Append(NL & "            },")
        sb.Append(NL & "            categoryAxis: {")
        sb.Append(NL & "                labels: { ")
        sb.Append(NL & "                    dateFormats: { ")
        sb.Append(NL & "                        days: 'dd.MMM',")
        sb.Append(NL & "                        months: 'MMM',")
        sb.Append(NL & "                        years: 'yyyy'")
        sb.Append(NL & "                    }, step:1")
        sb.Append(NL & "                }")
        sb.Append(NL & "            },")
        sb.Append(NL & "            series: [")
        ' The name template is evaluated per group, so the legend shows the scheme description
        ' looked up from the GUID instead of the GUID itself.
        sb.Append(NL & "                { field: 'PollsCount', name: '#= getSchemeDesc(group.value) #' }")
        sb.Append(NL & "            ],")
        sb.Append(NL & "            tooltip: {")
        sb.Append(NL & "                visible: true,")
        sb.Append(NL & "                shared: false,")
        sb.Append(NL & "                template: '#= series.name #: #= value #'")
        sb.Append(NL & "            },")
        sb.Append(NL & "            legend: { visible: true, position: 'top' },")
        sb.Append(NL & "            navigator: {")
        sb.Append(NL & "                dateField: 'PollsDate',")
        sb.Append(NL & "                pane: { height: 120 },")
        ' The navigator series is named with the raw group value, the scheme GUID.
        sb.Append(NL & "                series: [{ field: 'PollsCount', type:'line', style:'normal', name: '#= group.value #' }],")
        sb.Append(NL & "                categoryAxis: {")
        sb.Append(NL & "                    labels: { ")
        sb.Append(NL & "                        dateFormats: { days: 'dd.MMM', months: 'MMM', years: 'yyyy' }")
        sb.Append(NL & "                    }")
        sb.Append(NL & "                }")
        sb.Append(NL & "            }")
        sb.Append(NL & "        });")
        sb.Append(NL & "}")


        sb.Append(NL & "function getSchemeDesc(schemeGUID) {")
        sb.Append(NL & "    var schemeDescription = '???';")
        ' Strict equality works because each GUID was pushed as a quoted string, matching the
        ' string group value.
        sb.Append(NL & "    var schemeDescObj = schemeDescs.find( obj => obj.SchemeGUID === schemeGUID );")
        sb.Append(NL & "    try {")
        sb.Append(NL & "        schemeDescription = schemeDescObj.SchemeDesc;")
        ' When find returns undefined, reading SchemeDesc throws, so a GUID missing from
        ' schemeDescs is labelled '*???*'.
        sb.Append(NL & "    } catch(e) {")
        sb.Append(NL & "        schemeDescription = '*???*'")
        sb.Append(NL & "    }")
        sb.Append(NL & "    return schemeDescription;")
        sb.Append(NL & "}")

        ' Runs on jQuery's document ready, so the chart's div exists when createChart looks it up.
        sb.Append(NL & "$(function(){")
        sb.Append(NL & "    createChart();")
        sb.Append(NL & "});")
        ' The key names this script block, so a second registration under the same key within the
        ' page's request is not added again.
        HelpersObnorelPublic.Scripts.RegisterBlockHeader(sb.ToString(), "js_editor_stats_statsDEV")
    End Sub

End Class
