' Saves or approves the open invoice asynchronously. It refuses to start while another preparation
' or item entry is pending. It waits for the background grid, expense and legacy-source tasks,
' then aborts if the connection, user, document version, id or type changed meanwhile. Approval
' also passes a slab sub-pack shortage check and an order workflow gate before FatoraDon posts.
Imports System.Threading.Tasks
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports TelvaBex.SilaCompass
Imports TelvaBex.TelvaBexModule

Partial Public Class FrmFatora
    Inherits XtraForm

    Private Async Function FatoraDonAsync(Optional Don As Boolean = False, Optional AllowPrint As Boolean = True) As Task(Of Boolean)
        ' Returns False at once instead of queuing. Which busy check applies depends on the
        ' EntryQueueCommands switch.
        If _invoicePostingPreparing OrElse (If(VelratoStartupPerformanceSwitches.EntryQueueCommands, IsItemEntryBusy, HasPendingItemEntry())) Then Return False
        SyncClassificationFromStore()
        Dim expectedConnection As String = OBJ.SQLconn.ConnectionString
        Dim expectedDocumentId As Long = CLng(OBJ.ToDec(FatoraID.Text, Nothing))
        Dim expectedDocumentType As Long = CLng(DocumentType_Sheet)
        Dim expectedUserNumber As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        Dim documentVersionAtStart As Long = _shortcutDocumentVersion
        ' Blocks reentry through the check above until Finally clears it.
        _invoicePostingPreparing = True
        Using busy = SilaBusyIndicator.Begin(Me, If(Don, "جارٍ الاعتماد…", "جارٍ الحفظ…"), 400)
        Using inputBlock As New InvoiceInputBlock(Me)
        Try
            ' The snapshot result is discarded; only the awaited completion matters here.
            Await Task.Run(Function()
                Return SilaPermissionSubject.Current().Snapshot
            End Function)
            ' All three fields are rescanned after every await, since any of them may hold an
            ' unfinished task by then. The loop ends when none is running or the form is closing.
            Do Until Me.IsDisposed OrElse Me.Disposing
                Dim activePostingTask As Task(Of Boolean) = Nothing
                For Each postingTask As Task(Of Boolean) In New Task(Of Boolean)() {_gridPresentationTask, _expenseApplicationTask, _legacySourceApplicationTask}
                    If postingTask IsNot Nothing AndAlso Not postingTask.IsCompleted Then
                        activePostingTask = postingTask
                        Exit For
                    End If
                Next
                If activePostingTask Is Nothing Then Exit Do
                Await activePostingTask
            Loop
            If Me.IsDisposed OrElse Me.Disposing _
                OrElse expectedConnection <> OBJ.SQLconn.ConnectionString _
                OrElse expectedUserNumber <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() _
                OrElse documentVersionAtStart <> _shortcutDocumentVersion _
                OrElse expectedDocumentId <> CLng(OBJ.ToDec(FatoraID.Text, Nothing)) _
                OrElse expectedDocumentType <> CLng(DocumentType_Sheet) Then Return False
            If UsesAtomicSalesPosting Then
                FillGrid("", -1, False, FatoraGridRefreshMode.Full)
                If Not Await EnsurePendingFatoraTotalsBeforeSaveAsync() Then Return False
            End If
            If Don Then
                ' The shortage check runs only when all of these hold: FormType_Number is 1,
                ' FatoraType is not index 2, the grid has slab lines, and CanSplit is false. A
                ' non-empty message blocks approval.
                If FormType_Number = 1 AndAlso FatoraType.SelectedIndex <> 2 AndAlso InvoiceGridHasSlabLines() AndAlso Not VelratoSlabSubPacks.CanSplit() Then
                    Dim slabSplitMessage = Await Task.Run(Function() VelratoSlabSubPacks.ReadShortageText(expectedConnection, expectedDocumentId, expectedDocumentType))
                    If slabSplitMessage.Length > 0 Then
                        XtraMessageBox.Show(Me, slabSplitMessage, "الحزم الفرعية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return False
                    End If
                End If
                Dim orderWfGate = Await OrderWorkflowBeforeApproveAsync()
                Select Case orderWfGate
                    Case OrderWfApproveGate.Cancel
                        Return False
                    Case OrderWfApproveGate.Hold
                        ' Hold returns the workflow's own result without calling FatoraDon.
                        Return Await OrderWorkflowHoldForVarianceAsync()
                End Select
            End If
            Dim didDon = FatoraDon(Don, AllowPrint)
            ' The after-approve hook runs only when an approval actually succeeded.
            If didDon AndAlso Don Then OrderWorkflowAfterApprove()
            Return didDon
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال الترحيل. أعد قراءة المستند للتحقق من حالته.", ex, "FrmFatora.FatoraDonAsync", Me, "", "")
            Return False
        Finally
            _invoicePostingPreparing = False
        End Try
        End Using
        End Using
    End Function

End Class
