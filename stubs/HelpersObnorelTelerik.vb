'// Stand-in for the HelpersObnorelTelerik library: plain grid settings, with no paging, sorting or skins.
Imports System.Web.UI.WebControls

Namespace HelpersObnorelTelerik
    Public Class RadGrid
        Public Class GridColumn
            Public Name As String
            Public Visible As Boolean
            Public Header As String

            Public Sub New(name As String, visible As Boolean, header As String, width As Integer, headerAlign As HorizontalAlign, itemAlign As HorizontalAlign)
                Me.Name = name
                Me.Visible = visible
                Me.Header = header
            End Sub
        End Class

        Public Shared Sub SetGeneralSettings(grid As Telerik.Web.UI.RadGrid, allowSorting As Boolean, skin As String, height As Integer, pageSize As Integer)
        End Sub

        '//one bound column a visible GridColumn
        Public Shared Sub RenderTableView(view As Telerik.Web.UI.GridTableView, cols As List(Of GridColumn))
            For Each col As GridColumn In cols.FindAll(Function(c) c.Visible)
                view.Columns.Add(New Telerik.Web.UI.GridBoundColumn With {.DataField = col.Name, .HeaderText = col.Header})
            Next
        End Sub
    End Class

    Public Class Style
        Public Class RadGrid
            Public Shared Sub SetStyle_Autoprov()
            End Sub
        End Class
    End Class
End Namespace
