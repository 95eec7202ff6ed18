' Handles a user moving one document line to another store. The change is refused when the
' document is marked done, or when it is saved and not in waiting state. For form types 1, 4, 15
' and the manufacturing-batch case, stock in the new store may be checked first. The change then
' takes one of three paths: a manufacturing-batch raw update, a deferred two-trip update that
' carries the SQL and a history entry, or a direct update. The direct update is followed by
' history, a single-row grid refresh and a document recalculation.
Imports System.Threading.Tasks
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraSpreadsheet.Model

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Updates <c>StoreID</c> on a grid line and synchronizes <c>TblFatoraHaraka</c> (plus manufacturing batch raws when present).
    ''' </summary>
    Private Async Function UpdateGridLineStoreFromUserAsync(useAsyncIO As Boolean, lineID As Long, newStoreID As Long, oldStoreID As Long, itemID As Long, itemName As String, oldStoreName As String, newStoreName As String) As Task
        ' Unsaved documents (FatoraID 0) always pass this guard. A saved one passes only while
        ' DocumentWait is 1; with FatoraID 12 and DocumentWait 0 the method exits.
        If DonDocumentLable.Visible OrElse (OBJ.ToDec(FatoraID.Text) > 0 AndAlso OBJ.ToDec(DocumentWait.Text) <> 1) Then Exit Function

        Dim FatoraIDValue As Long = OBJ.ToDec(FatoraID.Text)
        Dim DocumentTypeValue As Long = DocumentType_Sheet
        ' The quantity comes from the focused row, so that row is expected to be the line being
        ' edited. A negative quantity skips both stock checks.
        Dim ItemCount = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colKmia))
        ' This one text serves as the history comment for both the two-trip path and the direct
        ' path.
        Dim HistoryComment As String = "تعديل مخزن الصنف: [ " & itemID & " - " & itemName & " ]  في [ " &
                                       LblTitel.Text & " ] رقم: [ " & FatoraIDValue & " ]  من: [ " & oldStoreName &
                                       " ] إلى: [ " & newStoreName & " ]  عند الساعة: " & Now & " "

        Dim UpdateStoreCmd = "UPDATE TblFatoraHaraka SET StoreID=" & newStoreID & " WHERE IDNumber=" & lineID &
                             " AND FatoraID=" & OBJ.ToDec(FatoraID.Text) & " AND DocumentType=" & DocumentType_Sheet &
                             " AND ISNULL(IsEntajRow,0)<>1"

        If (FormType_Number = 1 OrElse FormType_Number = 4 OrElse FormType_Number = 15) AndAlso
           Sheet_SkipCheackItemMelsavel = 0 AndAlso ItemCount >= 0 Then
            ' The destination store is passed, so availability is judged where the line is moving
            ' to, not where it is now.
            If Not Await CheackItemMelsavelInStoreAsync(useAsyncIO, itemID, ItemCount, Nothing, newStoreID) Then
                ' Users flagged 0 for UserSkipItemMelsavel are blocked outright. Other users, or a
                ' missing UserDr, may confirm and continue.
                If Not IsNothing(UserDr) AndAlso OBJ.ToDec(UserDr("UserSkipItemMelsavel")) = 0 Then
                    XtraMessageBox.Show("لا يـوجد رصـيد كـافي لـهذا الصنــف في المخـزن",
                                               "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Function
                ElseIf XtraMessageBox.Show("تـحذير نـفـاذ الكميـة, هـل تريد الإستمرار ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then
                    Exit Function
                End If
            End If
        End If

        ' This branch repeats the stock check and then hands the whole change to
        ' SetManufacturingBatchRawStoreAsync. It does not reach the TblFatoraHaraka update or the
        ' history and refresh steps below.
        If FormType_Number = 14 AndAlso IsManufacturingBatchUiActive Then
            If Sheet_SkipCheackItemMelsavel = 0 AndAlso ItemCount >= 0 Then
                If Not Await CheackItemMelsavelInStoreAsync(useAsyncIO, itemID, ItemCount, Nothing, newStoreID) Then
                    If Not IsNothing(UserDr) AndAlso OBJ.ToDec(UserDr("UserSkipItemMelsavel")) = 0 Then
                        XtraMessageBox.Show("لا يـوجد رصـيد كـافي لـهذا الصنــف في المخـزن",
                                               "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Function
                    ElseIf XtraMessageBox.Show("تـحذير نـفـاذ الكميـة, هـل تريد الإستمرار ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then
                        Exit Function
                    End If
                End If
            End If
            Await SetManufacturingBatchRawStoreAsync(lineID, newStoreID, itemID, itemName, oldStoreName, newStoreName)
            Exit Function
        ElseIf TwoTripItemEntryEligible(useAsyncIO) Then
            ' The history entry is captured rather than written, so it is recorded together with
            ' the deferred update.
            Dim hist As VelratoUserHistoryBatchEntry = TelvaBexModule.CaptureUserHistoryEntry(CLng(DocumentType_Sheet), FatoraIDValue, "تعديل مخزن صنف", HistoryComment)
            Dim editStoreErr As String = Await TryBeginTwoTripQuantityAsync(lineID, New List(Of String) From {UpdateStoreCmd}, hist, True)
            ' Nothing means the two-trip path was not taken, and control falls through to the
            ' direct update. An empty string means it started, and any other text is an error
            ' message.
            If editStoreErr IsNot Nothing Then
                If editStoreErr <> "" Then
                    FrmVelratoErrorDetails.ShowFailure("لم يُعدَّل مخزن الصنف: " & editStoreErr, New InvalidOperationException(editStoreErr), "FrmFatora.UpdateGridLineStoreFromUserAsync", Me, editStoreErr, "")
                    Exit Function
                End If
                Try
                    ClearItemDetails(False)
                    If Not ApplyTwoTripSingleRowDisplay(_twoTripEntry, lineID) Then
                        Await FinishTwoTripItemEntryAsync()
                        Exit Function
                    End If
                    Await EditTblFatoraCoreAsync(useAsyncIO, 1, True)
                    If _twoTripEntry IsNot Nothing OrElse _twoTripNeedsGridReload Then
                        Await FinishTwoTripItemEntryAsync()
                    End If
                Finally
                    ' This runs on every exit from the Try, including the early exit after a
                    ' failed single-row display.
                    FinishTwoTripItemEntryNow()
                End Try
                Exit Function
            End If
        End If

        Try
            ' The update runs on the thread pool. Its exceptions surface through the Await and are
            ' reported by the Catch below.
            Await Task.Run(Async Function()
                                   Await ExceuteOnlyAsync(cmd:="UPDATE TblFatoraHaraka SET StoreID=" & newStoreID & " WHERE IDNumber=" & lineID &
                                                              " AND FatoraID=" & FatoraIDValue & " AND DocumentType=" & DocumentTypeValue &
                                                              " AND ISNULL(IsEntajRow,0)<>1",
                                                          IsDocumentLine:=True, IDNumber:=lineID, FatoraID:=FatoraIDValue)
                               End Function)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("لم يُعدَّل مخزن الصنف: " & ex.GetBaseException.Message, ex, "FrmFatora.UpdateGridLineStoreFromUserAsync", Me, ex.GetBaseException.Message, "")
            Exit Function
        End Try

        ' History is written only after the update has succeeded.
        SetUserHistory(CLng(DocumentType_Sheet), FatoraIDValue, "تعديل مخزن صنف", HistoryComment)
        ClearItemDetails(False)
        ' Only the edited line is reloaded, and the document totals are then recalculated.
        FillGrid("", lineID, False, FatoraGridRefreshMode.SingleRow)
        Await EditTblFatoraCoreAsync(useAsyncIO, 1, True)

    End Function

End Class
