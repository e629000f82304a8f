Imports MySqlConnector

''' <summary>
''' Writes poll counter rows as a JSON array for the stats chart, of one scheme or of all.
''' </summary>
Public Class handlers_stats_StatsAllDEV
    Implements IHttpHandler

    Public ReadOnly Property IsReusable As Boolean = True Implements IHttpHandler.IsReusable

    Public Sub ProcessRequest(context As HttpContext) Implements IHttpHandler.ProcessRequest
        '//poll counters, of one scheme when SchemeGUID is given
        Dim sSQL As New Text.StringBuilder
        sSQL.Append("SELECT SchemeGUID, PollsDate, PollsCount FROM `ninja_poll_counter`")
        sSQL.Append(" WHERE (@schemeGUID IS NULL OR SchemeGUID = @schemeGUID) ORDER BY PollsDate;")
        ' Without SchemeGUID in the request the parameter is null, so the IS NULL test returns
        ' every scheme's rows.
        Dim data As DataTable = HelpersObnorelPublic.SQL2.GetDataTable(sSQL, New MySqlParameter("@schemeGUID", context.Request("SchemeGUID")))

        Dim rows As New List(Of Object)
        For Each dr As DataRow In data.Rows
            ' The date goes out as a yyyy-MM-dd string rather than in the serializer's own date
            ' format; ORDER BY keeps rows ascending by date.
            rows.Add(New With {.SchemeGUID = dr(0), .PollsDate = CDate(dr(1)).ToString("yyyy-MM-dd"), .PollsCount = dr(2)})
        Next
        context.Response.ContentType = "application/json"
        context.Response.Write(New Script.Serialization.JavaScriptSerializer().Serialize(rows))
    End Sub
End Class
