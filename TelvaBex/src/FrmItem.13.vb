' Runs maintenance actions for the item form: hiding and restoring the command panel around
' item-master mode, returning from the item-master tab, opening a shortcut dialog, rebuilding
' stock and SlahiaDate balances, recalculating item cost, and applying a bulk change to selling
' prices. The two balance buttons run the rebuild on BackgroundWorker1 or BackgroundWorker3. Each
' button stays disabled until its completion handler re-enables it, so each worker runs one
' rebuild at a time. The synchronous routines build SQL text, run it through OBJ and gather error
' text. Those that gather errors write a user history entry only when no error was collected.
Imports System.ComponentModel
Imports DevExpress.XtraEditors

Partial Public Class FrmItem
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The panel's Visible and Enabled state is saved only on the first entry into management mode,
    ''' so repeated calls with True do not overwrite it with the hidden state. Leaving the mode
    ''' restores the saved state once and clears the flag. A call with False when nothing was saved
    ''' leaves the panel as it is.
    ''' </summary>
    Private Sub ApplyItemMasterCommandPanelMode(isManagementMode As Boolean)
        If isManagementMode Then
            If Not _itemMasterCommandPanelStateCaptured Then
                _itemMasterCommandPanelVisibleBeforeEntry = PanelControl1.Visible
                _itemMasterCommandPanelEnabledBeforeEntry = PanelControl1.Enabled
                _itemMasterCommandPanelStateCaptured = True
            End If

            PanelControl1.Visible = False
            PanelControl1.Enabled = False
            Return
        End If

        If _itemMasterCommandPanelStateCaptured Then
            PanelControl1.Visible = _itemMasterCommandPanelVisibleBeforeEntry
            PanelControl1.Enabled = _itemMasterCommandPanelEnabledBeforeEntry
            _itemMasterCommandPanelStateCaptured = False
        End If
    End Sub

    Private Sub ReturnFromItemMaster()
        ' The return target comes from _itemMasterContext. With no context, no stored page, or a
        ' stored page that is the item-master tab itself, the main tab is selected instead, so
        ' this never reselects the item-master page.
        Dim returnPage As DevExpress.XtraTab.XtraTabPage = If(_itemMasterContext Is Nothing, Nothing, _itemMasterContext.ReturnPage)

        If returnPage Is Nothing OrElse returnPage Is XtraTabPageItemMaster Then
            returnPage = XtraTabPageMain
        End If

        XtraTabControlItem.SelectedTabPage = returnPage
    End Sub

    Private Sub BtnShorCut_Click(sender As Object, e As EventArgs) Handles BtnShorCut.Click
        ' FrmItemShortcutManager is used only when the ItemShortcutPanel switch is on, the
        ' shortcut service is ready and HomeAssistantConfigured is false. In every other case the
        ' FrmShortCut dialog opens in "Set" mode.
        If VelratoStartupPerformanceSwitches.ItemShortcutPanel AndAlso SilaItemShortcutService.IsReady AndAlso Not SilaItemShortcutService.HomeAssistantConfigured Then
            Dim focusItemID As Long = 0
            ' For the item type compared here, focusItemID stays 0. Otherwise ItemID.Text goes
            ' through OBJ.ToDec and is converted to Long with CLng.
            If ItemType.Text <> "إضافات" Then
                focusItemID = CLng(OBJ.ToDec(ItemID.Text, Nothing))
            End If

            ' Using disposes the manager once the modal dialog closes. The dialog is centred on
            ' this form before it is shown.
            Using shortcutManager As New FrmItemShortcutManager()
                shortcutManager.FocusItemID = focusItemID
                VelratoFormPlacement.CenterOnOwner(shortcutManager, Me, False)
                shortcutManager.ShowDialog(Me)
            End Using
        Else
            Dim OBJShorCut As New FrmShortCut
            OBJShorCut.OpenType = "Set"
            ' The item-id rule is the same as in the branch above, with 0 for the compared item
            ' type. This dialog is shown without an owner and disposed explicitly afterwards.
            If ItemType.Text <> "إضافات" Then
                OBJShorCut.ItemID = OBJ.ToDec(ItemID.Text, Nothing)
            Else
                OBJShorCut.ItemID = 0
            End If
            OBJShorCut.ShowDialog()
            OBJShorCut.Dispose()
        End If
    End Sub

    Private Sub BtnRefreshItemMelsavel_Click(sender As Object, e As EventArgs) Handles BtnRefreshItemMelsavel.Click
        ' AllowItemChildMutation(False) gates the action. A click while a rebuild is running is
        ' ignored. DoWork takes the connection string from e.Argument rather than from the form.
        If Not AllowItemChildMutation(False) Then Exit Sub
        If BackgroundWorker1.IsBusy = False Then
            BackgroundWorker1.RunWorkerAsync(ItemMasterConnectionString)
            BtnRefreshItemMelsavel.Enabled = False
        End If
    End Sub

    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        ' This runs on the worker thread and discards the rebuild's return value. An exception
        ' thrown here reaches the completion handler as e.Error.
        VelratoServiceJobCalls.RebuildStockBalances(CStr(e.Argument), 0, Nothing, Nothing)
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' The button is re-enabled before any message, so a failed run can be retried. An error
        ' shows its text and skips the success notice.
        BtnRefreshItemMelsavel.Enabled = True
        If e.Error IsNot Nothing Then
            DevExpress.XtraEditors.XtraMessageBox.Show("تعذر تحديث الأرصدة: " & e.Error.Message, "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        If Not e.Cancelled Then
            XtraMessageBox.Show("تـم تحديـث رصيد الأصنـاف بنجـاح ", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Public Sub RefreshItemMelsavel(Optional ByVal SelectedItemID As Integer = 0)
        ' This is the synchronous form of the balance rebuild. SelectedItemID is passed unchanged,
        ' and the remaining arguments are Nothing.
        VelratoInventoryBalanceMaintenance.Refresh(ItemMasterConnectionString, SelectedItemID, Nothing, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Cost is recalculated item by item: each item goes through SilaItemCostService.RefreshItem,
    ''' and then its ItemSar is copied into the default unit. A failing item does not stop the loop.
    ''' Its message is collected and all messages are reported together at the end.
    ''' </summary>
    Public Sub RefreshItemCost(Optional ByVal SelectedItemID As Integer = 0)
        Try
            Dim where As String = ""
            If SelectedItemID <> 0 Then
                where = " AND ItemID=" & SelectedItemID
            End If
            ' Del<>1 leaves out deleted rows. For SelectedItemID 15 the query ends with " AND
            ' ItemID=15"; for 0 it reads every such item.
            Dim DT As DataTable = OBJ.GetDataTable("SELECT ItemID, ItemType FROM TblItem WHERE Del<>1 " & where)
            If DT Is Nothing Then
                Throw New Exception("تعذر قراءة الأصناف المطلوب تحديث تكلفتها.")
            End If

            ' With no connection object, the service receives an empty connection string.
            Dim connectionString As String = If(OBJ.SQLconn Is Nothing, "", OBJ.SQLconn.ConnectionString)
            ' updateSarJ1 is true only when ProgDr exists and its CostAsSarShra converts to a
            ' non-zero value. The same flag is passed to every RefreshItem call.
            Dim updateSarJ1 As Boolean = Not IsNothing(ProgDr) AndAlso OBJ.ToDec(ProgDr!CostAsSarShra, Nothing) <> 0
            Dim failureMessages As New List(Of String)()
            Dim updatedItemsCount As Integer = 0

            For i As Integer = 0 To DT.Rows.Count - 1
                Dim ItemID As Long = OBJ.ToDec(DT.Rows(i)!ItemID, Nothing)
                Dim refreshResult As SilaItemCostRefreshResult = SilaItemCostService.RefreshItem(connectionString, ItemID, updateSarJ1)
                ' A failed refresh records "item id: message" and skips the UnitSar update for
                ' that item.
                If Not refreshResult.Success Then
                    failureMessages.Add("الصنف " & CStr(ItemID) & ": " & refreshResult.ErrorMessage)
                    Continue For
                End If

                ' Only items reported as Updated count toward the history total. Successful but
                ' unchanged items still go through the UnitSar step.
                If refreshResult.Updated Then
                    updatedItemsCount += 1
                End If

                ' Only the unit row with UnitDefult=1 takes ItemSar from TblItem. The item's other
                ' units keep their own UnitSar.
                Dim unitSarSQL = "UPDATE TblUnity SET UnitSar=(SELECT TOP(1) ItemSar FROM TblItem WHERE ItemID=TblUnity.ItemID) " &
                                 " WHERE ItemID=" & ItemID & " AND UnitDefult=1"
                Dim unitErr = OBJ.SqlCommand(unitSarSQL, False)
                If Not String.IsNullOrWhiteSpace(unitErr) Then
                    failureMessages.Add("الصنف " & CStr(ItemID) & ": " & unitErr)
                End If
            Next

            ' The exception text holds at most 20 messages. With 35 failures, GetRange(0, Min(20,
            ' 35)) keeps the first 20. Throwing skips the history entry and goes to the catch
            ' below.
            If failureMessages.Count > 0 Then
                Dim preview As List(Of String) = failureMessages.GetRange(0, Math.Min(20, failureMessages.Count))
                Throw New Exception(String.Join(Environment.NewLine, preview.ToArray()))
            End If

            SetUserHistory(0, 0, "تحديث تكلفة الأصناف", "تحديث تكلفة " & CStr(updatedItemsCount) & " صنف وفق معادلة سيلا عند الساعة: " & Now & " ")
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItem.RefreshItemCost", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub BtnRefreshSlahiaMelsavel_Click(sender As Object, e As EventArgs) Handles BtnRefreshSlahiaMelsavel.Click
        ' This uses the same gating and one-run-at-a-time pattern as the stock balance button, on
        ' BackgroundWorker3.
        If Not AllowItemChildMutation(False) Then Exit Sub
        If BackgroundWorker3.IsBusy = False Then
            BackgroundWorker3.RunWorkerAsync(ItemMasterConnectionString)
            BtnRefreshSlahiaMelsavel.Enabled = False
        End If
    End Sub
    Private Sub BackgroundWorker3_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker3.DoWork
        ' The rebuild result is stored in e.Result. Exceptions reach the completion handler as
        ' e.Error.
        e.Result = VelratoServiceJobCalls.RebuildStockBalances(CStr(e.Argument), 0, Nothing, Nothing)
    End Sub

    Private Sub BackgroundWorker3_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker3.RunWorkerCompleted
        ' Returning early keeps the handler from touching the button or showing messages once the
        ' form is disposed.
        If IsDisposed Then Return
        BtnRefreshSlahiaMelsavel.Enabled = True
        If e.Error IsNot Nothing Then
            XtraMessageBox.Show("تعذر تحديث أرصدة الصلاحية: " & e.Error.Message, "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        If Not e.Cancelled Then
            XtraMessageBox.Show("تم تحديث أرصدة الصلاحية بنجاح.", "رسالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' TblSlahiaDate is rebuilt in two steps. First the rows are deleted, for one item only when
    ''' SelectedItemID is non-zero. Then one row is inserted for each distinct ItemID/SlahiaDate
    ''' pair and each store in TblStore. Each row's balance is SUM(KmiaShra) minus SUM(KmiaPay).
    ''' With CalcDocumentWait true, no wait form is shown and the document matching TempFatoraID and
    ''' TempDocumentType is counted even when its DocumentWait is 1.
    ''' </summary>
    Public Sub RefreshSlahiaMelsavel(Optional ByVal SelectedItemID As Integer = 0, Optional ByVal CalcDocumentWait As Boolean = False, Optional ByVal TempFatoraID As Long = 0, Optional ByVal TempDocumentType As Long = 0)
        Try
            If CalcDocumentWait = False Then
                ' Wait-form errors are swallowed, so a splash failure does not abort the rebuild.
                Try : DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm(Nothing, Nothing) : Catch : End Try
            End If
            Dim Where As String = ""
            If SelectedItemID <> 0 Then
                Where = " AND ItemID=" & SelectedItemID
            End If
            ' The number of inserts is pairs times stores: 4 distinct pairs and 3 stores give 12
            ' INSERT statements, each with its own subquery.
            Dim DT As DataTable = OBJ.GetDataTable("SELECT DISTINCT SlahiaDate, ItemID FROM TblFatoraHaraka " & " WHERE SlahiaDate  IS NOT NULL" & Where)
            Dim DTStore As DataTable = OBJ.GetDataTable("SELECT * FROM TblStore")
            Dim DocumentWaitWhere As String = ""
            If CalcDocumentWait = False Then
                ' Without CalcDocumentWait, documents with DocumentWait=1 are excluded. With it,
                ' the OR adds back just the document whose FatoraID and DocumentType equal the
                ' temp values.
                DocumentWaitWhere = " (b.DocumentWait<>1) "
            ElseIf CalcDocumentWait = True Then
                DocumentWaitWhere = " (b.DocumentWait<>1 OR " & _
                              "(b.FatoraID=" & TempFatoraID & " AND b.DocumentType=" & TempDocumentType & ")) "
            End If
            ' The delete runs before any insert, so every pair is rebuilt from scratch. With
            ' SelectedItemID 0 the only condition is ItemID=ItemID, which matches rows whose
            ' ItemID is not null.
            ERR = OBJ.SqlCommand("DELETE FROM TblSlahiaDate WHERE ItemID=ItemID" & Where, False)
            For i As Integer = 0 To DT.Rows.Count - 1
                Dim RowItemID As Object = OBJ.ToDec(DT.Rows(i)!ItemID, Nothing)
                ' The date is formatted as yyyy-MM-dd both for the comparison in the subquery and
                ' for the stored value.
                Dim Slahia As String = Format(DT.Rows(i)!SlahiaDate, "yyyy-MM-dd")
                For j As Integer = 0 To DTStore.Rows.Count - 1
                    Dim StoreID As Object = OBJ.ToDec(DTStore.Rows(j)!StoreID, Nothing)
                    ' The subquery sums movements of one item, date and store from documents that
                    ' are not deleted. It skips sheets whose DocumentType is 5, 13, 17 or 18 and
                    ' sheets with StopFatoraHaraka=1. When nothing matches, SUM yields NULL.
                    Dim SumSlahiaMelsavel As String = "(SELECT (SUM(a.KmiaShra)-SUM(a.KmiaPay)) AS SlahiaMelsavel" & _
                            " FROM TblFatoraHaraka a" & _
                            " JOIN TblFatora b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType)" & _
                            " JOIN TblSheet s ON a.DocumentType=s.SheetID " & _
                            " WHERE a.ItemID=" & RowItemID & " AND SlahiaDate='" & Slahia & "'" & " AND a.StoreID=" & StoreID & _
                            " AND s.DocumentType<>5 AND s.DocumentType<>17 " & _
                            "AND s.DocumentType<>13 AND s.DocumentType<>18 AND s.StopFatoraHaraka<>1 " & _
                            "AND " & DocumentWaitWhere & " AND b.Del<>1 )"
                    Dim SQL As String = "INSERT INTO TblSlahiaDate (ItemID, SlahiaDate, StoreID, SlahiaMelsavel) VALUES (" & RowItemID & ", '" & Slahia & "', " & StoreID & ", " & SumSlahiaMelsavel & " )"
                    ' Each command's result is appended after a newline. The Trim in the check
                    ' below means a string of only newlines does not count as an error.
                    ERR += vbNewLine & OBJ.SqlCommand(SQL, False)
                Next
            Next
            ' NULL balances from empty subqueries are set to 0 after all inserts.
            ERR += OBJ.SqlCommand("UPDATE TblSlahiaDate SET SlahiaMelsavel=0 WHERE SlahiaMelsavel IS NULL", False)
            ' Any collected error text aborts before the history entry, and the catch closes the
            ' wait form and reports the error.
            If ERR.Trim <> "" Then Throw New Exception(ERR.Trim)
            SetUserHistory(0, 0, "تحديث رصيد صلاحيات الأصناف", "تحديث رصيد صلاحيات الأصناف " & " عند الساعة: " & Now & " ")
            If CalcDocumentWait = False Then
                Try : DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm() : Catch : End Try
            End If
        Catch ex As Exception
            If CalcDocumentWait = False Then
                Try : DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm() : Catch : End Try
            End If
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItem.RefreshSlahiaMelsavel", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    ''' <summary>
    ''' The change is either a percentage (ChangeType index 0) or a fixed amount (any other index).
    ''' It applies to ItemSar, ItemSarJ, ItemSarJJ and every UnitSar of the items from GridView1,
    ''' rounded to SpinTaqreep places. A zero SarNisba or an empty ADD_MINUS exits before the
    ''' confirmation prompt.
    ''' </summary>
    Public Sub ItemSarChange(ByVal SarNisba As Decimal, ByVal ADD_MINUS As String)
        If OBJ.ToDec(SarNisba, Nothing) = 0 Or ADD_MINUS = "" Then
            Exit Sub
        End If
        Dim Condition As String = ""
        ' Condition only labels the prompt and the history text. ADD_MINUS itself goes into the
        ' SQL as the arithmetic operator.
        If ADD_MINUS = "+" Then Condition = "زيـــادة" Else If ADD_MINUS = "-" Then Condition = "تخفيـــض"
        If (XtraMessageBox.Show("هل تريد تأكيد " & Condition & " أسعـار بيع الأصناف المحددة " & ChangeType.Text.Trim & " [ " & SarNisba & " ] " _
                        & " بتقريب [ " & OBJ.ToDec(SpinTaqreep.Text, Nothing) & " ] ؟", "تأكيد تعديل أسعار بيع الاصناف", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)) = Windows.Forms.DialogResult.No Then Exit Sub
        Dim DT As DataTable = OBJ.GetDtFromGridView(GridView1)
        If DT Is Nothing Then
            XtraMessageBox.Show("تعذر قراءة قائمة الأصناف. لم يتم تعديل الأسعار.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        Try : DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm(Nothing, Nothing) : Catch : End Try
        ' The HashSet drops duplicate ids, so each item appears once in the IN list.
        Dim selectedItemIDs As New HashSet(Of Long)()
        For l As Integer = 0 To DT.Rows.Count - 1
            selectedItemIDs.Add(OBJ.ToDec(DT.Rows(l)!ItemID, Nothing))
        Next
        ERR = ""
        If selectedItemIDs.Count > 0 Then
            Dim itemsWhere As String = String.Join(",", selectedItemIDs)
            Dim Taqreep = OBJ.ToDec(SpinTaqreep.Text, Nothing)
            Dim updateItemsSQL As String
            Dim updateUnitsSQL As String
            If ChangeType.SelectedIndex = 0 Then

                ' Percentage example: ItemSar 200, SarNisba 12.5, "+" and Taqreep 2 give
                ' ROUND(200+(200*(12.5/100)), 2) = 225.00.
                updateItemsSQL = "UPDATE TblItem SET ItemSar=ROUND(ItemSar" & ADD_MINUS & "(ItemSar*(" & SarNisba & "/100)), " & Taqreep & "), " & _
                                                    "ItemSarJ=ROUND(ItemSarJ" & ADD_MINUS & "(ItemSarJ*(" & SarNisba & "/100)), " & Taqreep & "), " & _
                                                    "ItemSarJJ=ROUND(ItemSarJJ" & ADD_MINUS & "(ItemSarJJ*(" & SarNisba & "/100)), " & Taqreep & ") " & _
                                                    "WHERE ItemID IN (" & itemsWhere & ")"

                updateUnitsSQL = "UPDATE TblUnity SET UnitSar=ROUND(UnitSar" & ADD_MINUS & "(UnitSar*(" & SarNisba & "/100)), " & Taqreep & ") WHERE ItemID IN (" & itemsWhere & ")"
            Else
                ' Fixed-amount example: ItemSar 200, SarNisba 15 and "-" give ROUND(200-(15), 2) =
                ' 185.00. The same amount is applied to each price column and to UnitSar.
                updateItemsSQL = "UPDATE TblItem SET ItemSar=ROUND(ItemSar" & ADD_MINUS & "(" & SarNisba & "), " & Taqreep & "), " & _
                                                    "ItemSarJ=ROUND(ItemSarJ" & ADD_MINUS & "(" & SarNisba & "), " & Taqreep & "), " & _
                                                    "ItemSarJJ=ROUND(ItemSarJJ" & ADD_MINUS & "(" & SarNisba & "), " & Taqreep & ") " & _
                                                    "WHERE ItemID IN (" & itemsWhere & ")"

                updateUnitsSQL = "UPDATE TblUnity SET UnitSar=ROUND(UnitSar" & ADD_MINUS & "(" & SarNisba & "), " & Taqreep & ") WHERE ItemID IN (" & itemsWhere & ")"
            End If
            ' Both updates run in one TRY/TRAN block. A failure rolls back and THROW passes the
            ' error on, so item and unit prices change together or not at all.
            ERR += OBJ.SqlCommand("BEGIN TRY BEGIN TRAN; " & updateItemsSQL & "; " & updateUnitsSQL & "; COMMIT TRAN; END TRY BEGIN CATCH IF @@TRANCOUNT>0 ROLLBACK TRAN; THROW; END CATCH;", False)
        End If
        If ERR.Trim <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "خطأ في تحديث أسـعـار بيع الأصناف" & vbNewLine & ERR.Trim, "FrmItem.ItemSarChange", Me, MessageBoxIcon.Error)
        Else
            XtraMessageBox.Show("تم تحديث أسـعـار بيع الأصناف بنجاح ", "التحديث", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        ' The grid filter text goes into the history entry, which is written only when ERR is
        ' empty.
        Dim gridFilterText As String = GetGridFilterText(GridView1)
        Dim filterText As String = ""
        If gridFilterText <> "" Then
            filterText = " حسب الفلتر: " & gridFilterText & " "
        End If
        If ERR.Trim = "" Then SetUserHistory(0, 0, "تحديث سعر الصرف", Condition & " أسعار بيع الأصناف بنسبة [ " & SarNisba & " % ] " & filterText & " " & " عند الساعة: " & Now & " ")
        Try : DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm() : Catch : End Try
        ' BtnNew_Click runs after success and after failure, once the wait form is closed.
        BtnNew_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The text is kept as "number suffix", with "%" as the suffix in percentage mode and no suffix
    ''' otherwise. Setting t.Text raises this handler again, and the Contains check then exits, so
    ''' "7" typed in percentage mode becomes "7 %" once.
    ''' </summary>
    Private Sub ChangeNisba_TextChanged(sender As Object, e As EventArgs) Handles ChangeNisba.TextChanged
        Dim nsp As String = ""
        If ChangeType.SelectedIndex = 0 Then nsp = "%"
        Dim t As TextEdit = TryCast(sender, TextEdit)
        If t.Text = "" Or t.Text.Contains(" " & nsp) Then Exit Sub
        Dim nisba = OBJ.ToDec(t.Text.Split(nsp)(0), Nothing)
        t.Text = nisba & " " & nsp
    End Sub

    Private Sub ChangeNisba_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ChangeNisba.KeyPress
        OBJ.AllowDicemal(ChangeNisba, e, 3)
    End Sub

    Private Sub ChangeNisba_Leave(sender As Object, e As EventArgs) Handles ChangeNisba.Leave
        Dim nsp As String = ""
        If ChangeType.SelectedIndex = 0 Then nsp = "%"
        ' On leaving the box, the number is passed through OBJ.ToDec with the "n3" argument and
        ' the suffix is re-added after a space.
        ChangeNisba.Text = OBJ.ToDec(OBJ.ToDec(ChangeNisba.Text.Split(nsp)(0), Nothing), "n3") & " " & nsp
    End Sub

End Class
