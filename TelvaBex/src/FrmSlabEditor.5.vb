' Runs the slab editor's actions that change or report on an item's slabs: grouping selected slabs
' into a sub-pack or dissolving one, deleting a pack, reloading when the sold filter toggles, and
' printing the item statement. Each handler returns early while _busy or before _loaded, and wraps
' its work in SetBusy. It rechecks IsDisposed after every Await, because the form can close while
' Task.Run is pending. Database calls run on the thread pool with values copied into locals first,
' then RefreshAsync reloads the grid and StatusLabel reports the outcome. Exceptions go to
' FrmVelratoErrorDetails.ShowFailure with a tag naming the action.
Imports DevExpress.XtraEditors

Partial Public Class FrmSlabEditor
    Inherits XtraForm

    ''' <summary>
    ''' The selection decides between create and dissolve. If no selected slab has a SubPackCode,
    ''' the selection becomes a new sub-pack; if all have one, the sub-pack is dissolved; a mix is
    ''' refused. For example, 3 selected with 3 coded gives alreadySub = 3 and a dissolve, while 1
    ''' of 3 coded stops at the mixed-selection message.
    ''' </summary>
    Private Async Sub BtnSubPack_Click(sender As Object, e As EventArgs) Handles BtnSubPack.Click
        If _busy OrElse Not _loaded Then Return
        Dim selected = SelectedSlabIds()
        If selected.Count = 0 Then
            ShowInformation("أشّر على لوحين أو أكثر من الحزمة نفسها ثم اضغط «حزمة فرعية»؛ أو أشّر على ألواح حزمة فرعية لفكّها.")
            Return
        End If
        Dim alreadySub = 0
        ' Without a SubPackCode column, alreadySub stays 0, so any selection is treated as a new
        ' sub-pack.
        If _slabs IsNot Nothing AndAlso _slabs.Columns.Contains("SubPackCode") Then
            For Each r As DataRow In _slabs.Rows
                ' Deleted rows are skipped because reading their current field values throws.
                If r.RowState = DataRowState.Deleted Then Continue For
                If selected.Contains(ReadLong(r, "BarcodeID")) AndAlso ReadText(r, "SubPackCode").Length > 0 Then alreadySub += 1
            Next
        End If
        If alreadySub > 0 AndAlso alreadySub < selected.Count Then
            ShowInformation("المؤشَّر عليه يخلط ألواحًا في حزمة فرعية وألواحًا خارجها. أشّر على ألواح غير مجمّعة لإنشاء حزمة فرعية، أو على ألواح حزمة فرعية لفكّها.")
            Return
        End If
        If Not AllowMutation(False) Then Return
        Dim dissolving = (alreadySub > 0)
        ' Only dissolving asks for confirmation, and only when ConfirmDeletes is set; creating
        ' goes ahead without a prompt.
        If dissolving AndAlso ConfirmDeletes AndAlso
           XtraMessageBox.Show(Me, "فك الحزمة الفرعية؟ تبقى الألواح في حزمتها وتُباع منفردة بعد ذلك.",
                               DialogCaption, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        Dim itemId = _itemId
        ' Read on the UI thread; becomes an empty string when OBJ or its connection is Nothing.
        Dim connStr = If(OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing, String.Empty, OBJ.SQLconn.ConnectionString)
        SetBusy(True)
        Try
            Dim message As String
            If dissolving Then
                ' The returned count of released slabs is placed in the status message.
                Dim res = Await Task.Run(Function() VelratoSlabSubPacks.Dissolve(connStr, itemId, selected))
                message = "تم فك الحزمة الفرعية؛ " & res.ToString(Globalization.CultureInfo.InvariantCulture) & " لوح يُباع منفردًا الآن."
            Else
                Dim code = String.Empty
                Dim result = Await Task.Run(Function() VelratoSlabSubPacks.Create(connStr, itemId, selected, code))
                If IsDisposed Then Return
                ' A non-empty result is a message from Create; it is shown as a warning, and the
                ' grid is not refreshed.
                If result.Length > 0 Then
                    ShowWarning(result)
                    Return
                End If
                ' U+200E left-to-right marks around the code keep it in reading order inside the
                ' right-to-left sentence.
                message = "تم إنشاء الحزمة الفرعية " & ChrW(&H200E) & code & ChrW(&H200E) & " من " & selected.Count.ToString(Globalization.CultureInfo.InvariantCulture) & " ألواح تُباع معًا."
            End If
            If IsDisposed Then Return
            Await RefreshAsync(True)
            If IsDisposed Then Return
            ' The status text is written only after the refresh has completed.
            StatusLabel.Text = message
        Catch ex As Exception
            If IsDisposed Then Return
            FrmVelratoErrorDetails.ShowFailure("تعذر حفظ الحزمة الفرعية.", ex, "FrmSlabEditor.SubPack", Me, ex.Message, "")
        Finally
            ' Skipped once the form is disposed, since its controls can no longer be touched.
            If Not IsDisposed Then SetBusy(False)
        End Try
    End Sub


    ''' <summary>
    ''' Counts the pack's listed slabs by ordinal match on Alhozma. Rows with a non-zero BarcodeSale
    ''' count as sold, and every other row goes into referenced, the figure quoted in the prompt.
    ''' </summary>
    Private Async Function DeletePackAsync(pack As String) As Task
        If Not AllowMutation(True) Then Return
        Dim sold = 0, referenced = 0
        If _slabs IsNot Nothing Then
            For Each r As DataRow In _slabs.Rows
                If r.RowState = DataRowState.Deleted Then Continue For
                If Not String.Equals(ReadText(r, "Alhozma"), pack, StringComparison.Ordinal) Then Continue For
                If ReadLong(r, "BarcodeSale") <> 0 Then sold += 1 Else referenced += 1
            Next
        End If
        If ConfirmDeletes AndAlso
           XtraMessageBox.Show(Me, "حذف الحزمة " & pack & ": يُحذف كل لوح غير مباع وغير مستخدم في فاتورة (" & referenced.ToString(Globalization.CultureInfo.InvariantCulture) & " لوح ظاهر في القائمة)، ويبقى المباع والمستخدم في فواتير." & Environment.NewLine & "متابعة؟",
                               DialogCaption, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        ' Copied into locals so the background lambda does not read form fields.
        Dim itemId = _itemId, itemName = _itemName
        Await RunDeleteAsync(Function() SilaSlabBarcodeService.DeletePack(itemId, pack, itemName), pack)
    End Function

    ''' <summary>
    ''' Runs a delete job off the UI thread and reports its result. When ErrorText is set, the job
    ''' is abandoned. One case shows an information box instead of the failure dialog: a pack delete
    ''' that deleted and skipped nothing and returned that exact choose-a-pack text.
    ''' </summary>
    Private Async Function RunDeleteAsync(work As Func(Of VelratoSlabDeleteResult), pack As String) As Task
        SetBusy(True)
        Dim res As VelratoSlabDeleteResult
        Dim summary As String
        Try
            res = Await Task.Run(work)
            If IsDisposed Then Return
            If Not String.IsNullOrWhiteSpace(res.ErrorText) Then
                If pack.Length > 0 AndAlso res.DeletedIds.Count = 0 AndAlso res.SkippedSoldIds.Count = 0 AndAlso res.SkippedReferencedIds.Count = 0 AndAlso res.ErrorText = "اختر الحزمة أولًا." Then
                    ShowInformation(res.ErrorText)
                Else
                    FrmVelratoErrorDetails.ShowFailure("تعذر حذف الألواح.", New InvalidOperationException(res.ErrorText), "FrmSlabEditor.Delete", Me, res.ErrorText, "")
                End If
                Return
            End If
            ' sk is the total skipped; for example, 5 deleted, 2 sold and 1 in use gives sk = 3
            ' and a summary naming both reasons.
            Dim skipped = res.SkippedSoldIds.Count, inUse = res.SkippedReferencedIds.Count, sk = skipped + inUse
            summary = "تم حذف " & res.DeletedIds.Count.ToString(Globalization.CultureInfo.InvariantCulture) & " لوح" & If(pack.Length > 0, " من الحزمة " & pack, String.Empty) & "."
            If sk > 0 Then summary &= " تم تخطي " & sk.ToString(Globalization.CultureInfo.InvariantCulture) & ": مباعة " & skipped.ToString(Globalization.CultureInfo.InvariantCulture) & "، مستخدمة في فواتير " & inUse.ToString(Globalization.CultureInfo.InvariantCulture) & "."
            ' The refresh gets False only for a pack delete with nothing skipped; every other
            ' outcome passes True.
            Dim fullIfEmpty = (pack.Length > 0 AndAlso sk = 0)
            Await RefreshAsync(Not fullIfEmpty)
            If IsDisposed Then Return
            StatusLabel.Text = summary
            ' A dialog repeats the summary when anything was skipped or nothing was deleted; a
            ' clean delete only updates the status bar.
            If sk > 0 OrElse res.DeletedIds.Count = 0 Then
                XtraMessageBox.Show(Me, summary, DialogCaption, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            If IsDisposed Then Return
            FrmVelratoErrorDetails.ShowFailure("تعذر حذف الألواح.", ex, "FrmSlabEditor.Delete", Me, ex.Message, "")
        Finally
            If Not IsDisposed Then SetBusy(False)
        End Try
    End Function

    ''' <summary>
    ''' Changes are ignored before the form has loaded or while another action is running.
    ''' </summary>
    Private Async Sub ShowSoldEditor_CheckedChanged(sender As Object, e As EventArgs) Handles ShowSoldEditor.CheckedChanged
        If _busy OrElse Not _loaded Then Return
        SetBusy(True)
        Try
            Await RefreshAsync(True)
        Catch ex As Exception
            If IsDisposed Then Return
            FrmVelratoErrorDetails.ShowFailure("تعذر تحميل ألواح الصنف.", ex, "FrmSlabEditor.ShowSold", Me, ex.Message, "")
        Finally
            If Not IsDisposed Then SetBusy(False)
        End Try
    End Sub


    Private Async Sub BtnItemStatement_Click(sender As Object, e As EventArgs) Handles BtnItemStatement.Click
        If _busy OrElse Not _loaded Then Return
        SetBusy(True)
        Dim report As RptSlabItemStatement = Nothing
        Try
            report = Await BuildItemStatementReportAsync()
            If IsDisposed Then Return
            Using frm As New FrmReport
                frm.DocumentTitel = "كشف أبعاد وإجمالي الصنف رقم "
                ' The document number uses the item code, falling back to the numeric id when the
                ' code is empty.
                frm.DocumentNo = If(_itemCode.Length > 0, _itemCode, _itemId.ToString(Globalization.CultureInfo.InvariantCulture))
                frm.docViewer.DocumentSource = report
                frm.docViewer.Refresh()
                ' Busy is cleared before the modal viewer opens, so the editor is not left busy
                ' while the report is shown.
                SetBusy(False)
                frm.ShowDialog(Me)
            End Using
        Catch ex As Exception
            If IsDisposed Then Return
            FrmVelratoErrorDetails.ShowFailure("تعذر إعداد كشف الصنف.", ex, "FrmSlabEditor.ItemStatement", Me, ex.Message, "")
        Finally
            ' The report is disposed after the viewer closes, and also when building or showing it
            ' failed.
            If report IsNot Nothing Then report.Dispose()
            If Not IsDisposed Then SetBusy(False)
        End Try
    End Sub

End Class
