' Drives a stock-movement report form: it rearranges the report grid's columns, rebuilds stock
' balances on a background worker, and shows or hides item columns as the item filter changes. The
' refresh button checks the user's permission, reads the date range and connection string on the
' UI thread, and starts BackgroundWorker1. DoWork runs the rebuild off the UI thread and returns a
' count, which the completion handler logs and reports. The refresh button stays disabled from the
' start of a run until it completes. Search is handed to SearchReportAsync.
Imports DevExpress.XtraEditors

Partial Public Class FrmMakhzonHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Hides the purchase and payment quantity columns, then shows item, quantity, area, cost,
    ''' material and weight columns in a chain. Each column's VisibleIndex is set to the previous
    ''' column's index plus one, so the order of these statements decides the final layout. Every
    ''' line reads the index written by an earlier line.
    ''' </summary>
    Private Sub BtnTalabyatReport_Click(sender As Object, e As EventArgs) Handles BtnTalabyatReport.Click
        With Me
            GridView1.Columns.ColumnByName(.colKmiaShra.Name).Visible = False
            GridView1.Columns.ColumnByName(.colKmiaPay.Name).Visible = False


            GridView1.Columns.ColumnByName(.colSum.Name).Visible = False
            GridView1.Columns.ColumnByName(.colItemSenf.Name).Visible = True
            GridView1.Columns.ColumnByName(.colItemSenf.Name).VisibleIndex = GridView1.Columns.ColumnByName(.colStoreName.Name).VisibleIndex + 1
            GridView1.Columns.ColumnByName(.colItemAltol.Name).Visible = True
            GridView1.Columns.ColumnByName(.colItemAltol.Name).VisibleIndex = GridView1.Columns.ColumnByName(.colItemSenf.Name).VisibleIndex + 1
            GridView1.Columns.ColumnByName(.colItemAlard.Name).Visible = True
            GridView1.Columns.ColumnByName(.colItemAlard.Name).VisibleIndex = GridView1.Columns.ColumnByName(.colItemAltol.Name).VisibleIndex + 1
            GridView1.Columns.ColumnByName(.colItemAlertefa.Name).Visible = True
            GridView1.Columns.ColumnByName(.colItemAlertefa.Name).VisibleIndex = GridView1.Columns.ColumnByName(.colItemAlard.Name).VisibleIndex + 1
            GridView1.Columns.ColumnByName(.colItemMasaha.Name).Visible = True
            GridView1.Columns.ColumnByName(.colItemMasaha.Name).VisibleIndex = GridView1.Columns.ColumnByName(.colItemAlertefa.Name).VisibleIndex + 1
            GridView1.Columns.ColumnByName(.colKmia.Name).Visible = True
            GridView1.Columns.ColumnByName(.colKmia.Name).VisibleIndex = GridView1.Columns.ColumnByName(.colItemMasaha.Name).VisibleIndex + 1

            GridView1.Columns.ColumnByName(.colTotalMasaha.Name).Visible = True
            GridView1.Columns.ColumnByName(.colTotalMasaha.Name).VisibleIndex = GridView1.Columns.ColumnByName(.colKmia.Name).VisibleIndex + 1

            GridView1.Columns.ColumnByName(.colSum.Name).Visible = True
            GridView1.Columns.ColumnByName(.colSum.Name).VisibleIndex = GridView1.Columns.ColumnByName(.colTotalMasaha.Name).VisibleIndex + 1
            GridView1.Columns.ColumnByName(.colSar.Name).Visible = True
            GridView1.Columns.ColumnByName(.colSar.Name).VisibleIndex = GridView1.Columns.ColumnByName(.colSum.Name).VisibleIndex + 1
            ' ItemCostSum and ItemCost are both placed at the slot right after Sum, and ItemCost
            ' is assigned last. Sar was placed in that same slot just before them, so these
            ' assignments decide where Sar ends up, and the material columns from ItemKham1 onward
            ' follow Sar.
            GridView1.Columns.ColumnByName(.colItemCostSum.Name).Visible = True
            GridView1.Columns.ColumnByName(.colItemCostSum.Name).VisibleIndex = GridView1.Columns.ColumnByName(.colSum.Name).VisibleIndex + 1
            GridView1.Columns.ColumnByName(.colItemCost.Name).Visible = True
            GridView1.Columns.ColumnByName(.colItemCost.Name).VisibleIndex = GridView1.Columns.ColumnByName(.colSum.Name).VisibleIndex + 1

            GridView1.Columns.ColumnByName(.colItemKham1.Name).Visible = True
            GridView1.Columns.ColumnByName(.colItemKham1.Name).VisibleIndex = GridView1.Columns.ColumnByName(.colSar.Name).VisibleIndex + 1
            GridView1.Columns.ColumnByName(.colItemKham2.Name).Visible = True
            GridView1.Columns.ColumnByName(.colItemKham2.Name).VisibleIndex = GridView1.Columns.ColumnByName(.colItemKham1.Name).VisibleIndex + 1
            GridView1.Columns.ColumnByName(.colItemKham3.Name).Visible = True
            GridView1.Columns.ColumnByName(.colItemKham3.Name).VisibleIndex = GridView1.Columns.ColumnByName(.colItemKham2.Name).VisibleIndex + 1
            GridView1.Columns.ColumnByName(.colMetrSar.Name).Visible = True
            GridView1.Columns.ColumnByName(.colMetrSar.Name).VisibleIndex = GridView1.Columns.ColumnByName(.colItemKham3.Name).VisibleIndex + 1

            GridView1.Columns.ColumnByName(.colTotalItemKham1Wazn.Name).Visible = True
            GridView1.Columns.ColumnByName(.colTotalItemKham1Wazn.Name).VisibleIndex = GridView1.Columns.ColumnByName(.colMetrSar.Name).VisibleIndex + 1
            GridView1.Columns.ColumnByName(.colTotalItemKham2Wazn.Name).Visible = True
            GridView1.Columns.ColumnByName(.colTotalItemKham2Wazn.Name).VisibleIndex = GridView1.Columns.ColumnByName(.colTotalItemKham1Wazn.Name).VisibleIndex + 1
            GridView1.Columns.ColumnByName(.colTotalItemKham3Wazn.Name).Visible = True
            GridView1.Columns.ColumnByName(.colTotalItemKham3Wazn.Name).VisibleIndex = GridView1.Columns.ColumnByName(.colTotalItemKham2Wazn.Name).VisibleIndex + 1
            GridView1.Columns.ColumnByName(.colTotalItemKhamWazn.Name).Visible = True
            GridView1.Columns.ColumnByName(.colTotalItemKhamWazn.Name).VisibleIndex = GridView1.Columns.ColumnByName(.colTotalItemKham3Wazn.Name).VisibleIndex + 1


            ' Runs after all visibility changes, so the policy sees the final set of columns. The
            ' names passed are field names, not column names. The row-count handler is then called
            ' directly, with no sender, to refresh whatever it derives from the grid.
            SilaInventoryReportQueryPolicy.ProtectAmountColumns(GridView1, New String() {"Sar", "Sum", "ItemCost", "ItemCostSum", "MetrSar", "KmiaEstelamQema"})
            GridView1_RowCountChanged(Nothing, EventArgs.Empty)

        End With
    End Sub

    Private Sub BtnRefreshItemMelsavel_Click(sender As Object, e As EventArgs) Handles BtnRefreshItemMelsavel.Click
        ' RunWorkerAsync throws InvalidOperationException if a run is already in progress, so a
        ' second click is ignored instead.
        If BackgroundWorker1.IsBusy Then Exit Sub

        ' A current user number of 0 skips the check. Any other user needs a user row that has a
        ' ChEditHaraka column with a nonzero value; otherwise the refresh is refused.
        If VelratoWorkspaceAuthorizationService.CurrentUserNumber() <> 0 AndAlso
           (UserDr Is Nothing OrElse
            Not UserDr.Table.Columns.Contains("ChEditHaraka") OrElse
            OBJ.ToDec(UserDr("ChEditHaraka"), Nothing) = 0) Then
            XtraMessageBox.Show("ليست لديك صلاحية تحديث الأرصدة.", "الصلاحيات",
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' The editor values and connection string are captured here because DoWork runs on another
        ' thread. DoWork reads them by position: 0 is the from date, 1 is the to date, 2 is the
        ' connection string.
        Dim listParm As New List(Of Object)
        listParm.Add(FromDate.EditValue)
        listParm.Add(ToDate.EditValue)
        listParm.Add(OBJ.SQLconn.ConnectionString)

        BackgroundWorker1.RunWorkerAsync(listParm)
        BtnRefreshItemMelsavel.Enabled = False
    End Sub


    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim listParm As List(Of Object) = DirectCast(e.Argument, List(Of Object))

        ' An empty editor value, Nothing or DBNull, becomes a null Date? instead of failing in
        ' CDate.
        Dim dtFromDate As Date? = If(listParm(0) Is Nothing OrElse listParm(0) Is DBNull.Value, CType(Nothing, Date?), CDate(listParm(0)))
        Dim dtToDate As Date? = If(listParm(1) Is Nothing OrElse listParm(1) Is DBNull.Value, CType(Nothing, Date?), CDate(listParm(1)))
        Dim strCs As String = CStr(listParm(2))

        ' The value returned by the rebuild becomes e.Result, which the completion handler reads.
        e.Result = VelratoServiceJobCalls.RebuildStockBalances(strCs, 0, dtFromDate, dtToDate)
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' Re-enabled on success, error and cancellation alike, which undoes the disable done when
        ' the run started.
        BtnRefreshItemMelsavel.Enabled = True

        ' An exception thrown inside DoWork arrives here as e.Error, not at the call site.
        If e.Error IsNot Nothing Then
            XtraMessageBox.Show("تعذر إكمال تحديث الأرصدة: " & e.Error.Message, "خطأ",
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf Not e.Cancelled Then
            ' The rebuild result is written into the user history text as the number of items
            ' updated.
            SetUserHistory(0, 0, "تحديث رصيد الأصناف", "تحديث الأرصدة اكتمل: " & Convert.ToString(e.Result) & " صنف.")
            XtraMessageBox.Show("تـم تحديـث رصيد الأصنـاف بنجـاح ", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub ItemID_EditValueChanged(sender As System.Object, e As System.EventArgs) Handles ItemID.EditValueChanged


        ' An empty or non-numeric item, which ToDec turns into 0, means all items. In that case
        ' the Melsavel column is hidden and the item ID column is shown at the item name's
        ' position.
        If OBJ.ToDec(ItemID.Text, Nothing) = 0 Then
            GridView1.Columns.ColumnByName(colMelsavel.Name).Visible = False
            If colItemID.Visible = False Then
                colItemID.Visible = True
                colItemID.VisibleIndex = colItemName.VisibleIndex
            End If
        Else
            ' With a single item selected, the item ID column is hidden and Melsavel is placed
            ' right after the payment quantity column.
            colItemID.Visible = False
            GridView1.Columns.ColumnByName(colMelsavel.Name).Visible = True

            GridView1.Columns.ColumnByName(colMelsavel.Name).VisibleIndex = GridView1.Columns.ColumnByName(colKmiaPay.Name).VisibleIndex + 1

        End If
    End Sub
    ''' <summary>
    ''' Async Sub is used because this is an event handler; an exception from SearchReportAsync is
    ''' raised on the UI context, not returned to a caller.
    ''' </summary>
    Private Async Sub BtnSearch_Click(sender As Object, e As EventArgs) Handles BtnSearch.Click
        Await SearchReportAsync()

    End Sub

End Class
