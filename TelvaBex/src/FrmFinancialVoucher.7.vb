' Runs the posting lifecycle of a financial voucher form: saving it as pending, approving,
' unapproving, locking, unlocking, deleting, copying, navigating, searching and creating books.
' Each command checks the form's shared flags (_busy, _loading, _ready, _dirty, _isPending,
' _isLocked, _isDeleted) and _txnId, then calls the financial transaction service and reloads the
' voucher on success. Edits are debounced through _autoSaveTimer into AutoSave. AutoSave stores a
' pending draft without approving it, and it keeps _dirty set if more edits arrive while the save
' runs. RunAction wraps server actions with the busy flag and a reload, while SaveDocument does
' its own validation and reload. Closing is blocked while busy, and the form tries one auto-save
' before warning about unsaved changes.
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Globalization
Imports System.Linq
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class FrmFinancialVoucher
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Syncs the single posting button with CurrentPostingMode. The button is hidden when the mode
    ''' is None and disabled while _busy, and it gets text, tooltip and icon per mode. Saves that
    ''' skip ApplyState call this directly.
    ''' </summary>
    Private Sub RefreshPostingAction()
        Dim mode As PostingMode = CurrentPostingMode()

        With BtnVoucherPostingAction
            .Visible = (mode <> PostingMode.None)
            .Enabled = Not _busy

            Select Case mode
                Case PostingMode.Approve
                    .Text = "اعتماد المستند"
                    ' For a new voucher (_txnId <= 0) the tooltip says it will be saved and
                    ' approved; for a stored one it says changes are saved and then approved.
                    .ToolTip = If(_txnId <= 0, "حفظ المستند واعتماده", "حفظ التعديلات واعتماد المستند") &
                               Environment.NewLine & "F10 أو Ctrl+S  |  F12: اعتماد ثم طباعة"
                    ' The approve-style icon is applied first; in Save mode the SVG is then
                    ' replaced by the save icon below, so the order of these calls matters.
                    SilaDocumentActionVisuals.ApplyIcon(BtnVoucherPostingAction, True, 32)
                Case PostingMode.Save
                    .Text = "حفظ المستند"
                    .ToolTip = "حفظ المستند معلّقًا؛ يعتمده من يملك صلاحية الاعتماد" & Environment.NewLine & "F10 أو Ctrl+S"
                    SilaDocumentActionVisuals.ApplyIcon(BtnVoucherPostingAction, True, 32)
                    ' The save icon is read once from FrmEsal's resources and cached in
                    ' _saveActionIcon, so later refreshes reuse it instead of building a resource
                    ' manager each time.
                    If _saveActionIcon Is Nothing Then
                        Dim res As New ComponentModel.ComponentResourceManager(GetType(FrmEsal))
                        _saveActionIcon = DirectCast(res.GetObject("BtnSave.ImageOptions.SvgImage"), SvgImage)
                    End If
                    BtnVoucherPostingAction.ImageOptions.SvgImage = _saveActionIcon
                    .AccessibleName = "حفظ المستند"
                Case PostingMode.Unapprove
                    .Text = "تعليق المستند"
                    ' Locked vouchers get a tooltip saying the user is asked first, then the
                    ' voucher is unlocked and unapproved; unlocked ones hint that right-click
                    ' offers locking.
                    .ToolTip = If(_isLocked,
                                  "السند مقفل: يُسأل أولًا ثم يُفتح القفل ويُعلَّق المستند",
                                  "تعليق المستند للسماح بتعديله" & Environment.NewLine & "لقفل المستند: انقر بالزر الأيمن")
                    SilaDocumentActionVisuals.ApplyIcon(BtnVoucherPostingAction, False, 32)
            End Select
        End With
    End Sub

    ''' <summary>
    ''' The mode is read again at click time rather than taken from the button text, so a state
    ''' change since the last refresh still picks the current action.
    ''' </summary>
    Private Sub PostingActionClick(sender As Object, e As EventArgs) Handles BtnVoucherPostingAction.Click
        Select Case CurrentPostingMode()
            Case PostingMode.Approve
                SaveDocument(True)
            Case PostingMode.Save
                ' Save mode checks editability here and again in SaveDocument(False). Approve
                ' skips this check because SaveDocument only enforces it when approve is False.
                If Not CanEditDocument() Then
                    StatusLabel.Text = "السند للعرض فقط في حالته الحالية؛ لم يُحفظ شيء."
                    Exit Select
                End If
                SaveDocument(False)
            Case PostingMode.Unapprove
                UnapproveDocument()
        End Select
    End Sub

    ''' <summary>F10/Ctrl+S لا يعدّل سندًا منجزًا بل يرشد للتعليق أولًا.</summary>
    Private Function SaveShortcut() As Boolean
        ' A stored, posted, non-deleted voucher with no posting action still consumes the shortcut
        ' (returns True) and explains why: either it is locked or the user lacks the unapprove
        ' right.
        If _txnId > 0 AndAlso Not _isPending AndAlso Not _isDeleted AndAlso CurrentPostingMode() = PostingMode.None Then
            StatusLabel.Text = If(_isLocked,
                "السند مقفل. انقر شارة «مقفل» أعلى الشاشة لفتحه حسب صلاحيتك.",
                "السند مرحّل؛ لا يُعدَّل قبل تعليقه، وليست لديك صلاحية إلغاء الاعتماد.")
            Return True
        End If
        ' Returning False tells the caller the key was not handled, as happens when the button is
        ' hidden or disabled (for example while _busy).
        If Not BtnVoucherPostingAction.Visible OrElse Not BtnVoucherPostingAction.Enabled Then Return False

        Select Case CurrentPostingMode()
            Case PostingMode.Approve, PostingMode.Save
                ' PerformClick goes through PostingActionClick, so the shortcut and the button
                ' share one path.
                BtnVoucherPostingAction.PerformClick()
            ' Unapprove is never triggered from the keyboard; the shortcut only explains how to
            ' unapprove or lock.
            Case PostingMode.Unapprove
                StatusLabel.Text = If(_isLocked,
                    "السند مقفل. انقر شارة «مقفل» أعلى الشاشة لفتحه حسب صلاحيتك.",
                    "السند مرحّل؛ علّقه أولًا إذا أردت تعديله، أو انقر «تعليق المستند» بالزر الأيمن واختر «قفل المستند».")
            Case Else
                Return False
        End Select
        Return True
    End Function

    ''' <summary>سبب رفض المراجعة أو القفل.</summary>
    Friend Function SaveReviewRefusal() As String
        ' Checks run in order and the first failing one is returned; an empty string means the
        ' lock/unlock toggle may proceed.
        If Not Rights.Access Then Return "ليست لديك صلاحية فتح هذا السند."
        If _busy Then Return "انتظر انتهاء العملية الحالية."
        If _txnId <= 0 Then Return "احفظ السند أولًا قبل المراجعة والقفل."
        If _isDeleted Then Return "السند محذوف، ولا يمكن تغيير مراجعته."
        If _dirty Then Return "احفظ تعديلاتك أولًا ثم راجع السند."
        ' The needed right follows the direction: unlocking a locked voucher needs Rights.Unlock,
        ' and locking an unlocked one needs Rights.Lock.
        If (If(_isLocked, Rights.Unlock, Rights.Lock)) = False Then
            Return "ليست لديك صلاحية تغيير مراجعة هذا السند."
        End If
        Return ""
    End Function

    ''' <summary>قفل السند أو فتح قفله بعد تأكيد قصير.</summary>
    Private Sub ReviewButtonClick()
        Dim refusal As String = SaveReviewRefusal()
        If refusal <> "" Then
            StatusLabel.Text = refusal
            Return
        End If

        ' The verb follows the current lock state, so the question matches what will actually
        ' happen.
        Dim verb As String = If(_isLocked, "فتح قفل", "مراجعة وقفل")
        If XtraMessageBox.Show(Me, "هل تريد " & verb & " «سند مالي» رقم " & DocumentNoEditor.Text & "؟",
                "مراجعة السند", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return

        If _isLocked Then
            ' Unlocking reuses the lock-badge click handler, which checks the unlock right again
            ' and runs Unlock through RunAction.
            UnlockCarrierClick(Nothing, EventArgs.Empty)
        Else
            LockDocument()
        End If
    End Sub

#Region "Voucher lines auto-save"

    ''' <summary>
    ''' Each qualifying change stops and restarts _autoSaveTimer, so a save only runs after edits
    ''' pause for the timer's interval. Nothing is scheduled while loading, before the form is
    ''' ready, or when nothing is dirty.
    ''' </summary>
    Private Sub ScheduleAutoSave()
        If _loading OrElse Not _ready OrElse Not _dirty Then Return
        ' A change during a running save is remembered in _autoSaveAgain. AutoSave's Finally
        ' reschedules it once the save ends, so two saves never overlap.
        If _autoSaving Then
            _autoSaveAgain = True
            Return
        End If

        _autoSaveTimer.Stop()
        _autoSaveTimer.Start()
    End Sub

    Private Sub AutoSaveTick(sender As Object, e As EventArgs) Handles _autoSaveTimer.Tick
        ' The timer is stopped before saving so it cannot fire again during a slow save.
        _autoSaveTimer.Stop()
        AutoSave()
    End Sub

    ''' <summary>
    ''' The timer is disposed with the form so no tick reaches a closed form.
    ''' </summary>
    Private Sub AutoSaveFormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        _autoSaveTimer.Stop()
        _autoSaveTimer.Dispose()
    End Sub

    ''' <summary>
    ''' Pushes any open cell edit into its row before a save without raising errors. On close, a
    ''' failed commit falls through to the unsaved-changes prompt instead of throwing.
    ''' </summary>
    Private Sub CommitEditorQuietly()
        Try
            If LinesView.ActiveEditor IsNot Nothing Then LinesView.PostEditor()
            LinesView.UpdateCurrentRow()
        Catch
        End Try
    End Sub

    ''' <summary>يحفظ سطور سند مالي تلقائيًا من دون مربع اعتماد.</summary>
    Private Function AutoSave() As Boolean
        ' The timer is stopped here as well because AutoSave is also called directly from the
        ' closing guard, not only from the tick.
        _autoSaveTimer.Stop()
        ' Nothing to save counts as success, so the closing guard proceeds without a prompt.
        If Not _dirty Then Return True
        If _autoSaving OrElse _busy OrElse _loading OrElse Not _ready OrElse IsDisposed Then Return False
        ' These refusals return False without a message, and the closing guard then asks the user.
        If Not CanEditDocument() OrElse Not Rights.EditDraft Then Return False

        Dim amountProblem As String = Me.AmountProblem()
        If amountProblem <> "" Then
            StatusLabel.Text = amountProblem
            Return False
        End If

        Dim creating As Boolean = (_txnId <= 0L)
        ' A new voucher is created only once at least one non-blank line has an account (TreeID >
        ' 0) and a nonzero amount, so an empty draft never gets a server record and number.
        Dim hasCompleteLine As Boolean = UserLines().Any(Function(r) Not IsBlankLine(r) AndAlso LongOf(r, "TreeID") > 0 AndAlso
                                                               AmountOf(r, "Amount") <> 0D)
        If creating AndAlso Not hasCompleteLine Then Return False

        If SelectedSheetId() <= 0 Then
            StatusLabel.Text = "اختر دفتر «سند مالي» ليُحفظ السند."
            Return False
        End If

        If MainAccountId() <= 0 Then
            StatusLabel.Text = "اختر الحساب الرئيسي ليُحفظ السند."
            Return False
        End If

        ' For a stored voucher in a branch database, a non-empty note from SeededNote blocks the
        ' save and is shown as the status.
        If _txnId > 0L AndAlso SilaBranchMode.IsBranchDatabase Then
            Dim seededNote As String = SilaBranchMode.SeededNote(SilaBranchHeader.FinancialVoucher,
                                                                 _txnId, SelectedSheetId())
            If seededNote <> "" Then
                StatusLabel.Text = seededNote
                Return False
            End If
        End If

        _autoSaving = True
        Dim savedSerial As Long
        Dim result As SilaFinancialTxnResult
        Try
            ' This Return sits inside the Try, so Finally still clears _autoSaving and handles any
            ' pending reschedule. A result of 0 from GetOpenShiftID(-1) is treated as no open
            ' shift.
            If SilaShiftService.IsCurrentUserShiftEmployee() AndAlso SilaShiftService.GetOpenShiftID(-1) = 0 Then
                StatusLabel.Text = "افتح الوردية ليُحفظ السند تلقائيًا."
                Return False
            End If

            ' Snapshots the change counter before saving. Edits made while the save runs bump
            ' _changeSerial, so comparing afterwards shows whether the saved draft is already
            ' stale.
            savedSerial = _changeSerial
            ' The token is created once for a new voucher and reused by later attempts until a
            ' successful creation clears it below.
            If creating AndAlso _saveToken = Guid.Empty Then _saveToken = Guid.NewGuid()
            ' approve is passed as False, so auto-save always leaves the voucher pending; the last
            ' argument tells the service whether this call creates the voucher.
            result = VelratoFinancialTxnService.Save(ConnectionString, BuildDraft(), CurrentUserNo, False, SessionBranchId,
                SilaFinancialTxnRights.ForMutation(ConnectionString, CurrentUserNo), creating)

            If Not result.Succeeded Then
                StatusLabel.Text = result.Message
                Return False
            End If

            If creating Then
                ' _loading is raised while the new id and number are written into editors, because
                ' ScheduleAutoSave returns early while _loading is set.
                _loading = True
                Try
                    _txnId = result.FinancialTxnID
                    _qaidId = result.QaidID
                    _isPending = True
                    _isLocked = False
                    _isDeleted = False
                    _saveToken = Guid.Empty
                    FinancialTxnIdEditor.Text = _txnId.ToString(CultureInfo.InvariantCulture)
                    DocumentNoEditor.Text = result.DocumentNo
                Finally
                    _loading = False
                End Try
            End If

            ' Example: the save starts with _changeSerial = 5 and a keystroke during the save
            ' makes it 6. _dirty then stays True, the function returns False, and the rescheduled
            ' save picks up the new edit.
            _dirty = (savedSerial <> _changeSerial)
            ' A new voucher changes identity and status, so the full ApplyState runs; an update
            ' only needs the posting button refreshed.
            If creating Then
                ApplyState()
            Else
                RefreshPostingAction()
            End If
            StatusLabel.Text = If(creating, "حُفظ السند رقم " & result.DocumentNo & " معلّقًا.", "حُفظ التعديل.")
            Return Not _dirty
        Catch ex As Exception
            ' Failures are logged and shown as a status message rather than a dialog, because this
            ' save runs in the background.
            VelratoFailureDiagnostics.Capture(ex, "FrmFinancialVoucher.AutoSave", "", Nothing)
            StatusLabel.Text = "لم يُحفظ السند تلقائيًا؛ اضغط حفظ المستند."
            Return False
        Finally
            _autoSaving = False
            ' This runs after _autoSaving is cleared, so ScheduleAutoSave starts the timer instead
            ' of setting the flag again.
            If _autoSaveAgain Then
                _autoSaveAgain = False
                ScheduleAutoSave()
            End If
        End Try
    End Function

#End Region

#Region "Commands"

    ''' <summary>حفظ السند، واعتماده إن طُلب.</summary>
    Friend Sub SaveDocument(approve As Boolean)
        ' _busy blocks re-entry while a save is already running.
        If _busy Then Return
        ' RefuseSeededDocument takes the form and returns True when the branch database must not
        ' change this voucher; nothing is saved then.
        If SilaBranchMode.IsBranchDatabase AndAlso
           SilaBranchMode.RefuseSeededDocument(Me, SilaBranchHeader.FinancialVoucher, _txnId, SelectedSheetId()) Then
            Return
        End If
        ' Approval may go ahead even when the document is not editable, since approving an
        ' unchanged pending voucher does not edit its lines.
        If Not approve AndAlso Not CanEditDocument() Then
            StatusLabel.Text = "السند للعرض فقط في حالته الحالية؛ لم يُحفظ شيء."
            Return
        End If
        Try
            ' If the cell editor or current row cannot be committed, the save stops without a
            ' message and leaves the user on the cell.
            If LinesView.ActiveEditor IsNot Nothing AndAlso Not LinesView.PostEditor() Then Return
            If Not LinesView.UpdateCurrentRow() Then Return
            LinesView.CloseEditor()

            If SelectedSheetId() <= 0 Then
                StatusLabel.Text = "اختر دفتر «سند مالي» أولًا."
                Return
            End If

            Dim amountProblem As String = Me.AmountProblem()
            If amountProblem <> "" Then
                ShowRefusal(amountProblem)
                Return
            End If
            ' A negative result from EnsureFinancialShift stops the save; zero or above continues.
            If SilaShiftService.EnsureFinancialShift(Me) < 0 Then
                StatusLabel.Text = "الحفظ يحتاج وردية مفتوحة؛ لم يُحفظ شيء."
                Return
            End If

            _busy = True
            Dim result As SilaFinancialTxnResult
            ' Only a stored, pending, unchanged voucher takes the approve-only call. A new or
            ' edited voucher goes through a full Save that carries the approve flag.
            If _txnId > 0 AndAlso approve AndAlso Not _dirty AndAlso _isPending Then
                ' سند معلّق لا تغيير فيه: الاعتماد وحده.
                result = VelratoFinancialTxnService.Approve(ConnectionString, SelectedSheetId(), _txnId, CurrentUserNo)
            Else
                ' جديد أو تعديل.
                If _txnId <= 0 AndAlso _saveToken = Guid.Empty Then _saveToken = Guid.NewGuid()
                result = VelratoFinancialTxnService.Save(ConnectionString, BuildDraft(), CurrentUserNo, approve,
                                                      SessionBranchId)
            End If
            ' Cleared before a refusal is shown or the voucher is reloaded; Finally clears it
            ' again for exceptions and early returns.
            _busy = False

            If Not result.Succeeded Then
                ShowRefusal(result.Message)
                Return
            End If
            ' The draft now lives on the server, so _dirty is cleared and the record is reloaded
            ' by the id the service returned, which for a new voucher is its new id.
            _dirty = False
            LoadDocument(result.FinancialTxnID)
            StatusLabel.Text = result.Message
        Catch ex As Exception
            ShowError(ex)
        Finally
            _busy = False
        End Try
    End Sub

    ''' <summary>يعلّق سندًا مرحلًا مع تأكيد خاص عندما يكون مقفولًا.</summary>
    Private Sub UnapproveDocument()
        ' The branch refusal is checked before _busy and _txnId.
        If SilaBranchMode.IsBranchDatabase AndAlso
           SilaBranchMode.RefuseSeededDocument(Me, SilaBranchHeader.FinancialVoucher, _txnId, SelectedSheetId()) Then
            Return
        End If
        If _busy OrElse _txnId <= 0 Then Return

        ' A locked voucher needs both the unlock right and an explicit confirmation before the
        ' two-step unlock-then-unapprove runs.
        If _isLocked Then
            If Not Rights.Unlock Then
                StatusLabel.Text = "السند مقفل، وليست لديك صلاحية فتح قفل «سند مالي»."
                XtraMessageBox.Show(Me,
                                    "السند مقفل. يفتحه من لديه حق فتح القفل ثم يمكن تعليقه.",
                                    Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If

            If XtraMessageBox.Show(Me, "السند مقفل. فتح القفل ثم تعليقه؟",
                                   Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                Return
            End If

            RunAction(AddressOf UnlockThenUnapprove)
            Return
        End If

        ' An unlocked voucher is unapproved in one call through RunAction, which reloads it on
        ' success.
        RunAction(Function() VelratoFinancialTxnService.Unapprove(ConnectionString, SelectedSheetId(), _txnId, CurrentUserNo))
    End Sub

    ''' <summary>فتح القفل ثم التعليق؛ يُرجَّع القفل لو فشل التعليق.</summary>
    Private Function UnlockThenUnapprove() As SilaFinancialTxnResult
        ' Sheet, id and user are captured once so all three service calls use the same values.
        Dim sheetId As Long = SelectedSheetId()
        Dim txnId As Long = _txnId
        Dim userId As Long = CurrentUserNo
        Dim result As SilaFinancialTxnResult = VelratoFinancialTxnService.Unlock(ConnectionString, sheetId, txnId, userId)
        If Not result.Succeeded Then Return result

        ' This is set only after the unlock succeeded. From here the stored state can differ from
        ' the form, so RunAction reloads the voucher even when the result fails.
        _reloadOnFailure = True
        Dim unapproved As SilaFinancialTxnResult = VelratoFinancialTxnService.Unapprove(ConnectionString, sheetId, txnId, userId)
        If unapproved.Succeeded Then Return unapproved

        ' A failed unapprove is undone by locking the voucher again. If that also fails, the
        ' message says the voucher stayed unlocked. The unapprove failure is returned either way.
        If Not VelratoFinancialTxnService.Lock(ConnectionString, sheetId, txnId, userId).Succeeded Then
            unapproved.Message = unapproved.Message & " بقي السند مفتوح القفل."
        End If
        Return unapproved
    End Function

    ''' <summary>
    ''' Locking refuses unsaved edits so the locked record matches what is on screen.
    ''' </summary>
    Private Sub LockDocument()
        If _dirty Then
            StatusLabel.Text = "احفظ تعديلاتك أولًا ثم اقفل السند."
            Return
        End If
        RunAction(Function() VelratoFinancialTxnService.Lock(ConnectionString, SelectedSheetId(), _txnId, CurrentUserNo))
    End Sub

    ''' <summary>
    ''' On load, attaches a lock menu to the posting button. The predicate offers locking only for a
    ''' stored, posted, unlocked, non-deleted voucher when the form is not busy and the user has the
    ''' lock right. The action goes through ReviewButtonClick, so its refusal checks and
    ''' confirmation apply.
    ''' </summary>
    Private Sub AttachVoucherLockMenu(sender As Object, e As EventArgs) Handles MyBase.Load
        SilaDocumentLockMenu.Attach(
            BtnVoucherPostingAction,
            Function() _txnId > 0 AndAlso Not _isPending AndAlso Not _isLocked AndAlso
                       Not _isDeleted AndAlso Not _busy AndAlso Rights.Lock,
            Sub()
                ReviewButtonClick()
            End Sub)
    End Sub

    ''' <summary>فتح قفل السند لمن يملك حق الفتح.</summary>
    Private Sub UnlockCarrierClick(sender As Object, e As EventArgs) Handles DonDocumentLable.Click
        ' Does nothing for a new or unlocked voucher.
        If _txnId > 0 AndAlso _isLocked Then
            If Not Rights.Unlock Then
                StatusLabel.Text = "السند مقفل، وليست لديك صلاحية فتح قفل «سند مالي»."
                Return
            End If
            RunAction(Function() VelratoFinancialTxnService.Unlock(ConnectionString, SelectedSheetId(), _txnId, CurrentUserNo))
        End If
    End Sub

    Private Sub DeleteClick(sender As Object, e As EventArgs) Handles BtnDelete.Click
        If _txnId <= 0 Then Return
        ' Branch databases may refuse deleting this voucher; the extra True argument sets this
        ' call apart from the save and unapprove checks.
        If SilaBranchMode.IsBranchDatabase AndAlso
           SilaBranchMode.RefuseSeededDocument(Me, SilaBranchHeader.FinancialVoucher, _txnId, SelectedSheetId(),
                                               True) Then Return
        ' The confirmation warns that the voucher's effect leaves the balances. After deletion,
        ' RunAction opens a new document if the record cannot be loaded again.
        If XtraMessageBox.Show(Me, "هل تحذف «سند مالي» رقم " & DocumentNoEditor.Text & "؟ يخرج أثره من الأرصدة.",
                               Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> DialogResult.Yes Then Return
        RunAction(Function() VelratoFinancialTxnService.Delete(ConnectionString, SelectedSheetId(), _txnId, CurrentUserNo))
    End Sub

    Private Sub ArchiveClick(sender As Object, e As EventArgs) Handles BtnArsheef.Click
        ' Archiving needs a stored voucher and a selected book; the caption carries the current
        ' document number.
        If _txnId > 0 AndAlso SelectedSheetId() > 0 Then
            SilaArchiveLauncher.Open(Me, SelectedSheetId(), _txnId, "سند مالي", "", False,
                                      "إضـافـة مـسـتند | سند مالي رقم : " & DocumentNoEditor.Text)
        End If
    End Sub

#End Region

#Region "Copy voucher"

    ''' <summary>ينسخ سطور السند الظاهر إلى سند جديد بتاريخ اليوم؛ يحفظه المستخدم لاحقًا.</summary>
    Private Sub CopyVoucherClick(sender As Object, e As EventArgs) Handles BtnCopyVoucher.Click
        ' ConfirmDiscard is evaluated last, so the user is only asked after all the cheaper
        ' conditions pass.
        If _busy OrElse _txnId <= 0 OrElse SelectedSheetId() <= 0 OrElse Not Rights.Create OrElse Not ConfirmDiscard() Then Return

        ' التعديلات على السند الظاهر تُثبّت قبل أخذ السطور لا أن تُتجاهَل بصمت.
        If LinesView.ActiveEditor IsNot Nothing AndAlso Not LinesView.PostEditor() Then Return
        If Not LinesView.UpdateCurrentRow() Then Return
        LinesView.CloseEditor()

        ' The number is captured before its editor is cleared, for the status message.
        Dim copiedFrom As String = DocumentNoEditor.Text
        ' Under _loading, the screen becomes an unsaved copy. Lines and main account stay, while
        ' id, number, status flags, save token and reminder fields are cleared and the date
        ' becomes today.
        _loading = True
        Try
            _txnId = 0
            _qaidId = 0
            _isPending = True
            _isLocked = False
            _isDeleted = False
            _saveToken = Guid.Empty
            FinancialTxnIdEditor.Text = ""
            DocumentNoEditor.Text = ""
            DateEditor.EditValue = Date.Today
            ReminderDate.EditValue = Nothing
            ReminderTime.EditValue = Nothing
            ReminderNote.EditValue = ""
        Finally
            _loading = False
        End Try

        ' Marked dirty so the copy counts as unsaved edits for ScheduleAutoSave and the closing
        ' guard.
        _dirty = True
        ApplyState()
        StatusLabel.Text = "سند جديد مماثل للسند رقم " & copiedFrom & ": راجع التاريخ والمبالغ ثم " & SaveActionWord() & "."
        NoticeOtherBranchBook()
        ' Movements belong to the source voucher, so their grid is emptied.
        MovementsGrid.DataSource = Nothing
    End Sub

#End Region

    ''' <summary>ينفذ عملية على السند الظاهر ثم يعيد تحميله.</summary>
    Private Sub RunAction(action As Func(Of SilaFinancialTxnResult))
        ' Needs a stored voucher. _reloadOnFailure is reset for each action, so only actions that
        ' set it, such as UnlockThenUnapprove, get a reload after a failure.
        If _busy OrElse _txnId <= 0 Then Return
        _reloadOnFailure = False
        Try
            _busy = True
            Dim result As SilaFinancialTxnResult = action.Invoke()
            _busy = False
            If Not result.Succeeded Then
                ShowRefusal(result.Message)
                If _reloadOnFailure Then
                    _reloadOnFailure = False
                    LoadDocument(_txnId)
                End If
                Return
            End If
            ' The id is copied before loading; if the voucher cannot be reloaded, for example
            ' after deletion, the form falls back to a new document.
            Dim txnId As Long = _txnId
            If Not LoadDocument(txnId) Then NewDocument()
            StatusLabel.Text = result.Message
        Catch ex As Exception
            ' Busy is cleared before the error is shown. The reload after an exception swallows
            ' its own errors, so the original error stays the one reported.
            _busy = False
            ShowError(ex)
            If _reloadOnFailure Then
                _reloadOnFailure = False
                Try
                    LoadDocument(_txnId)
                Catch
                End Try
            End If
        Finally
            _busy = False
        End Try
    End Sub

#Region "Navigation and find"

    Private Sub NavigateClick(sender As Object, e As EventArgs) Handles BtnPrevious.Click, BtnNext.Click
        ' Previous maps to -1 and Next to +1.
        Navigate(If(sender Is BtnPrevious, -1, 1))
    End Sub

    Friend Sub Navigate(direction As Integer)
        If _busy OrElse SelectedSheetId() <= 0 Then Return
        ' A new voucher has no successor. Previous still runs with _txnId 0, and per the message
        ' it shows the last voucher in the book.
        If direction = 1 AndAlso _txnId <= 0 Then
            StatusLabel.Text = "هذا سند جديد؛ لا سند بعده. «السابق» يعرض آخر سند في الدفتر."
            Return
        End If
        ' The service picks the neighbour within the selected book and session branch; zero or
        ' less means there is none.
        Dim nextId As Long = VelratoFinancialTxnService.Navigate(ConnectionString, SelectedSheetId(), _txnId, direction, SessionBranchId)
        If nextId <= 0 Then
            StatusLabel.Text = If(direction < 0, "لا يوجد سند قبل هذا في الدفتر.", "لا يوجد سند بعد هذا في الدفتر.")
            Return
        End If
        ' The discard prompt comes after a neighbour is found, so the user is not asked when there
        ' is nowhere to go.
        If ConfirmDiscard() Then LoadDocument(nextId)
    End Sub

    Private Sub SearchClick(sender As Object, e As EventArgs) Handles BtnSearch.Click
        If _busy OrElse SelectedSheetId() <= 0 OrElse Not ConfirmDiscard() Then Return

        Using frm As New FrmSearch
            Try
                ' With a session branch, the book's BranchID condition is appended to the query;
                ' otherwise every branch of the book is listed.
                Dim branchCondition As String = If(SessionBranchId > 0, VelratoBranchScope.BookCondition("BranchID").TrimEnd(), "")
                ' Returns the id as i and no, a name built from the number, a deleted marker and
                ' the note, and the date in style 23 (yyyy-mm-dd), newest first, limited to the
                ' selected book.
                frm.Query = "SELECT FinancialTxnID AS i, FinancialTxnID AS no, " &
                            "ISNULL(DocumentNo,N'') + CASE WHEN ISNULL(Del,0)=1 THEN N' — مستند محذوف — ' " &
                            "ELSE N' - ' END + ISNULL(Note,N'') AS name, " &
                            "CONVERT(nvarchar(10),DocumentDate,23) AS Col5 " &
                            "FROM dbo.TblFinancialTxn WHERE DocumentType=" & SelectedSheetId().ToString(CultureInfo.InvariantCulture) &
                            branchCondition & " ORDER BY FinancialTxnID DESC"
                frm.GridView1.Columns.ColumnByName("colName").Caption = "رقم السند والبيان"
                frm.Height = 460
                frm.Text = "بحث في دفتر «" & SelectedSheetName() & "»"
                frm.ShowDialog(Me)
                ' A ReturnedNo of 0 means nothing was chosen.
                If frm.ReturnedNo = 0 Then Return
                LoadDocument(frm.ReturnedNo)
            Catch ex As Exception
                ShowError(ex)
            End Try
        End Using
    End Sub

#End Region

#Region "Create book"

    Private Sub CreateBookClick(sender As Object, e As EventArgs) Handles BtnCreateBook.Click
        If _busy OrElse Not ConfirmDiscard() Then Return
        Try
            _busy = True
            Dim result As SilaFinancialTxnResult = Nothing
            ' Tries the default name first, then numbered names 2 through 9, and retries only when
            ' the service reports a name clash (Code "NAME"); any other failure stops at once.
            ' Example: if the default name and number 2 both exist, attempt 3 succeeds.
            Dim attempt As Integer = 1
            Do
                Dim bookName As String = If(attempt = 1, DefaultBookName, "دفتر السندات المالية " & attempt.ToString(CultureInfo.InvariantCulture))
                result = VelratoFinancialTxnService.CreateBook(ConnectionString, bookName, CurrentUserNo)
                If result.Succeeded OrElse result.Code <> "NAME" Then Exit Do
                attempt += 1
            Loop While attempt <= 9
            _busy = False
            ' After nine name clashes, or any other failure, the last refusal is shown.
            If result Is Nothing OrElse Not result.Succeeded Then
                ShowRefusal(If(result Is Nothing, "تعذر إنشاء الدفتر.", result.Message))
                Return
            End If
            ' Books are reloaded and the new one selected while _loading is set; Finally clears it
            ' as well if this step throws.
            _loading = True
            SetBooks(VelratoFinancialTxnService.LoadBooks(ConnectionString, CurrentUserNo, SessionBranchId))
            BookEditor.EditValue = result.SheetID
            _loading = False
            ' الحساب الرئيسي المختار يبقى في السند الجديد.
            Dim oldMain As Long = CLng(OBJ.ToDec(MainAccountIdEditor.Text, Nothing))
            Dim oldMainText As String = MainAccountEditor.Text
            NewDocument()
            If oldMain > 0 Then
                SetMainAccount(oldMain, oldMainText)
                _dirty = False
            End If
            StatusLabel.Text = result.Message & " اختر «الحساب الرئيسي» ثم اكتب السطور."
        Catch ex As Exception
            ShowError(ex)
        Finally
            _loading = False
            _busy = False
        End Try
    End Sub

#End Region

#Region "Form closing"

    Private Sub FormClosingGuard(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is refused outright while a server call is running.
        If _busy Then
            e.Cancel = True
            Return
        End If
        ' Only user-initiated or unspecified closes try to save; other close reasons go through
        ' without any prompt.
        If e.CloseReason = CloseReason.UserClosing OrElse e.CloseReason = CloseReason.None Then
            If _dirty Then CommitEditorQuietly()

            ' A silent auto-save is tried first. The user is asked only if it cannot save
            ' everything, and answering No keeps the form open.
            If _dirty AndAlso Not AutoSave() Then
                If XtraMessageBox.Show(Me, "في السند تعديلات لم تحفظها وستضيع عند الإغلاق. هل تغلق؟",
                       Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> DialogResult.Yes Then
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

#End Region

End Class
