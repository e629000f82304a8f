Imports MySqlConnector

Namespace AutoprovLibs.v2017.Structures
    ''' <summary>
    ''' One grid row: a scheme with the count and price total of its licences, as built by
    ''' GetLicenseCounters below.
    ''' </summary>
    Public Class StatsLicensesCounters
        Public Property SchemeGUID As String
        Public Property SchemeDescription As String
        Public Property LicensesQty As Long
        Public Property LicensesSum As Decimal
    End Class
End Namespace

Namespace AutoprovLibs.v2017.Queries
    Public Class Stats
        '//one row per scheme: number and price sum of its licences (only the active ones when onlyActive)
        Public Shared Function GetLicenseCounters(onlyActive As Boolean, schemeGUID As String) As List(Of Structures.StatsLicensesCounters)
            Dim sSQL As New Text.StringBuilder
            ' COUNT on a licence column skips the NULLs of unmatched left-join rows, so a scheme
            ' with no licences counts 0, and COALESCE turns its NULL sum into 0.
            sSQL.Append("SELECT SCH.GUID, SCH.Description, COUNT(LIC.SchemeGUID), COALESCE(SUM(LIC.Price), 0)")
            sSQL.Append(" FROM `ninja_schemes` As SCH LEFT JOIN `ninja_licenses` As LIC")
            ' The Active test sits in ON, not WHERE, so schemes without active licences still get
            ' a row; for t-a with active 10.5 and 4.5 and inactive 100, onlyActive gives 2 and
            ' 15.00.
            sSQL.Append(" ON LIC.SchemeGUID = SCH.GUID AND (LIC.Active = 1 OR @onlyActive = 0)")
            ' A NULL @schemeGUID keeps every scheme.
            sSQL.Append(" WHERE (@schemeGUID IS NULL OR SCH.GUID = @schemeGUID)")
            sSQL.Append(" GROUP BY SCH.GUID, SCH.Description ORDER BY SCH.Description;")
            Dim data As DataTable = HelpersObnorelPublic.SQL2.GetDataTable(sSQL, New MySqlParameter("@onlyActive", onlyActive), New MySqlParameter("@schemeGUID", schemeGUID))

            Dim rows As New List(Of Structures.StatsLicensesCounters)
            For Each dr As DataRow In data.Rows
                rows.Add(New Structures.StatsLicensesCounters With {.SchemeGUID = dr(0), .SchemeDescription = dr(1), .LicensesQty = dr(2), .LicensesSum = dr(3)})
            Next
            Return rows
        End Function
    End Class
End Namespace
