' Decides which memo the form shows and switches between memos: an automatic reopen of the latest
' draft for the active sheet and store, a New button that starts a blank memo, a search dialog,
' and a typed memo number. Each switch to a different memo first asks before discarding unsaved
' side entries, then awaits FlushSavesAsync and stops if that returns False, and only then opens
' or reloads. Service lookups run through Task.Run, and the form is checked for disposal after
' they return, before any control is touched. SkipAutomaticDraftOpen is shared state: BtnNew sets
' it so the automatic reopen reloads rows instead of replacing the blank memo.
Imports System.Globalization
Imports System.Threading.Tasks
Imports DevExpress.Data
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraEditors.Controls
Partial Public Class FrmItemJardMemo
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Function TryOpenLatestDraftAsync() As Task

        ' When nothing is loaded yet, pick up the most recent Draft of the active store/جرد
        ' (it survives exit and reopens). Otherwise the rows are just reloaded.
        If SkipAutomaticDraftOpen Then
            Await ReloadRowsAsync()
            Return
        End If

        ' The reopen is attempted only when no session is loaded and a sheet is selected. For
        ' example, SessionID "12" or SheetID "0" only reloads the rows.
        If OBJ.ToDec(SessionID.Text, Nothing) <> 0 OrElse OBJ.ToDec(SheetID.Text, Nothing) = 0 Then
            Await ReloadRowsAsync()
            Return
        End If

        Dim activeSheet As Long = CLng(OBJ.ToDec(SheetID.Text, Nothing))
        Dim activeStore As Long = CLng(OBJ.ToDec(StoreID.Text, Nothing))
        ' The search runs off the UI thread. The form can close while it is awaited, which is why
        ' IsDisposed is checked before OpenSessionAsync or ReloadRowsAsync touch controls.
        Dim latestAsk As Long = Await Task.Run(Function()
                                                   Return SilaItemJardMemoService.FindLatestDraft(activeSheet, activeStore)
                                               End Function)
        If Me.IsDisposed Then
            Return
        End If
        ' A result of 0 or less means no draft was found, and the empty workspace is reloaded.
        If latestAsk > 0 Then
            Await OpenSessionAsync(latestAsk)
        Else
            Await ReloadRowsAsync()
        End If
    End Function

    Private Async Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click

        Try
            If Not ConfirmDiscardUnsavedSideEntry() Then
                Return
            End If
            ' The draft number is captured before the flush and the reset clear the session, so
            ' the message afterwards can still name it. It stays 0 when the open memo is not a
            ' Draft, and then no message is shown.
            Dim oldAsk As Long = 0
            If OBJ.ToDec(SessionID.Text, Nothing) <> 0 AndAlso String.Equals(CurrentSessionStatus, "Draft", StringComparison.OrdinalIgnoreCase) Then
                oldAsk = CLng(OBJ.ToDec(SessionID.Text, Nothing))
            End If
            ' If saving fails, the method returns before the flag is set or anything is reset, so
            ' the current memo stays on screen.
            If Not Await FlushSavesAsync() Then
                Return
            End If
            ' A fresh memo must not be replaced by the automatic latest-draft reopen.
            SkipAutomaticDraftOpen = True
            NewWorkspacePreviousSessionID = 0
            ResetWorkspace()
            KeepStoreAndCostOrDefaults()
            UpdateFormState()
            Await ReloadRowsAsync()
            ' A fresh blank memo is new; the old draft remains saved and can be opened later.

            If oldAsk <> 0 Then
                SetStatus("المسودة رقم " & oldAsk.ToString(CultureInfo.CurrentCulture) & " محفوظة؛ هذه مذكرة جديدة.")
            End If
            ' Focus goes back to the barcode box so entry can start on the blank memo right away.
            Txt_Barcode.Select()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                                                        ex,
                                                        "FrmItemJardMemo.BtnNew_Click",
                                                        Me,
                                                        ex.Message,
                                                        MessageBoxIcon.Error,
                                                        "")
        End Try
    End Sub

    Private Async Sub OpenSessionSearch()

        Try
            ' Without an active sheet the dialog is never opened.
            If OBJ.ToDec(SheetID.Text, Nothing) = 0 Then
                Return
            End If

            Dim selectedSessionID As Long = 0
            Using searchDialog As New FrmItemJardMemoSearch()
                searchDialog.SheetID = CLng(OBJ.ToDec(SheetID.Text, Nothing))
                searchDialog.StoreID = CLng(OBJ.ToDec(StoreID.Text, Nothing))
                searchDialog.SheetName = SheetName.Text.Trim()
                ' A store ID of 0 shows the label "all stores" in the dialog instead of a store
                ' name.
                searchDialog.StoreName = If(OBJ.ToDec(StoreID.Text, Nothing) = 0, "كل المخازن", StoreName.Text.Trim())
                ' Cancelling or returning a non-positive ID leaves the current memo untouched. The
                ' Using block still disposes the dialog on this Return.
                If searchDialog.ShowDialog(Me) <> DialogResult.OK OrElse searchDialog.SelectedSessionID <= 0 Then
                    Return
                End If
                selectedSessionID = searchDialog.SelectedSessionID
            End Using

            ' Picking the memo that is already open only saves and reloads it;
            ' a different memo confirms before unsaved side entries are discarded.
            If selectedSessionID = OBJ.ToDec(SessionID.Text, Nothing) Then
                Await FlushSavesAsync()
                Await ReloadRowsAsync()
            Else
                If Not ConfirmDiscardUnsavedSideEntry() Then
                    Return
                End If
                If Not Await FlushSavesAsync() Then
                    Return
                End If
                Await OpenSessionAsync(selectedSessionID)
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                                                        ex,
                                                        "FrmItemJardMemo.OpenSessionSearch",
                                                        Me,
                                                        ex.Message,
                                                        MessageBoxIcon.Error,
                                                        "")
        End Try
    End Sub

    Private Async Sub OpenTypedSession(typedNo As Long)

        Try
            ' The typed number is compared with the number currently displayed, not with
            ' SessionID.
            Dim shownNo As Long = CLng(OBJ.ToDec(_sessionShownText, Nothing))
            Dim activeSheet As Long = CLng(OBJ.ToDec(SheetID.Text, Nothing))
            ' Typing the number of the memo already shown is a no-op: no
            ' prompt.
            If typedNo = shownNo OrElse activeSheet = 0 Then
                Return
            End If
            If typedNo <= 0 Then
                SetStatus("اكتب رقم المذكرة.")
                Return
            End If
            ' The typed number is looked up only within the active sheet. The returned value, not
            ' the typed number, is what OpenSessionAsync receives.
            Dim foundRow As Long = Await Task.Run(Function() SilaItemJardMemoService.FindSessionInBookForScreen(activeSheet, typedNo))
            If Me.IsDisposed Then
                Return
            End If
            If foundRow <= 0 Then
                SetStatus("لا توجد مذكرة بهذا الرقم في هذا الدفتر.")
                Return
            End If
            ' Switching to another memo confirms before discarding unsaved side entries
            ' (cancel = stay here untouched).
            If Not ConfirmDiscardUnsavedSideEntry() Then
                Return
            End If
            If Not Await FlushSavesAsync() Then
                Return
            End If
            Await OpenSessionAsync(foundRow)
        Catch ex As Exception
            ' Disposed mid-await: stand down, nothing left to surface to.
            If Me.IsDisposed Then
                Return
            End If
            ' Unlike the other handlers, failures here appear only as status text, with a
            ' shortened reason, and no error dialog.
            SetStatus("تعذر فتح المذكرة: " & ShortReason(ex))
        End Try
    End Sub

End Class
