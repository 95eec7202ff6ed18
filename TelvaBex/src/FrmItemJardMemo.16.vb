' Handles the delete, approve-then-print, print and close actions of an inventory count memo form.
' Each action first awaits FlushSavesAsync so queued quantity saves finish, and a False result
' cancels the action. Database calls run through Task.Run, and the code checks the form or session
' state again after each await. Closing reads the same save state as the save code (_saveQueue,
' _saveRunning and _saveStates). A user close is cancelled, pending saves are flushed, and the
' form then closes itself with _closingAfterFlush set.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.XtraEditors.Filtering.Templates
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraScheduler
Imports Microsoft.SqlServer.Management.Smo
Imports Newtonsoft.Json
Imports ZaldaTor.CoreClass
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.ServiceProcess

Partial Public Class FrmItemJardMemo
    Inherits XtraForm

    Private Async Sub DeleteFocusedLine()
        Try
            ' Needs a saved memo (a non-zero session number) and a focused row with a non-negative
            ' handle, which excludes group rows.
            If OBJ.ToDec(SessionID.Text, Nothing) = 0 OrElse GridView1.FocusedRowHandle < 0 Then Return
            Dim row As DataRow = GridView1.GetFocusedDataRow()
            If row Is Nothing OrElse Not row.Table.Columns.Contains("JardSessionLineID") Then Return

            ' حفظ معلّق لنفس الصنف قبل الحذف
            If Not Await FlushSavesAsync() Then Return
            ' A line ID of 0 means the item has no count line yet, so there is nothing to delete.
            Dim lineId As Long = CType(Dec(row, "JardSessionLineID"), Long)
            If lineId = 0 Then
                SetStatus("هذا الصنف لم يُعد بعد؛ لا يوجد سطر لحذفه.") : Return
            End If
            If XtraMessageBox.Show("هل تريد حذف سطر العد المحدد؟", "مذكرة الجرد", MessageBoxButtons.YesNo,
                                   MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.No Then Return

            ' Values are copied into locals before Task.Run, so the background thread never reads
            ' controls or the DataRow.
            Dim memoSessionId As Long = CLng(OBJ.ToDec(SessionID.Text, Nothing))
            Dim itemId As Long = CType(Dec(row, "ItemID"), Long)
            Dim itemName As String = Convert.ToString(row("ItemName")).Trim()
            ' The delete and the reload of this one item run in the same background task, and only
            ' the reloaded rows come back to the UI thread.
            Dim t = Task.Run(Function()
                                 SilaItemJardMemoService.DeleteLine(memoSessionId, lineId)
                                 Return SilaItemJardMemoService.LoadItemRowsForSession(memoSessionId, {itemId})
                             End Function)
            Dim refreshedRows As DataTable = Await t
            ' The form may have closed while the await was running.
            If IsDisposed Then Return
            ClearItemFields()
            ' RowKey is taken from the old row before MergeItemRows replaces it.
            _saveStates.Remove(RowKey(row))
            MergeItemRows(New List(Of Long) From {itemId}, refreshedRows)
            RefreshCountsAndFooter()
            SetStatus("حُذف عدّ " & itemName & ".")
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex,
                                                        "FrmItemJardMemo.BtnDeleteLine_Click", Me, ex.Message,
                                                        MessageBoxIcon.Hand, "")
        End Try
    End Sub

    ''' <summary>
    ''' Approval is tried only for a Draft memo with a visible, enabled Approve button and the
    ''' Approve permission. Any other memo goes straight to printing.
    ''' </summary>
    Private Async Sub ApproveThenPrintMemo()
        If OBJ.ToDec(SessionID.Text, Nothing) <> 0 AndAlso
           String.Equals(CurrentSessionStatus, "Draft", StringComparison.OrdinalIgnoreCase) AndAlso
           BtnApprove.Visible AndAlso BtnApprove.Enabled AndAlso
           SilaPermissionEvaluator.CanExecuteResource("inventory.countmemo", "Approve", True) Then
            ' اعتماد بدون حجب للـ UI ثم فتح نافذة الطباعة
            Await ApproveCoreAsync()
            ' If approval did not reach Approved, for example because it failed or was declined,
            ' nothing is printed.
            If Not String.Equals(CurrentSessionStatus, "Approved", StringComparison.OrdinalIgnoreCase) Then Return
        End If
        ' When InterceptPrint returns False, meaning it did not handle the print, the normal print
        ' button handler runs.
        If Not VelratoDocumentKeys.InterceptPrint(Me) Then BtnPrint_Click(Nothing, Nothing)
    End Sub

    Private Async Sub PrintMemo(mode As SilaItemJardMemoPrintMode)
        Try
            If Not SilaPermissionEvaluator.CanExecuteResource("inventory.countmemo", "Print", True) Then
                XtraMessageBox.Show("عذرًا... ليست لديك صلاحية طباعة مذكرة الجرد.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            ' لا طباعة إلا بعد حفظ ناجح للكميات المعلّقة (لا تُطبع قيمة لم تُحفظ)
            If Not Await FlushSavesAsync() Then Return

            ' A missing or empty table stops the method before the company info is read or a
            ' report is built.
            Dim data = VisibleRowsForPrint()
            If data Is Nothing OrElse data.Rows.Count = 0 Then
                SetStatus("لا توجد أصناف ظاهرة للطباعة.") : Return
            End If

            Dim header As New VelratoItemJardMemoPrintHeader With {
                .MemoNumber = If(OBJ.ToDec(SessionID.Text, Nothing) = 0, "جديدة", SessionID.Text.Trim()),
                .MemoDate = SessionDate.Text.Trim(),
                .StatusText = SessionStatusName.Text.Trim(),
                .SheetName = SheetName.Text.Trim(),
                .StoreName = StoreName.Text.Trim(),
                .TreeCostName = TreeCostName.Text.Trim()
            }
            ' The connection string is read on the UI thread and passed to the background read.
            Dim connStr As String = TelvaBexModule.OBJ.SQLconn.ConnectionString
            Dim companyData = Await Task.Run(Function() VelratoBranchInfoProvider.ReadInfoCaptured(0, connStr))
            ' Only the first returned row is applied, and only if at least one row exists.
            If companyData IsNot Nothing AndAlso companyData.Rows.Count > 0 Then
                VelratoMarbleReportBrand.ApplyCompanyInfo(header, companyData.Rows(0))
            End If

            ' The report and the viewer are disposed once the modal viewer closes.
            Using rpt As New RptItemJardMemo()
                Using Frm = New FrmReport
                    rpt.Name = "RptItemJardMemo"
                    rpt.Bind(data, header, mode, _canViewAmounts, _printGroupByCategory)
                    ' The document state mark is added only in Standard mode.
                    If mode = SilaItemJardMemoPrintMode.Standard Then VelratoDocumentStateMark.ApplyToReport(rpt, Me)
                    VelratoReportBranding.Prepare(rpt)
                    rpt.CreateDocument()
                    Frm.DocumentTitel = If(mode = SilaItemJardMemoPrintMode.CountSheet, "ورقة العد - ", "مذكرة جرد - ")
                    Frm.DocumentNo = header.MemoNumber
                    Frm.docViewer.DocumentSource = rpt
                    Frm.docViewer.Refresh()
                    Frm.ShowDialog(Me)
                End Using
            End Using
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex,
                                                        "FrmItemJardMemo.BtnPrint_Click", Me, ex.Message,
                                                        MessageBoxIcon.Hand, "")
        End Try
    End Sub

    Private Async Sub FrmItemJardMemo_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' This is the second pass after the flush, so the form closes without checks.
        If _closingAfterFlush Then Return
        ' Closes not started by the user cannot wait for an await, so the flush runs synchronously
        ' instead.
        If e.CloseReason <> CloseReason.UserClosing AndAlso
           e.CloseReason <> CloseReason.None Then
            FlushSavesSynchronously()
            Return
        End If
        ' Commits the cell being edited so its value is counted as pending below.
        If GridView1.IsEditing Then GridView1.PostEditor() : GridView1.CloseEditor()

        Dim failedCount = _saveStates.Values.Where(Function(state) state = StateFailed).Count()
        ' With no queued, running or failed saves, the close goes ahead normally.
        If _saveQueue.Count = 0 AndAlso Not _saveRunning AndAlso failedCount = 0 Then Return

        ' The close must be cancelled before the await, because the handler returns to WinForms at
        ' that point.
        e.Cancel = True
        SetStatus("جارٍ حفظ الكميات قبل الإغلاق…")
        Await FlushSavesAsync()
        ' فشل حفظ حقيقي: نسأل ولا نُغلق إلا برضا المستخدم.
        failedCount = _saveStates.Values.Where(Function(state) state = StateFailed).Count()
        If failedCount > 0 Then
            Dim ans = XtraMessageBox.Show(
                "لم تُحفظ " & failedCount.ToString("n0", Globalization.CultureInfo.CurrentCulture) &
                " كمية (السبب ظاهر على كل سطر). هل تريد إغلاق الشاشة؟",
                "مذكرة الجرد", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
            ' Answering No keeps the form open, because e.Cancel is already True.
            If ans = Windows.Forms.DialogResult.No Then Return
        End If
        ' Close raises FormClosing again, and the flag makes that pass return at once.
        _closingAfterFlush = True
        Close()
    End Sub

End Class
