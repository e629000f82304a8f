'// Stand-in for the HelpersObnorelPublic library: scripts and styles into the current page's head, SQL on MariaDB through MySqlConnector.
Imports System.Web.UI
Imports MySqlConnector

Namespace HelpersObnorelPublic
    Public Class Scripts
        Public Shared Sub RegisterFileHeader(page As Page, url As String, async As Boolean)
            page.Header.Controls.Add(New LiteralControl(String.Format("<script src=""{0}""></script>", page.ResolveUrl(url))))
        End Sub

        Public Shared Sub RegisterBlockHeader(script As String, key As String)
            CType(HttpContext.Current.Handler, Page).Header.Controls.Add(New LiteralControl(String.Format("<script id=""{0}"">{1}</script>", key, script)))
        End Sub
    End Class

    Public Class Styles
        Public Shared Sub RegisterStyleFile(page As Page, url As String, async As Boolean)
            page.Header.Controls.Add(New LiteralControl(String.Format("<link rel=""stylesheet"" href=""{0}"" />", page.ResolveUrl(url))))
        End Sub
    End Class

    Public Class SQL2
        Public Shared Function GetDataTable(sSQL As Object, ParamArray params() As MySqlParameter) As DataTable
            Dim data As New DataTable
            Using conn As New MySqlConnection(Configuration.WebConfigurationManager.ConnectionStrings("MariaDB").ConnectionString)
                Dim cmd As New MySqlCommand(sSQL.ToString(), conn)
                cmd.Parameters.AddRange(params)
                Call New MySqlDataAdapter(cmd).Fill(data)
            End Using
            Return data
        End Function
    End Class
End Namespace
