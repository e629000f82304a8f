''' <summary>
''' Agent session state; the stats page rejects an empty agent GUID.
''' </summary>
Public Class SessionVars
    Public agent As New SessionAgent

    Public Class SessionAgent
        Public GUID As String = ""
    End Class
End Class
