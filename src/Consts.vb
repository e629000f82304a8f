''' <summary>
''' Holds app-relative paths of the Kendo stylesheets that the stats page registers into its head.
''' </summary>
Public Class Consts
    Public Class URLs
        Public Class CSS
            Public Const kendoCommon As String = "~/styles/kendo/kendo.common.min.css"
            Public Const kendoSilver As String = "~/styles/kendo/kendo.silver.min.css"
        End Class
    End Class
End Class
