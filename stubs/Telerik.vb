'// Stand-in for Telerik.Web.UI (Telerik UI for ASP.NET AJAX): the RadGrid members that the site calls, drawn as a plain table.
Imports System.Web.UI

Namespace Telerik.Web.UI
    Public Class RadGrid
        Inherits Control
        Public Event NeedDataSource(source As Object, e As GridNeedDataSourceEventArgs)
        Public Property DataSource As Object
        Public ReadOnly Property MasterTableView As New GridTableView

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            ' Raised on every PreRender here; Telerik's RadGrid raises it only when it must bind,
            ' such as first load, paging or Rebind.
            RaiseEvent NeedDataSource(Me, New GridNeedDataSourceEventArgs)
        End Sub

        Protected Overrides Sub Render(writer As HtmlTextWriter)
            writer.Write("<table id=""{0}""><tr>", ClientID)
            For Each col As GridBoundColumn In MasterTableView.Columns
                writer.Write("<th>{0}</th>", HttpUtility.HtmlEncode(col.HeaderText))
            Next
            For Each item As Object In DataSource
                writer.Write("</tr><tr>")
                For Each col As GridBoundColumn In MasterTableView.Columns
                    writer.Write("<td>{0}</td>", HttpUtility.HtmlEncode(DataBinder.Eval(item, col.DataField)))
                Next
            Next
            writer.Write("</tr></table>")
        End Sub
    End Class

    Public Class GridTableView
        Public ReadOnly Property Columns As New List(Of GridBoundColumn)
    End Class

    Public Class GridBoundColumn
        Public Property DataField As String
        Public Property HeaderText As String
    End Class

    Public Class GridNeedDataSourceEventArgs
        Inherits EventArgs
    End Class
End Namespace
