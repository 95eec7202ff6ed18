' Adds spreadsheet export, store-order handling and private helper types to the invoice form. The
' export button appears only for a saved document (positive FatoraID) when the user has the export
' access. A click then picks a path, calls VelratoDocumentExchange.ExportInvoice, logs the action
' and offers to open the folder. The store-order code checks VelratoStoreAvailability first, then
' looks the invoice up in sila_store.Inbox by FatoraID and DocumentType_Sheet to read its status,
' approve it or cancel it. The nested types cover resuming on the UI thread, passing valuation
' progress from a worker to a window, application-wide message filters, and small layout and
' read-state holders.
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Uses the form as the dialog owner when owner is Nothing. Only a Yes answer opens Explorer.
    ''' </summary>
    Private Sub ReportSilaExport(path As String, owner As IWin32Window)
        If XtraMessageBox.Show(If(owner, Me), "حُفظ الملف:" & vbCrLf & path & vbCrLf & vbCrLf &
                               "انقله إلى منظومة سيلا الأخرى، ثم افتح المستند هناك واضغط «لصق من إكسل» واختر الملف." & vbCrLf &
                               "هل تفتح مجلد الملف؟",
                               "تصدير إلى سيلا", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
            ' The "/select," switch with the quoted path opens the containing folder with the file
            ' highlighted. The quotes keep a path with spaces or commas as one argument.
            Process.Start("explorer.exe", "/select,""" & path & """")
        End If
    End Sub

    ''' <summary>
    ''' Hides the button first, so an ID that becomes blank, non-numeric or zero hides it again. It
    ''' is shown only when the ID is above zero and FormAccess allows the export.
    ''' </summary>
    Private Sub SilaExportVisibility(sender As Object, e As EventArgs) Handles FatoraID.TextChanged
        BtnExportSila.Visible = False
        If OBJ.ToDec(FatoraID.Text, Nothing) > 0 AndAlso GlobalVariables.FormAccess("ملفات الإكسيل", False) Then BtnExportSila.Visible = True
    End Sub

    Private Sub BtnExportSila_Click(sender As Object, e As EventArgs) Handles BtnExportSila.Click
        ' Checks the ID and the access again at click time. Nothing runs if either no longer
        ' holds.
        If Not OBJ.ToDec(FatoraID.Text, Nothing) <= 0 AndAlso GlobalVariables.FormAccess("ملفات الإكسيل", False) Then
            ' The suggested name is the title label plus DocumentNo, or FatoraID when DocumentNo
            ' is blank. A Nothing path ends the click without exporting.
            Dim path = ChooseSilaExportPath(LblTitel.Text & " " & (If(DocumentNo.Text.Trim <> "", DocumentNo.Text.Trim, FatoraID.Text.Trim)), TryCast(sender, IWin32Window))
            If path IsNot Nothing Then
                Try
                    ' The path returned by ExportInvoice replaces the chosen one. That returned
                    ' path is what gets logged and shown to the user.
                    path = VelratoDocumentExchange.ExportInvoice(OBJ.SQLconn.ConnectionString, CLng(OBJ.ToDec(FatoraID.Text, Nothing)), CLng(OBJ.ToDec(DocumentType_Sheet, Nothing)), path)
                    ' The history entry is written only after ExportInvoice returns without
                    ' throwing.
                    SetUserHistory(0, 0, "تصدير إلى سيلا", "تصدير [ " & LblTitel.Text & " " & (If(DocumentNo.Text.Trim <> "", DocumentNo.Text.Trim, FatoraID.Text.Trim)) & " ] إلى ملف إكسل عند الساعة: " & Now)
                    ReportSilaExport(path, TryCast(sender, IWin32Window))
                Catch ex As InvalidOperationException
                    ' An InvalidOperationException shows just its own message as a warning. Any
                    ' other exception goes to the detailed error dialog below.
                    XtraMessageBox.Show(ex.Message, "تصدير إلى سيلا", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Catch ex As Exception
                    FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر تصدير المستند إلى إكسل.", ex, "FrmFatora.BtnExportSila_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Long.TryParse with default styles accepts only integer text. So unlike OBJ.ToDec, text such
    ''' as "12.0" raises nothing, and neither does zero or a negative ID.
    ''' </summary>
    Private Sub NotifyCrmHeaderSaved()
        Dim invoice As Long
        If Long.TryParse(FatoraID.Text, invoice) AndAlso invoice > 0 Then
            RaiseEvent CrmHeaderSaved(CInt(DocumentType_Sheet), invoice)
        End If
    End Sub


    ''' <summary>
    ''' Returns Nothing when the store is unavailable, without opening a connection.
    ''' </summary>
    Private Function ReadStoreOrderStatus() As String
        If Not VelratoStoreAvailability.IsAvailable Then Return Nothing
        Dim invoice = CLng(OBJ.ToDec(FatoraID.Text, Nothing))
        Return ReadStoreOrderStatusFor(invoice, DocumentType_Sheet, SilaStoreDesktop.Repository)
    End Function
    ''' <summary>
    ''' Matches the invoice either as the preliminary or as the sales document of the same sheet.
    ''' TryCast turns any non-String scalar, such as DBNull, into Nothing, as does an unready
    ''' repository.
    ''' </summary>
    Private Function ReadStoreOrderStatusFor(invoice As Long, sheet As Object, repo As VelratoStoreRepository) As String

        Using conn = repo.Open()
            If Not VelratoStoreRepository.Ready(conn) Then Return Nothing
            Return TryCast(VelratoStoreRepository.Scalar(conn, Nothing,
                "SELECT Status FROM sila_store.Inbox WHERE (PreliminaryID=@f AND PreliminarySheetID=@s) OR (SalesID=@f AND SalesSheetID=@s)",
                "@f", invoice, "@s", sheet), String)
        End Using
    End Function

    Private Sub StoreOrdersShown(sender As Object, e As EventArgs) Handles Me.Shown
        BtnStoreOrders.Visible = False ' يبدأ محجوبا ولا يُكشف إلا بالصلاحية
        ' Asks for the permission only for documents that StoreOrdersApplyToThisDocument accepts.
        ' The Can call runs inside TryAction, so a failure there leaves the button hidden.
        If VelratoStoreAvailability.IsAvailable AndAlso StoreOrdersApplyToThisDocument() Then
            SilaStoreDesktop.TryAction(
             Sub()
                 BtnStoreOrders.Visible = SilaStoreDesktop.Repository.Can("ChStoreOrders")
             End Sub)
        End If
    End Sub

    ''' <summary>
    ''' Takes the type from FormType_Number and falls back to TblSheet.DocumentType only when that
    ''' is 0 and a sheet is set. Example: FormType_Number blank gives 0; DocumentType_Sheet 7
    ''' queries SheetID=7; a result of 5 returns True.
    ''' </summary>
    Private Function StoreOrdersApplyToThisDocument() As Boolean
        Dim sheetType = CInt(OBJ.ToDec(FormType_Number, Nothing))
        ' InvariantCulture keeps the number text in the concatenated SQL independent of the user's
        ' culture settings.
        If sheetType = 0 AndAlso CLng(OBJ.ToDec(DocumentType_Sheet, Nothing)) > 0 Then sheetType = CInt(OBJ.ToDec(OBJ.GetValue("SELECT DocumentType FROM TblSheet WHERE SheetID=" & CLng(OBJ.ToDec(DocumentType_Sheet, Nothing)).ToString(CultureInfo.InvariantCulture), "DocumentType"), Nothing))
        Return sheetType = 1 OrElse sheetType = 5
    End Function

    ''' <summary>
    ''' Checks availability and permission again at click time. If the permission is gone, the
    ''' button is hidden and the orders window is not opened.
    ''' </summary>
    Private Sub StoreOrdersClick(sender As Object, e As EventArgs) Handles BtnStoreOrders.Click
        If Not VelratoStoreAvailability.IsAvailable Then Return
        SilaStoreDesktop.TryAction(
          Sub()
              Dim repo = SilaStoreDesktop.Repository
              If Not repo.Can("ChStoreOrders") Then
                  BtnStoreOrders.Visible = False
                  Return
              End If
              SilaStoreDesktop.Orders(Me, repo)
          End Sub)
    End Sub


    ''' <summary>
    ''' Unlike ReadStoreOrderStatusFor, this matches only the preliminary columns, so a row linked
    ''' through SalesID yields no request. It returns Nothing when the store is unavailable, the
    ''' repository is not ready or no value comes back.
    ''' </summary>
    Private Function StoreRequest() As Guid?
        If Not VelratoStoreAvailability.IsAvailable Then Return Nothing
        Using conn = SilaStoreDesktop.Repository.Open()
            If Not VelratoStoreRepository.Ready(conn) Then Return Nothing
            Dim value = VelratoStoreRepository.Scalar(conn, Nothing,
             "SELECT RequestID FROM sila_store.Inbox WHERE PreliminaryID=@f AND PreliminarySheetID=@s",
             "@f", CLng(OBJ.ToDec(FatoraID.Text, Nothing)), "@s", DocumentType_Sheet)
            If value Is Nothing Then Return Nothing
            Return CType(value, Guid)
        End Using
    End Function

    ''' <summary>
    ''' False means no store request is linked to this preliminary; True means the request path took
    ''' over, even when the user cancels or an error is shown. The order matters. The unsaved-edits
    ''' check and the shift choice come before Close. Close comes before Approve. The approved
    ''' document opens only after approval.
    ''' </summary>
    Private Function HandleStoreFinal() As Boolean
        Try
            Dim requestId = StoreRequest()
            If Not requestId.HasValue Then Return False
            ' The exception is caught below and shown in the error dialog, so approval never
            ' starts on unsaved edits.
            If is_Dirty Then Throw New InvalidOperationException("احفظ تعديلات المبدئية قبل اعتماد طلب المتجر")
            If XtraMessageBox.Show(Me, "سيتم إغلاق المبدئية المحفوظة واعتمادها كمبيعات. المتابعة؟", "طلب المتجر", MessageBoxButtons.OKCancel) <> DialogResult.OK Then Return True
            Dim repo = SilaStoreDesktop.Repository
            ' الربط بالوردية الفعلية قبل الإغلاق
            Dim shiftId = SilaShiftService.EnsureFinancialShift(Me)
            If shiftId < 0 Then Return True ' أُلغي الاعتماد عند اختيار الوردية
            ' If closing was cancelled and the form is still live and visible, the method returns
            ' before Approve, so nothing is approved.
            Close()
            If Not IsDisposed AndAlso Visible Then Return True
            Dim result = SilaStoreOrders.Approve(repo, requestId.Value, False, shiftId)
            ' A new modal instance opens on the DocumentType and FatoraID returned by Approve.
            ' Using disposes it once the dialog closes.
            Using frm As FrmFatora = New FrmFatora With {.DocumentType_Sheet = result.DocumentType}
                frm.SelectedFatoraID = result.FatoraID
                frm.ShowDialog()
            End Using
            Return True
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmFatora.HandleStoreFinal", Me, ex.Message, MessageBoxIcon.Error, "")
            ' Errors also return True rather than False, because False is reserved for "no store
            ' request".
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Follows the same True/False contract as HandleStoreFinal. The request is set to "cancelled"
    ''' before the form closes, so a failed status update leaves the form open.
    ''' </summary>
    Private Function HandleStoreDelete() As Boolean
        Try
            Dim requestId = StoreRequest()
            If Not requestId.HasValue Then Return False
            If XtraMessageBox.Show(Me, "إلغاء المبدئية وطلب المتجر المرتبط؟", "إلغاء طلب المتجر", MessageBoxButtons.YesNo) <> DialogResult.Yes Then Return True
            SilaStoreOrders.Status(SilaStoreDesktop.Repository, requestId.Value, "cancelled")
            Close()
            Return True
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmFatora.HandleStoreDelete", Me, ex.Message, MessageBoxIcon.Error, "")
            Return True
        End Try
    End Function

    ''' <summary>
    ''' An awaitable value: awaiting an instance resumes the rest of the method on Owner's UI
    ''' thread, because GetAwaiter returns the struct itself.
    ''' </summary>
    Private Structure FatoraUiAwaiter
        Implements INotifyCompletion
        Private ReadOnly Owner As Control

        Friend Sub New(control As Control)
            Owner = control
        End Sub

        Public Function GetAwaiter() As FatoraUiAwaiter
            Return Me
        End Function

        ''' <summary>
        ''' Completes at once when already on the owner's thread or when the control is going away.
        ''' In the going-away case GetResult runs inline and throws ObjectDisposedException.
        ''' </summary>
        Public ReadOnly Property IsCompleted As Boolean
            Get
                Return Owner.IsDisposed OrElse Owner.Disposing OrElse Not Owner.InvokeRequired
            End Get
        End Property

        ''' <summary>
        ''' BeginInvoke posts the continuation to the control's thread. If posting throws
        ''' InvalidOperationException, for example when no handle exists, the continuation runs on
        ''' the thread pool instead. There GetResult raises an exception rather than the await never
        ''' resuming.
        ''' </summary>
        Public Sub OnCompleted(continuation As Action) Implements INotifyCompletion.OnCompleted
            Try
                Owner.BeginInvoke(continuation)
            Catch ex As InvalidOperationException
                System.Threading.ThreadPool.QueueUserWorkItem(Sub(ignored) continuation())
            End Try
        End Sub

        ''' <summary>
        ''' After an await, code runs only on a live owner with a handle, on that owner's own
        ''' thread. Every other case throws here.
        ''' </summary>
        Public Sub GetResult()
            If Owner.IsDisposed OrElse Owner.Disposing OrElse Not Owner.IsHandleCreated Then Throw New ObjectDisposedException("Invoice UI")
            If Owner.InvokeRequired Then Throw New InvalidOperationException("Invoice UI continuation is not on its owner")
        End Sub
    End Structure

    ''' <summary>
    ''' Carries a fixed message saying the save was blocked and the reason was already shown.
    ''' Catchers can therefore tell this case apart from other InvalidOperationExceptions.
    ''' </summary>
    Private NotInheritable Class InvoiceSaveReportedException
        Inherits InvalidOperationException

        Public Sub New()
            MyBase.New("لم يتم حفظ المستند؛ عُرض سبب المنع في الرسالة السابقة.")
        End Sub
    End Class

    ''' <summary>
    ''' Workers call Report, which only stores the value under _gate. The UI thread calls Pump to
    ''' apply it. _version and _appliedVersion let Pump skip values it has already shown.
    ''' </summary>
    Private NotInheritable Class ValuationProgressRelay
        Implements IProgress(Of VelratoValuationProgressInfo), IDisposable
        Private ReadOnly _owner As Form
        Private ReadOnly _gate As New Object
        Private ReadOnly _clock As Stopwatch = Stopwatch.StartNew
        Private _latest As VelratoValuationProgressInfo
        Private _version As Integer
        Private _appliedVersion As Integer
        Private _stage As String
        Private _stageTotal As Integer = -1
        Private _window As FrmVelratoProgress

        ''' <summary>
        ''' A non-empty defaultStage seeds a zero-progress entry at version 1. The first Pump after
        ''' 500 ms can then show the window before any Report arrives.
        ''' </summary>
        Public Sub New(owner As Form, defaultStage As String)
            _owner = owner
            If Not String.IsNullOrEmpty(defaultStage) Then
                _latest = New VelratoValuationProgressInfo(defaultStage, 0, 0)
                _version = 1
            End If
        End Sub

        Public Sub Report(value As VelratoValuationProgressInfo) Implements IProgress(Of VelratoValuationProgressInfo).Report
            ' Progress<T> comes from the valuation worker thread. The pump decides
            ' UI visibility later; Report must never touch the window inline.
            If value Is Nothing Then Return
            ' Only the newest value is kept. Three Reports between two Pumps raise _version by
            ' three but produce one window update.
            SyncLock _gate
                _latest = value
                _version += 1
            End SyncLock
        End Sub

        ''' <summary>
        ''' Must run on the owner's UI thread, because it creates and shows a form. The lock covers
        ''' only the snapshot; the window work happens outside it.
        ''' </summary>
        Public Sub Pump()
            Dim latest As VelratoValuationProgressInfo
            Dim version As Integer
            SyncLock _gate
                latest = _latest
                version = _version
            End SyncLock
            ' Example: Reports bring the version to 3 while _appliedVersion is 0, so this Pump
            ' applies the latest value and stores 3. The next Pump with no new Report returns
            ' here.
            If latest Is Nothing OrElse version = _appliedVersion Then Return

            If _window Is Nothing Then
                ' Delay avoids flicker on fast valuations. Once shown, this form
                ' remains visible for the rest of the valuation and is closed in
                ' Dispose after the worker reaches its caller.
                If _clock.ElapsedMilliseconds < 500 OrElse _owner Is Nothing OrElse _owner.IsDisposed OrElse Not _owner.IsHandleCreated Then Return
                _window = New FrmVelratoProgress
                _window.StartPosition = FormStartPosition.Manual
                _window.Location = SilaBusyIndicator.CenteredLocation(_owner, _window.Size)
                ' A centered indicator and progress window overlapped on larger
                ' screens.  Aggregate progress owns the visual focus, so hide it
                ' behind the same owner fade before showing the dialog.
                SilaBusyIndicator.HideFor(_owner)
                _window.Show(_owner)
            End If

            ' The starting values (Nothing stage, total -1) make the first value with a stage text
            ' or a non-negative total call SetStage. Later calls happen only when the stage text
            ' (compared ordinally) or the total changes.
            If Not String.Equals(_stage, latest.Stage, StringComparison.Ordinal) OrElse _stageTotal <> latest.Total Then
                _stage = latest.Stage
                _stageTotal = latest.Total
                _window.SetStage(latest.Stage, latest.Total)
            End If
            ' Done is passed on for every new version, even when the stage is unchanged.
            _window.Report(latest.Done)
            _appliedVersion = version
        End Sub

        ''' <summary>
        ''' VelratoValuationProgress.Current points here only while work runs, and is cleared in
        ''' Finally even when work throws.
        ''' </summary>
        Public Function Run(Of T)(work As Func(Of T)) As T
            ' Set before work starts, so progress reporters reached from work can find this relay
            ' through Current.
            VelratoValuationProgress.Current = Me
            Try
                Return work()
            Finally
                VelratoValuationProgress.Current = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Takes the window out of the field before closing it, so a second Dispose does nothing.
        ''' Dispose still runs when Close throws.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dim window = _window
            _window = Nothing
            If window IsNot Nothing Then
                Try
                    If Not window.IsDisposed Then window.Close()
                Finally
                    window.Dispose()
                End Try
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Pairs a container with the editor controls and grid columns it holds. The flags are fixed at
    ''' construction; the list reference is read-only, but its contents can change.
    ''' </summary>
    Private NotInheritable Class EntrySlot
        Public ReadOnly Container As Control, Editors As New List(Of KeyValuePair(Of Control, GridColumn))
        Public ReadOnly IsItem, IsAdd As Boolean
        Public Sub New(container As Control, Optional isItem As Boolean = False, Optional isAdd As Boolean = False)
            Me.Container = container : Me.IsItem = isItem : Me.IsAdd = isAdd
        End Sub
    End Class

    ''' <summary>
    ''' Passes left-button-down (&amp;H201) and key-down (&amp;H100) messages to the form. Release
    ''' clears the owner, which makes the filter return False for everything. The filter swallows a
    ''' message only when the Back or arrow handler returns True; Enter and mouse clicks always pass
    ''' on.
    ''' </summary>
    Private NotInheritable Class EntryKeyNoteFilter
        Implements IMessageFilter

        Private _owner As FrmFatora

        Public Sub New(owner As FrmFatora)
            _owner = owner
        End Sub

        Public Sub Release()
            _owner = Nothing
        End Sub

        Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
            Dim owner = _owner
            If owner Is Nothing Then Return False
            Try
                If m.Msg = &H201 Then
                    owner.EntryNoteMouse(m.HWnd)
                ElseIf m.Msg = &H100 Then
                    ' The low 16 bits of wParam hold the virtual-key code. Bit 30 of lParam is set
                    ' when the key was already down, which marks an autorepeat.
                    Dim key = CInt(m.WParam.ToInt64 And &HFFFF)
                    Dim repeated = (m.LParam.ToInt64 And &H40000000L) <> 0
                    If key = Keys.Enter Then
                        owner.EntryNoteEnterKey(m.HWnd)
                    ElseIf key = Keys.Back Then
                        If owner.EntryHandleBackKey(m.HWnd, repeated) Then Return True
                    ElseIf (key = Keys.Left OrElse key = Keys.Right) AndAlso owner.EntryNoteArrowKey(m.HWnd, key, repeated) Then
                        Return True
                    End If
                End If
            Catch ex As Exception
                ' A failing handler is recorded and the message still passes on.
                VelratoFailureDiagnostics.Capture(ex, "FrmFatora.EntryKeyNoteFilter", "", Nothing)
            End Try
            Return False
        End Function
    End Class

    ''' <summary>
    ''' Holder for base and applied minimum and maximum values; each starts at 0.
    ''' </summary>
    Private NotInheritable Class EntryFitState
        Public BaseMin, BaseMax, AppliedMin, AppliedMax As Integer
    End Class

    ''' <summary>
    ''' One control in the totals layout, with its stretch, gap, money and sample settings.
    ''' DesignWidth, Width and MinWidth are left for layout code to fill. IsCaption is True only for
    ''' a LabelControl.
    ''' </summary>
    Private NotInheritable Class TotalsPart
        Public ReadOnly Ctl As Control, Stretch As Boolean, Gap As Integer, Money As Boolean, Sample As String
        Public DesignWidth, Width, MinWidth As Integer
        Public Sub New(control As Control, stretch As Boolean, gap As Integer, Optional money As Boolean = False, Optional sample As String = Nothing)
            Ctl = control : Me.Sample = sample : Me.Stretch = stretch : Me.Gap = gap : Me.Money = money
        End Sub
        Public ReadOnly Property IsCaption As Boolean
            Get
                Return TypeOf Ctl Is LabelControl
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Groups TotalsPart items with a host control and mutable Logical and Width values.
    ''' </summary>
    Private NotInheritable Class TotalsAtom
        Public ReadOnly Parts As New List(Of TotalsPart)
        Public Host As Control
        Public Logical, Width As Integer
    End Class

    ''' <summary>
    ''' While it exists, an application-wide filter swallows most keyboard, clipboard and
    ''' mouse-button input aimed at the form. It removes itself on Dispose or when the form is
    ''' disposed.
    ''' </summary>
    Private NotInheritable Class InvoiceInputBlock
        Implements IMessageFilter
        Implements IDisposable

        Private _owner As FrmFatora

        Public Sub New(owner As FrmFatora)
            _owner = owner
            AddHandler owner.Disposed, AddressOf OwnerDisposed
            Application.AddMessageFilter(Me)
        End Sub

        Public Function PreFilterMessage(ByRef message As Message) As Boolean Implements IMessageFilter.PreFilterMessage
            If _owner Is Nothing OrElse _owner.IsDisposed Then Return False
            Select Case message.Msg
                ' These ranges are keyboard (&H100–&H109), IME composition (&H10D–&H10F),
                ' WM_IME_CHAR (&H286), cut/copy/paste/clear/undo (&H300–&H304) and mouse buttons
                ' and wheel (&H201–&H20E). Other messages, such as paint or mouse move, pass.
                Case &H100 To &H109, &H10D To &H10F, &H286, &H300 To &H304, &H201 To &H20E
                    Dim target = Control.FromChildHandle(message.HWnd)
                    ' While the entry dialog is open with live capture, key messages &H100–&H105
                    ' aimed outside this form are handed to FilterEntryDialogKeyboard, and its
                    ' result decides.
                    If _owner._entryDialogOpen AndAlso _owner._liveEntryCapture AndAlso message.Msg >= &H100 AndAlso message.Msg <= &H105 AndAlso
                       (target Is Nothing OrElse target.FindForm IsNot _owner) Then Return _owner.FilterEntryDialogKeyboard(message)
                    ' Messages for windows outside this form pass untouched.
                    If target Is Nothing OrElse target.FindForm IsNot _owner Then Return False
                    ' The exceptions are checked in order: cashier queue commands may be consumed,
                    ' shortcut tiles still get mouse input, the shortcut search target gets
                    ' everything, and type-ahead may capture the key.
                    If _owner.FilterCashierQueueCommand(target, message) Then Return True
                    If message.Msg >= &H201 AndAlso message.Msg <= &H20E AndAlso _owner.IsShortcutTileTarget(target) Then Return False
                    If _owner.IsShortcutSearchTarget(target) Then Return False
                    ' The repeat flag is set only for WM_KEYDOWN or WM_SYSKEYDOWN whose lParam bit
                    ' 30 is set. It is stored for TryCaptureTypeAhead.
                    _owner._typeAheadKeyRepeat = (message.Msg = &H100 OrElse message.Msg = &H104) AndAlso (message.LParam.ToInt64() And &H40000000L) <> 0
                    If _owner.TryCaptureTypeAhead(target, message.Msg, message.WParam) Then Return True
                    ' Clears any mouse capture the target holds before the message is swallowed.
                    If message.Msg >= &H201 AndAlso message.Msg <= &H20E AndAlso target.Capture Then target.Capture = False
                    Return True
            End Select
            Return False
        End Function

        Private Sub OwnerDisposed(sender As Object, e As EventArgs)
            Dispose()
        End Sub

        ''' <summary>
        ''' Clearing _owner makes a second call do nothing. It also makes PreFilterMessage pass
        ''' everything once disposed.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If _owner IsNot Nothing Then
                Application.RemoveMessageFilter(Me)
                RemoveHandler _owner.Disposed, AddressOf OwnerDisposed
                _owner = Nothing
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Holds one grid read: its version and document keys, the two read tasks, and flags for
    ''' applied totals and a reported failure.
    ''' </summary>
    Private Class FatoraGridReadState
        Public Version, DocumentType As Integer, FatoraID As Long, ConnectionString As String
        Public RowsRead As Task(Of DataSet), TotalsRead As Task(Of DataTable)
        Public TotalsApplied, FailureReported As Boolean
    End Class

    Partial Private Class FatoraProgrammaticUpdateScope
        Implements IDisposable

        Private ReadOnly Owner As FrmFatora, OldSkipEvent As Boolean, StatusLoading As IDisposable
        Private Disposed As Boolean = False

        ''' <summary>
        ''' Starts SaveStatus loading when SaveStatus exists and keeps the token in StatusLoading.
        ''' It records the prior SkipEvent in OldSkipEvent, raises ProgrammaticUpdateDepth, and sets
        ''' SkipEvent only when EnableSkipEvent is True.
        ''' </summary>
        Public Sub New(FormOwner As FrmFatora, EnableSkipEvent As Boolean)
            Owner = FormOwner
            If Owner.SaveStatus IsNot Nothing Then StatusLoading = Owner.SaveStatus.BeginLoading()
            OldSkipEvent = Owner.SkipEvent
            Owner.ProgrammaticUpdateDepth += 1
            If EnableSkipEvent Then Owner.SkipEvent = True
        End Sub
    End Class
End Class
