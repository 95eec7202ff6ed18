' This form records one technician daily wage: technician, work date, day count, day rate, note
' and classification level. It shows day count times day rate as a live total and passes a copy of
' the entry to a save delegate set by the caller. Configure must run first, because it sets
' authorization and captures the session scope that saving checks again. While a save is awaited,
' a busy flag blocks edits, lookups, closing and a second save. On success the confirmed result is
' exposed through SavedResult and the dialog closes with OK.
Imports DevExpress.XtraEditors

Public Class FrmMarbleDailyWage
    Private _catalog As New VelratoMarbleCatalog()
    Private _authorized As Boolean
    Private _scope As String
    Private _busy As Boolean
    Private _lookupOpen As Boolean
    ''' <summary>
    ''' The draft lives as long as the form, and its SourceID is never assigned here. Every retry
    ''' therefore sends the same SourceID, which the failure message relies on when it promises no
    ''' duplicate posting.
    ''' </summary>
    Private _draft As New SilaMarbleDailyWageDraft()
    ''' <summary>
    ''' This token is passed to each save call. It is cancelled in FormClosing and disposed in
    ''' FormClosed, in that order.
    ''' </summary>
    Private _lifetime As New Threading.CancellationTokenSource()
    Private _savedResult As SilaMarbleAccrualResult
    ''' <summary>
    ''' This flag ensures the classification binding is attached only once, even if Configure is
    ''' called again.
    ''' </summary>
    Private _classificationAttached As Boolean

    Public Property SaveDailyWageAsync As Func(Of SilaMarbleDailyWageDraft, Threading.CancellationToken, Threading.Tasks.Task(Of SilaMarbleAccrualResult))
    Public Property ReportError As Action(Of Exception)
    Public ReadOnly Property SavedResult As SilaMarbleAccrualResult
        Get
            Return _savedResult
        End Get
    End Property

    ''' <summary>
    ''' The day rate starts at 0, so the save check refuses the entry until the user types a
    ''' positive rate.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        WorkDate.DateTime = Date.Today
        DayCount.Text = "1"
        DayRate.Text = "0"
    End Sub

    ''' <summary>
    ''' A Nothing catalog is replaced by an empty one. The scope captured here is compared again at
    ''' save time. A technician is preselected only when a catalog rate has exactly the given ID;
    ''' otherwise the worker fields keep their content.
    ''' </summary>
    Public Sub Configure(catalog As VelratoMarbleCatalog, authorized As Boolean, Optional technicianTreeID As Long = 0L)
        _catalog = If(catalog, New VelratoMarbleCatalog())
        _authorized = authorized
        _scope = VelratoWorkspaceAuthorizationService.CurrentScopeIdentity()
        BtnSave.Visible = authorized
        GroupData.Enabled = authorized

        If Not _classificationAttached Then
            _classificationAttached = True
            ' The lambda reads _authorized and _busy each time it runs, so its blocking message
            ' follows the current state rather than the state at attach time.
            VelratoDocumentClassificationBinding.Attach(
                Me,
                ClassificationEditor,
                Function() New VelratoDocumentClassificationIdentity("journal", 0L, 0L),
                Function() If(Not _authorized OrElse _busy, "لا يمكن تغيير درجة السرية الآن.", ""),
                Nothing,
                WageNote)
        End If

        Dim technician = _catalog.TechnicianRates.FirstOrDefault(Function(x) x.TechnicianTreeID = technicianTreeID)
        If technician IsNot Nothing Then
            WorkerID.Text = technician.TechnicianTreeID.ToString(Globalization.CultureInfo.InvariantCulture)
            WorkerName.Text = technician.TechnicianName
        End If

        RefreshTotal()
    End Sub

    Private Sub WorkerButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) _
        Handles WorkerName.ButtonClick
        ' The Delete button clears both the ID and the name; any other editor button opens the
        ' lookup.
        If e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Delete Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            WorkerID.Text = ""
            WorkerName.Text = ""
            Return
        End If
        ChooseWorker()
    End Sub

    ''' <summary>
    ''' Lookup candidates are the distinct positive technician IDs in the catalog. For example,
    ''' rates with IDs 12, 12, 0 and 7 give roots {12, 7} and the condition " WHERE a.TreeID IN
    ''' (12,7)". Invariant culture keeps group separators out of the SQL text.
    ''' </summary>
    Private Sub ChooseWorker()
        If _busy OrElse _lookupOpen OrElse Not _authorized Then Return
        Dim roots = _catalog.TechnicianRates.
            Select(Function(x) x.TechnicianTreeID).
            Where(Function(x) x > 0).
            Distinct().ToArray()
        If roots.Length = 0 Then
            XtraMessageBox.Show(Me, "عرّف الفني في مصنعيات الرخام أولًا.", "يومية الفني",
                                Windows.Forms.MessageBoxButtons.OK,
                                Windows.Forms.MessageBoxIcon.Information)
            Return
        End If

        ' This flag blocks reentry from the keyboard handlers while the dialog is open. Finally
        ' resets it even on the early Return or an exception.
        _lookupOpen = True
        Try
            Using frm As New FrmSearchTree()
                frm.AllowedAccountRoots = roots
                frm.RequireLeafAccount = True
                frm.SQLConditional = " WHERE a.TreeID IN (" &
                    String.Join(",", roots.Select(Function(x) x.ToString(Globalization.CultureInfo.InvariantCulture))) & ")"
                frm.PrepareForDialog(Nothing)
                frm.ShowDialog(Me)
                ' A pick is ignored unless it is non-zero and one of the allowed roots, so the
                ' worker fields keep their old values.
                If frm.TreeID = 0 OrElse Not roots.Contains(frm.TreeID) Then Return
                WorkerID.Text = frm.TreeID.ToString(Globalization.CultureInfo.InvariantCulture)
                WorkerName.Text = frm.TreeName
            End Using
        Finally
            _lookupOpen = False
        End Try
    End Sub

    ''' <summary>
    ''' Delete and Backspace clear both worker fields. Up, Down, or Enter on an empty name open the
    ''' lookup, which checks authorization itself. Setting Handled stops the editor's default
    ''' handling of these keys.
    ''' </summary>
    Private Sub WorkerKeys(sender As Object, e As Windows.Forms.KeyEventArgs) _
        Handles WorkerName.KeyDown
        If _busy Then Return
        If e.KeyCode = Windows.Forms.Keys.Delete OrElse e.KeyCode = Windows.Forms.Keys.Back Then
            WorkerID.Text = ""
            WorkerName.Text = ""
            e.Handled = True
        ElseIf e.KeyCode = Windows.Forms.Keys.Up OrElse e.KeyCode = Windows.Forms.Keys.Down OrElse
               (e.KeyCode = Windows.Forms.Keys.Enter AndAlso WorkerName.Text = "") Then
            ChooseWorker()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' For example, 2.5 days at 40 per day gives "100.000". The "n3" format uses the current
    ''' culture's separators.
    ''' </summary>
    Private Sub RefreshTotal()
        TotalAmount.Text = CDec(TelvaBexModule.OBJ.ToDec(DayCount.Text, Nothing) *
                                TelvaBexModule.OBJ.ToDec(DayRate.Text, Nothing)).ToString("n3")
    End Sub

    Private Sub NumbersChanged(sender As Object, e As EventArgs) Handles DayCount.EditValueChanged, DayRate.EditValueChanged
        RefreshTotal()
    End Sub

    Private Sub NumericKeyPress(sender As Object, e As Windows.Forms.KeyPressEventArgs) _
        Handles DayCount.KeyPress, DayRate.KeyPress
        TelvaBexModule.OBJ.AllowDicemal(sender, e, 3)
    End Sub

    Private Sub CloseFromEsc()
        If _busy Then Return
        Close()
    End Sub

    ''' <summary>
    ''' Closing is refused while a save is awaited. Otherwise the lifetime token is cancelled before
    ''' the form goes away.
    ''' </summary>
    Private Sub ClosingGuard(sender As Object, e As Windows.Forms.FormClosingEventArgs) _
        Handles Me.FormClosing
        If _busy Then
            e.Cancel = True
            Return
        End If
        _lifetime.Cancel()
    End Sub

    Private Sub ClosedCleanup(sender As Object, e As Windows.Forms.FormClosedEventArgs) _
        Handles Me.FormClosed
        _lifetime.Dispose()
    End Sub

    ''' <summary>
    ''' Esc with no modifiers closes only when VelratoEscClose.ShouldClose agrees. Ctrl+Enter runs
    ''' the same path as the Save button.
    ''' </summary>
    Private Sub FormKeys(sender As Object, e As Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If _busy OrElse _lookupOpen Then Return
        If e.KeyCode = Windows.Forms.Keys.Escape AndAlso e.Modifiers = Windows.Forms.Keys.None AndAlso
           VelratoEscClose.ShouldClose(Me) Then
            CloseFromEsc()
            e.Handled = True
        ElseIf e.Control AndAlso e.KeyCode = Windows.Forms.Keys.Enter Then
            SaveClick(sender, EventArgs.Empty)
            e.Handled = True
        End If
    End Sub

    Private Async Sub SaveClick(sender As Object, e As EventArgs) Handles BtnSave.Click
        If _busy OrElse Not _authorized OrElse SaveDailyWageAsync Is Nothing Then Return
        ' If the company or session permissions changed since Configure, nothing is saved and the
        ' user must reopen the form.
        If _scope <> VelratoWorkspaceAuthorizationService.CurrentScopeIdentity() Then
            XtraMessageBox.Show(Me, "تغيّرت الشركة أو صلاحيات الجلسة. افتح اليومية من جديد.", "يومية الفني",
                                Windows.Forms.MessageBoxButtons.OK,
                                Windows.Forms.MessageBoxIcon.Information)
            Return
        End If

        ' CLng rounds the parsed decimal to a whole ID. The check below rejects zero or negative
        ' IDs, counts and rates, and a missing date.
        Dim technicianID = CLng(TelvaBexModule.OBJ.ToDec(WorkerID.Text, Nothing))
        Dim count = TelvaBexModule.OBJ.ToDec(DayCount.Text, Nothing)
        Dim rate = TelvaBexModule.OBJ.ToDec(DayRate.Text, Nothing)
        If technicianID <= 0 OrElse count <= 0D OrElse rate <= 0D OrElse WorkDate.EditValue Is Nothing Then
            XtraMessageBox.Show(Me, "اختر الفني والتاريخ وأدخل عدد الأيام وأجر اليوم بقيم موجبة.", "يومية الفني",
                                Windows.Forms.MessageBoxButtons.OK,
                                Windows.Forms.MessageBoxIcon.Information)
            Return
        End If

        _draft.TechnicianTreeID = technicianID
        _draft.TechnicianName = WorkerName.Text
        _draft.WorkDate = WorkDate.DateTime.Date
        _draft.DayCount = count
        _draft.DayRate = rate
        _draft.Note = WageNote.Text.Trim()
        ' The value is -1 when classification labels are off; otherwise it is the editor's level
        ' as a byte.
        _draft.DocumentClassification = If(SilaDocumentClassification.LabelEnabled(), CByte(ClassificationEditor.Level), -1)
        ' The payload is a separate copy, so the delegate's object is never touched by later
        ' changes to _draft.
        Dim payload = New SilaMarbleDailyWageDraft() With {
            .SourceID = _draft.SourceID,
            .TechnicianTreeID = _draft.TechnicianTreeID,
            .TechnicianName = _draft.TechnicianName,
            .WorkDate = _draft.WorkDate,
            .DayCount = _draft.DayCount,
            .DayRate = _draft.DayRate,
            .Note = _draft.Note,
            .DocumentClassification = _draft.DocumentClassification
        }

        _busy = True
        GroupData.Enabled = False
        BtnSave.Enabled = False
        Dim operation = SaveStatus.BeginOperation()
        Try
            Dim saved = Await SaveDailyWageAsync.Invoke(payload, _lifetime.Token)
            ' A missing result or a QaidID of zero or less is turned into an exception, so it
            ' reaches the generic handler and the retry message.
            If saved Is Nothing OrElse saved.QaidID <= 0 Then
                Throw New InvalidOperationException("لم تصل هوية القيد المؤكد لليومية.")
            End If
            ' If the form was disposed or the scope changed during the await, the result is
            ' dropped; Finally still clears the busy state.
            If IsDisposed OrElse Disposing OrElse _scope <> VelratoWorkspaceAuthorizationService.CurrentScopeIdentity() Then Return
            SaveStatus.ReportSaved(operation, "تم الحفظ")
            _savedResult = saved
            ' _busy must be False before Close, or ClosingGuard would cancel the close.
            _busy = False
            DialogResult = Windows.Forms.DialogResult.OK
            Close()
        Catch ex As OperationCanceledException
        Catch ex As Exception
            ' Cancellation is caught by the empty handler above and shows nothing. Any other
            ' failure goes to ReportError when it is set, and the user sees a retry warning if the
            ' form still exists.
            If ReportError IsNot Nothing Then ReportError.Invoke(ex)
            If Not IsDisposed AndAlso Not Disposing Then
                XtraMessageBox.Show(Me,
                                    "تعذر تأكيد حفظ اليومية. أعد المحاولة؛ يحافظ النظام على هوية العملية لمنع التكرار.",
                                    "يومية الفني",
                                    Windows.Forms.MessageBoxButtons.OK,
                                    Windows.Forms.MessageBoxIcon.Warning)
            End If
        Finally
            ' Controls are re-enabled only if the form is still alive, and only as far as
            ' authorization allows.
            _busy = False
            If Not IsDisposed AndAlso Not Disposing Then
                GroupData.Enabled = _authorized
                BtnSave.Enabled = _authorized
            End If
        End Try
    End Sub
End Class
