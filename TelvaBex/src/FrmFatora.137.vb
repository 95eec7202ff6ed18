' The partial form class runs two features. A timer tick looks for overdue waiting documents and
' offers to open one, and a menu command shows per-store balances for the focused grid item. The
' tick captures the connection, document type, invoice ID, form type, user and sheet flag before
' its await, then compares them with IsCurrentWaitTimerContext so that a result from a changed
' context is dropped. Before a chosen document is loaded, the current one may be saved through
' FatoraDon, released with SetFatoraBusy and reset with BtnNewFatore_Click. The balance path
' builds a store table, appends extra rows per store, removes helper columns and shows it in
' FrmSearch.
Imports System.IO.MemoryMappedFiles
Imports DevExpress.Utils.Extensions
Imports DevExpress.Xpo.DB.Helpers
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraSpreadsheet.Model
Imports System.Data.SqlClient
Imports System.Diagnostics.Eventing
Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    '===================================================================================
    Private Async Sub TaslemFatoraTimer_Tick(sender As Object, e As EventArgs) Handles WaitFatoraTimer.Tick
        ' This returns before the timer is disabled, so the timer keeps running and the check
        ' repeats on a later tick.
        If DeferWaitTimerForPendingItemEntry() Then
            Return
        End If
        ' The timer is stopped before any awaited work, so a second tick cannot start another
        ' query or message box while this one is still running.
        WaitFatoraTimer.Enabled = False
        If MinimizeBox Then
            Dim TempWaitConnection = OBJ.SQLconn.ConnectionString
            Dim TempWaitDocumentType = CInt(DocumentType_Sheet)
            Dim TempWaitFatoraID = CDec(OBJ.ToDec(FatoraID.Text))
            Dim TempWaitFormTypeNumber = CInt(FormType_Number)
            Dim TempWaitUser = CInt(User)
            Dim TempWaitSheetFatoraResturent = CDec(OBJ.ToDec(Sheet_Fatora_Resturant))
            ' The query runs only when Sheet_Fatora_Resturant is 1 and FormType_Number is 1. Any
            ' other form type returns with the timer already off.
            If Sheet_Fatora_Resturant = 1 Then
                If FormType_Number <> 1 Then
                    WaitFatoraTimer.Enabled = False
                    Return
                End If
                ' The query selects non-deleted documents of this sheet's DocumentType that are
                ' flagged DocumentWait=1 and whose DocumentDateTaslem is earlier than the server's
                ' current time.
                Dim StrID As String = "SELECT FatoraID FROM TblFatora WHERE Del<>1 AND DocumentDateTaslem IS NOT NULL AND DocumentDateTaslem < GETDATE() AND DocumentType=" & TempWaitDocumentType & "  AND DocumentWait=1"
                Dim Exsist = Await OBJ.CheckRecordExsistAsync(StrID)
                ' The await hands control back to the UI, so the pending-entry check is repeated
                ' here before any dialog is shown.
                If DeferWaitTimerForPendingItemEntry() Then Return
                ' If any snapshotted value differs from the form's current state, the result
                ' belongs to an old context and is discarded silently.
                If Not IsCurrentWaitTimerContext(TempWaitConnection, TempWaitDocumentType, TempWaitFatoraID, TempWaitFormTypeNumber, TempWaitUser, TempWaitSheetFatoraResturent) Then Return
                If Exsist Then
                    Dim oAutoClose As XtraMessageBoxArgs = New XtraMessageBoxArgs()
                    ' DefaultButtonIndex 0 points at No, the first entry in Buttons, so a message
                    ' box that closes on its own after the delay gives No and opens nothing.
                    oAutoClose.AutoCloseOptions.Delay = ManufacturingSettingMemoMilliseconds
                    oAutoClose.AutoCloseOptions.ShowTimerOnDefaultButton = True
                    oAutoClose.Icon = DevExpress.Utils.Drawing.Helpers.StockIconHelper.GetWindows8AssociatedIcon(SystemIcons.Warning)
                    oAutoClose.DefaultButtonIndex = 0
                    oAutoClose.Caption = "رسـالة"
                    oAutoClose.Text = "يوجـد طـلبيـات فـائـتـة, هل تريد عرضــهـا الأن ؟"
                    oAutoClose.Buttons = {System.Windows.Forms.DialogResult.No, System.Windows.Forms.DialogResult.Yes}
                    ' Any result other than No opens the search form with this sheet's document
                    ' type and the TaslemFatora flag set.
                    If XtraMessageBox.Show(oAutoClose) <> System.Windows.Forms.DialogResult.No Then
                        Dim FrmC As New FrmSearchFatora
                        FrmC.DocumentType_Sheet = DocumentType_Sheet
                        FrmC.TaslemFatora = True
                        Try
                            FrmC.ShowDialog()
                            ' A search closed without a selection leaves FatoraID at its default
                            ' value, and the current document is then kept.
                            If FrmC.FatoraID <> Nothing Then
                                ' The user is asked about unsaved changes only for a dirty
                                ' document that has a nonzero ID, at least one grid row and a form
                                ' type other than 5, 13, 17 or 18. In every other case the
                                ' selected document replaces the current one without a prompt.
                                If is_Dirty AndAlso (OBJ.ToDec(FatoraID.Text) <> 0 AndAlso GridView1.RowCount > 0 AndAlso FormType_Number <> 5 AndAlso FormType_Number <> 17 AndAlso FormType_Number <> 13 AndAlso FormType_Number <> 18) Then
                                    Dim TempMessageResut As DialogResult = XtraMessageBox.Show("هل تريد حفظ تعديلات المستند المعلق قبل الانتقال؟", "رسـالة", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning)
                                    If TempMessageResut = DialogResult.Yes Then
                                        ' If the save reports failure, the method returns and the
                                        ' current document stays loaded with its ID.
                                        Dim SavedCurrentDocument = FatoraDon(False, True)
                                        If SavedCurrentDocument = False Then
                                            ' Do not clear the timer entry context or invoice ID when saving the pending document fails.
                                            Return
                                        End If
                                        Dim CurrentDocumentID = OBJ.ToDec(FatoraID.Text)
                                        ' Once the save succeeds, the saved document's busy mark
                                        ' is cleared, and then a new blank document is started
                                        ' before the selected one is loaded.
                                        SetFatoraBusy(CurrentDocumentID, 0, False)
                                        BtnNewFatore_Click(Nothing, Nothing)
                                    ElseIf TempMessageResut = System.Windows.Forms.DialogResult.No Then
                                    ElseIf TempMessageResut = System.Windows.Forms.DialogResult.Cancel Then
                                        Return
                                    End If
                                End If ' is Dirt 
                                ' Setting the ID and calling the KeyDown handler with Nothing
                                ' arguments is how the selected document gets loaded into the
                                ' form.
                                FatoraID.Text = FrmC.FatoraID
                                FatoraID_KeyDown(Nothing, Nothing)
                            End If
                        Finally
                            ' The Finally block also runs on the early Returns inside the Try, so
                            ' the search form is disposed on every path.
                            FrmC.Dispose()
                        End Try
                    End If  ' message for load befor item 
                End If
            End If  ' sheet Resturent
        End If  ' minmumize
    End Sub
    '===================================================================================
    Private Async Sub BarShowMelsavel_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarShowMelsavel.ItemClick
        ' The focused row's item ID is converted by ToDec and then narrowed to Long. A value of
        ' zero or less makes the called method do nothing.
        Await ShowItemBalancesAsync(OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemID)))
    End Sub
    '===================================================================================
    Private Async Function ShowItemBalancesAsync(ByVal TempItemID As Long) As Task
        If TempItemID > 0 Then
            Try
                FrmItem.RefreshItemMelsavel(TempItemID)
                Dim FrmC As New FrmSearch()
                Try
                ' The query returns one row per store. i and no both hold StoreID, Col5 holds the
                ' store name, and name holds StoreMelsavel from TblStoreItem. Two LEFT JOINs sum
                ' Kmia over non-deleted, non-waiting documents: h covers sheets of DocumentType 1
                ' with FatoraType 2, and t covers DocumentType 13 with FatoraType 3. ISNULL turns
                ' a missing sum into 0.
                Dim dt As DataTable = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync("
SELECT a.StoreID AS i,
       a.StoreID AS no,
       a.StoreName AS Col5,
       (SELECT StoreMelsavel FROM TblStoreItem WHERE ItemID=" & OBJ.ToDec(TempItemID) & " AND StoreID=a.StoreID) AS name,
       ISNULL(h.StoreMelsavelHajez, 0) AS StoreMelsavelHajez,
       ISNULL(t.StoreMelsavelTempShra, 0) AS StoreMelsavelTempShra
FROM TblStore a
LEFT JOIN (
    SELECT a.StoreID, SUM(Kmia) AS StoreMelsavelHajez 
    FROM TblFatoraHaraka a
    JOIN TblFatora b ON a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType
    JOIN TblSheet s ON a.DocumentType=s.SheetID
    WHERE ItemID=" & OBJ.ToDec(TempItemID) & " AND s.DocumentType=1 AND b.FatoraType=2 AND b.DocumentWait<>1 AND b.Del<>1
    GROUP BY a.StoreID
) h ON h.StoreID=a.StoreID
LEFT JOIN (
    SELECT a.StoreID, SUM(Kmia) AS StoreMelsavelTempShra
    FROM TblFatoraHaraka a
    JOIN TblFatora b ON a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType
    JOIN TblSheet s ON a.DocumentType=s.SheetID
    WHERE ItemID=" & OBJ.ToDec(TempItemID) & " AND s.DocumentType=13 AND b.FatoraType=3 AND b.DocumentWait<>1 AND b.Del<>1
    GROUP BY a.StoreID
) t ON t.StoreID=a.StoreID", InvoiceMinimumRowHeight, Nothing)
                ' A Nothing table ends the method here. The Finally block still disposes the
                ' search form.
                If Not IsNothing(dt) Then
                    ' A VB For loop evaluates its upper bound only once, so rows appended inside
                    ' the loop are never visited again as stores.
                    For i As Integer = 0 To dt.Rows.Count - 1
                        Dim MelsavelHajez = OBJ.ToDec(dt.Rows(i).Item("StoreMelsavelHajez"), "0.000")
                        If MelsavelHajez <> 0 Then
                            ' Each extra row uses 0 for i and no, puts a label plus the store name
                            ' in Col5, puts the quantity in name, and fills the helper columns
                            ' with 0. For example, a store with a reserved quantity of 5 gets one
                            ' extra row whose name value is 5.
                            dt.Rows.Add(0, 0, "بضاعة محجوزة - " & dt.Rows(i).Item("Col5"), MelsavelHajez, 0, 0)
                            FrmC.DT = dt
                        End If
                        Dim MelsavelTempShra = OBJ.ToDec(dt.Rows(i).Item("StoreMelsavelTempShra"), "0.000")
                        If MelsavelTempShra <> 0 Then
                            dt.Rows.Add(0, 0, "بضاعة في الطريق - " & dt.Rows(i).Item("Col5"), MelsavelTempShra, 0, 0)
                            FrmC.DT = dt
                        End If
                        ' Unbilled quantities are added only when both the Garmetra document type
                        ' and the Garmetra ID are nonzero. And evaluates both sides.
                        If OBJ.ToDec(FatoraGarmetraDocumentType.Text) <> 0 And OBJ.ToDec(FatoraGarmetraPayShraID.Text) <> 0 Then

                            Dim SheetTypeForGarmetra1 = ""
                            Dim SheetTypeForGarmetra2 = ""
                            Dim SheetTypeForGarmetra3 = ""
                            ' SelectedIndex 0 selects sheet document types 15, 1 and 3.
                            ' SelectedIndex 1 selects 16, 2 and 4.
                            If FatoraGarmetraPayShraType.SelectedIndex = 0 Then '1= مرتجع بيع 
                                SheetTypeForGarmetra1 = "15"
                                SheetTypeForGarmetra2 = "1"
                                SheetTypeForGarmetra3 = "3"
                            ElseIf FatoraGarmetraPayShraType.SelectedIndex = 1 Then '1= مرتجع شراء 
                                SheetTypeForGarmetra1 = "16"
                                SheetTypeForGarmetra2 = "2"
                                SheetTypeForGarmetra3 = "4"
                            End If
                            ' For this item, this row's store (taken from column no) and the same
                            ' Garmetra ID and type, the result is the first type's quantity minus
                            ' the second's minus the third's. For example, 10 − 4 − 3 = 3 is
                            ' formatted as "3.000".
                            Dim STR = "
        SELECT FORMAT(KmiaNotIsPay, 'N3') AS KmiaNotIsPay
        FROM (
            SELECT 
                ISNULL((
                    SELECT SUM(Kmia)
                    FROM TblFatoraHaraka y
                    JOIN TblFatora z ON y.FatoraID = z.FatoraID AND y.DocumentType = z.DocumentType
                    WHERE y.ItemID=" & TempItemID & " AND z.StoreID=" & OBJ.ToDec(dt.Rows(i).Item("no")) & " AND z.Del <> 1
                      AND z.FatoraGarmetraPayShraID = " & OBJ.ToDec(FatoraGarmetraPayShraID.Text) & " AND z.FatoraGarmetraDocumentType = " & OBJ.ToDec(FatoraGarmetraDocumentType.Text) & "
                      AND z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType = " & SheetTypeForGarmetra1 & ")
                      AND z.DocumentWait <> 1
                ), 0)
                -
                ISNULL((
                    SELECT SUM(Kmia)
                    FROM TblFatoraHaraka y
                    JOIN TblFatora z ON y.FatoraID = z.FatoraID AND y.DocumentType = z.DocumentType
                    WHERE y.ItemID=" & TempItemID & " AND z.StoreID=" & OBJ.ToDec(dt.Rows(i).Item("no")) & " AND z.Del <> 1
                      AND z.FatoraGarmetraPayShraID = " & OBJ.ToDec(FatoraGarmetraPayShraID.Text) & " AND z.FatoraGarmetraDocumentType = " & OBJ.ToDec(FatoraGarmetraDocumentType.Text) & "
                      AND z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType = " & SheetTypeForGarmetra2 & ")
                      AND z.DocumentWait <> 1
                ), 0)
                -
                ISNULL((
                    SELECT SUM(Kmia)
                    FROM TblFatoraHaraka y
                    JOIN TblFatora z ON y.FatoraID = z.FatoraID AND y.DocumentType = z.DocumentType
                    WHERE y.ItemID=" & TempItemID & " AND z.StoreID=" & OBJ.ToDec(dt.Rows(i).Item("no")) & " AND z.Del <> 1
                      AND z.FatoraGarmetraPayShraID = " & OBJ.ToDec(FatoraGarmetraPayShraID.Text) & " AND z.FatoraGarmetraDocumentType = " & OBJ.ToDec(FatoraGarmetraDocumentType.Text) & "
                      AND z.DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType = " & SheetTypeForGarmetra3 & ")
                      AND z.DocumentWait <> 1
                ), 0) AS KmiaNotIsPay
        ) AS SubResult"
                            ' GetValue returns the N3-formatted text, and ToDec turns it back into
                            ' a number. A zero result adds no row.
                            Dim KmiaNotIsPay = OBJ.ToDec(OBJ.GetValue(STR, "KmiaNotIsPay"), "0.000")
                            If KmiaNotIsPay <> 0 Then
                                dt.Rows.Add(0, 0, "كمية غير مفوترة - " & dt.Rows(i).Item("Col5"), KmiaNotIsPay, 0, 0)
                                FrmC.DT = dt
                            End If
                        End If
                    Next
                    ' The helper columns are dropped only after the loop finishes, because each
                    ' iteration still reads them. FrmSearch then receives only i, no, Col5 and
                    ' name.
                    If dt.Columns.Contains("StoreMelsavelHajez") Then
                        dt.Columns.Remove("StoreMelsavelHajez")
                    End If
                    If dt.Columns.Contains("StoreMelsavelTempShra") Then
                        dt.Columns.Remove("StoreMelsavelTempShra")
                    End If
                Else
                    FrmC.DT = Nothing
                    Return
                End If
                ' The column settings refer to the search grid's colCol5 and colName, which match
                ' the Col5 and name aliases in the query.
                FrmC.DT = dt
                FrmC.GridView1.Columns.ColumnByName("colCol5").Visible = True
                FrmC.GridView1.Columns.ColumnByName("colCol5").Caption = "اسـم المخزن"
                FrmC.GridView1.Columns.ColumnByName("colCol5").MinWidth = 200
                FrmC.GridView1.Columns.ColumnByName("colName").Caption = "رصيد المخزن"
                FrmC.GridView1.Columns.ColumnByName("colName").MinWidth = 100
                FrmC.GridView1.Columns.ColumnByName("colName").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
                FrmC.ShowDialog()
                Finally
                    FrmC.Dispose()
                End Try
            Catch ex As Exception
                ' An exception from the queries or the dialogs is reported here with the click
                ' handler's name as context. By the time this runs, the Finally block has already
                ' disposed the search form.
                FrmVelratoErrorDetails.ShowFailure("تعذر عرض البيانات. أعد فتح الشاشة ثم حاول مرة أخرى.", ex, "FrmFatora.BarShowMelsavel_ItemClick", Me, "", "")
            End Try
        End If

    End Function
    '===================================================================================

End Class
