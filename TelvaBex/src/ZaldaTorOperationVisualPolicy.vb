' Every operation kind except Refresh shows a busy state, including any kind added later.
Imports ZaldaTor.Core

Public NotInheritable Class ZaldaTorOperationVisualPolicy

    Private Sub New()
    End Sub

    Public Shared Function ShowsBusyState(operationKind As ZaldaTorOperationKind) As Boolean
        Return operationKind <> ZaldaTorOperationKind.Refresh
    End Function

End Class
