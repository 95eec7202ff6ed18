Imports DevExpress.XtraEditors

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
    ''' Recomputes, on the worker, the stored balance of every account in the movement shown, then
    ''' searches again so the report reads the fresh balances.
    ''' </summary>
    Private Sub BtnRefreshTreeMelsavel_Click(sender As Object, e As EventArgs) Handles BtnRefreshTreeMelsavel.Click
        Dim shown = TryCast(GridControl1.DataSource, DataTable)
        If shown Is Nothing OrElse Not shown.Columns.Contains("TreeID") OrElse BackgroundWorker1.IsBusy Then Exit Sub
        ' The accounts and the connection are read here, so the worker touches no control.
        Dim accounts = shown.AsEnumerable().Select(Function(row) CLng(OBJ.ToDec(row("TreeID"), Nothing))).Distinct().ToList()
        BtnRefreshTreeMelsavel.Enabled = False
        BackgroundWorker1.RunWorkerAsync(Tuple.Create(accounts, OBJ.SQLconn.ConnectionString))
    End Sub

    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim job = DirectCast(e.Argument, Tuple(Of List(Of Long), String))
        For Each account In job.Item1
            RefreshAccountOneFormula(account, job.Item2)
        Next
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' The form may have closed while the balances were refreshed.
        If IsDisposed Then Return
        BtnRefreshTreeMelsavel.Enabled = True
        If e.Error IsNot Nothing Then
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر تحديث رصيد الحسابات.", e.Error, "FrmQaidHaraka.BtnRefreshTreeMelsavel_Click", Me, e.Error.Message, MessageBoxIcon.Hand, "")
        ElseIf Not e.Cancelled Then
            BtnSearch.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Locks (reviews) or, with BtnSetAsNotDon as sender, unlocks the journal entries of the selected
    ''' rows (the focused row when none is selected). The journal lock/unlock permission is checked
    ''' first and any doubt refuses; each entry goes through the guarded toggle and is only flipped
    ''' when its stored state differs from the one asked for.
    ''' </summary>
    Private Sub BtnSetAsDon_Click(sender As Object, e As EventArgs) Handles BtnSetAsDon.Click, BtnSetAsNotDon.Click
        Dim unlocking As Boolean = sender Is BtnSetAsNotDon
        Dim wanted As Integer = If(unlocking, 0, 1)
        Dim allowed As Boolean = False
        Try
            allowed = SilaPermissionEvaluator.CanLockDocument(If(unlocking, "accounting.journal.unlock", "accounting.journal.lock"))
        Catch
            allowed = False
        End Try
        If Not allowed Then
            XtraMessageBox.Show("عذرًا... لا تملك صلاحية «" & If(unlocking, "فتح القفل", "قفل وفتح") & "» القيود.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim rowHandles As New List(Of Integer)(GridView1.GetSelectedRows())
        If rowHandles.Count = 0 AndAlso GridView1.FocusedRowHandle >= 0 Then rowHandles.Add(GridView1.FocusedRowHandle)
        Dim qaidIDs As List(Of Long) = rowHandles.Select(Function(h) CLng(OBJ.ToDec(GridView1.GetRowCellValue(h, colQaidID), Nothing))).Where(Function(id) id > 0).Distinct().ToList()
        If qaidIDs.Count = 0 Then Exit Sub

        Dim Txt As String = If(unlocking, "إلغـاء مـراجـعـة الحركة", "مـراجـعـة وقفل الحركة")
        If XtraMessageBox.Show("هـل تريد تأكيد " & Txt & " لعدد " & qaidIDs.Count & " قيد ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub

        Dim changed As Integer = 0
        Dim failures As New List(Of String)()
        For Each qaidID As Long In qaidIDs
            Dim stored As DataTable = VelratoReadOnlyDataLoader.ExecuteDataTable("SELECT ISNULL(QaidDon,0) AS QaidDon FROM dbo.TblQaidNo WHERE QaidID=@q",
                New List(Of SqlClient.SqlParameter) From {New SqlClient.SqlParameter("@q", SqlDbType.BigInt) With {.Value = qaidID}}, 30)
            If stored.Rows.Count = 0 Then Continue For
            If CInt(OBJ.ToDec(stored.Rows(0)("QaidDon"), Nothing)) = wanted Then Continue For
            Dim reason As String = ""
            Dim result As Integer = VelratoHospitalFinancialScope.TryToggleJournalReviewed(OBJ.SQLconn, qaidID, 5000, reason)
            ' A state changed by someone else between the read and the toggle is flipped back.
            If result >= 0 AndAlso result <> wanted Then result = VelratoHospitalFinancialScope.TryToggleJournalReviewed(OBJ.SQLconn, qaidID, 5000, reason)
            If result = wanted Then
                changed += 1
            Else
                failures.Add(qaidID.ToString() & ": " & If(reason.Trim = "", "تعذر تبديل مراجعة القيد", reason))
            End If
        Next

        SetUserHistory(0, 0, Txt, Txt & " لعدد " & changed & " قيد عند الساعة: " & Now() & " ")
        If failures.Count > 0 Then
            XtraMessageBox.Show("تم " & Txt & " لعدد " & changed & " قيد، وتعذر:" & vbCrLf & String.Join(vbCrLf, failures.Take(20)), "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            XtraMessageBox.Show("تم " & Txt & " لعدد " & changed & " قيد", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        BtnSearch.PerformClick()
    End Sub
End Class
