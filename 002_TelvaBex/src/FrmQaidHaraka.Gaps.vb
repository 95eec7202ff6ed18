Partial Public Class FrmQaidHaraka

    ' A workspace that opens this report may limit it to the sheets in WorkspaceSheetIDs.
    Private Function HasWorkspaceSheetScope() As Boolean
        Return WorkspaceSheetIDs IsNot Nothing AndAlso WorkspaceSheetIDs.Any(Function(id) id > 0)
    End Function

    Private Function IsWorkspaceSheetAllowed(sheetID As Integer) As Boolean
        Return Not HasWorkspaceSheetScope() OrElse WorkspaceSheetIDs.Contains(sheetID)
    End Function

    ' The sheet numbers are integers written with the invariant culture, so the clause carries no text from the user.
    Private Function BuildWorkspaceSheetFilter(sheetExpression As String) As String
        If Not HasWorkspaceSheetScope() Then Return String.Empty
        Dim ids = WorkspaceSheetIDs.Where(Function(id) id > 0).Distinct().Select(Function(id) id.ToString(Globalization.CultureInfo.InvariantCulture))
        Return " AND " & sheetExpression & " IN (" & String.Join(",", ids) & ")"
    End Function

    ''' <summary>Called on a new instance with the window of this report already open: that window searches again so it shows current records.</summary>
    Public Sub RefreshCurrentRecordOpen(openForm As Form)
        Dim target = TryCast(openForm, FrmQaidHaraka)
        If target Is Nothing OrElse target.IsDisposed Then Return
        target.BtnSearch.PerformClick()
    End Sub

    ''' <summary>
    ''' Recomputes the stored balance of every account in the movement shown, then searches again
    ''' so the report reads the fresh balances.
    ''' </summary>
    Private Sub BtnRefreshTreeMelsavel_Click(sender As Object, e As EventArgs) Handles BtnRefreshTreeMelsavel.Click
        Dim shown = TryCast(GridControl1.DataSource, DataTable)
        If shown Is Nothing OrElse Not shown.Columns.Contains("TreeID") Then Exit Sub
        Try
            For Each account In shown.AsEnumerable().Select(Function(row) CLng(OBJ.ToDec(row("TreeID"), Nothing))).Distinct().ToList()
                RefreshAccountOneFormula(account, OBJ.SQLconn.ConnectionString)
            Next
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر تحديث رصيد الحسابات.", ex, "FrmQaidHaraka.BtnRefreshTreeMelsavel_Click", Me, ex.Message, MessageBoxIcon.Hand, "")
            Exit Sub
        End Try
        BtnSearch.PerformClick()
    End Sub
End Class
