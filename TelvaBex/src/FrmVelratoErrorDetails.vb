' Shows a failure message as a DevExpress message box and adds a split button with a menu of
' support actions, built from the controls of this form. The shared ShowFailure, ShowOpaqueFailure
' and ShowResultFailure entry points all lead to ShowFailureWithSeverity. That method captures a
' failure record, adds a reason line and a reference line to the message, moves to the owner's UI
' thread if needed, and then calls ShowCapturedFailure. ShowCapturedFailure creates this form and
' calls ShowNative. ShowNative does not display the form. Its Showing handler moves BtnOptions
' onto the box over the OK button, and the menu items then act on _nativeDialog, which stays set
' only while the box is open. Sending to support is requested from the menu and runs only after
' the box has closed.
Imports System.Text
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors

Partial Public Class FrmVelratoErrorDetails
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Required record: the constructor throws on Nothing. It supplies the text for copying,
    ''' viewing and attachments, the file path for the file items, and the reference.
    ''' </summary>
    Private ReadOnly _record As SilaFailureRecord
    Private ReadOnly _message As String
    Private ReadOnly _severity As MessageBoxIcon
    Private ReadOnly _bundleIssueID As Guid
    ''' <summary>
    ''' Caches the exported bundle path. EnsureProblemBundleAsync reuses it while the file still
    ''' exists, so repeated exports produce one bundle.
    ''' </summary>
    Private _bundlePath As String = ""
    ''' <summary>
    ''' True while an export runs. It blocks a second export and makes SendClick do nothing.
    ''' </summary>
    Private _exportingBundle As Boolean
    ''' <summary>
    ''' Set in NativeProblemShowing and cleared in ShowNative's Finally. Menu handlers check for
    ''' Nothing or disposal before using it.
    ''' </summary>
    Private _nativeDialog As DevExpress.XtraEditors.XtraForm
    Private _nativeOk As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' Set by SendClick and read only after XtraMessageBox.Show returns, so the report is queued
    ''' after the modal box is gone.
    ''' </summary>
    Private _sendAfterClose As Boolean

    Public Sub New(message As String, record As SilaFailureRecord)
        ' Defaults the icon and severity to Error.
        Me.New(message, record, MessageBoxIcon.Error)
    End Sub

    Public Sub New(message As String, record As SilaFailureRecord, severity As MessageBoxIcon)
        InitializeComponent()

        If record Is Nothing Then
            Throw New ArgumentNullException("record")
        End If

        _record = record
        ' A Nothing message becomes empty text.
        _message = If(message, "")
        _severity = severity
        Dim issueID As Guid
        ' Reuses the record's reference as the issue ID when it parses as a Guid; otherwise it
        ' makes a new Guid. The exported bundle and the background report from this instance
        ' therefore share one ID.
        _bundleIssueID = If(Guid.TryParse(record.Reference, issueID), issueID, Guid.NewGuid())

        DetailsText.Text = record.Text
        ' The file and folder items start enabled only when the record names a file that exists.
        ' ExportClick later enables the folder item for the export folder.
        BtnFile.Enabled = Not String.IsNullOrWhiteSpace(record.FilePath) AndAlso System.IO.File.Exists(record.FilePath)
        BtnFolder.Enabled = BtnFile.Enabled
    End Sub

    Public Function ShowNative(Optional owner As IWin32Window = Nothing) As DialogResult
        Dim resourceManager = New ComponentModel.ComponentResourceManager(GetType(FrmVelratoErrorDetails))
        ' Information maps to InfoSvg and Warning to WarningSvg. Every other value, including
        ' Error and Question, maps to ErrorSvg. Exclamation and Asterisk share values with Warning
        ' and Information, so they map the same way.
        Dim iconName = If(_severity = MessageBoxIcon.Information, "InfoSvg", If(_severity = MessageBoxIcon.Warning, "WarningSvg", "ErrorSvg"))

        Dim args As New DevExpress.XtraEditors.XtraMessageBoxArgs()
        With args
            .Owner = owner
            .Caption = "رسالة"
            .Text = _message
            ' Only an OK button is requested. BtnOptions later covers it and takes over its
            ' clicks.
            .Buttons = {DialogResult.OK}
            .DefaultButtonIndex = 0
            .ButtonAlignment = DevExpress.Utils.HorzAlignment.Center
            ' The message is shown as literal text, so markup-like characters in failure text are
            ' not interpreted.
            .AllowHtmlText = DevExpress.Utils.DefaultBoolean.False
        End With
        ' With MessageBoxIcon.None the box shows no image.
        If _severity <> MessageBoxIcon.None Then
            args.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(Encoding.UTF8.GetBytes(resourceManager.GetString(iconName))))
            args.ImageOptions.SvgImageSize = New Size(32, 32)
        End If

        ' Showing fires before the box appears, which lets NativeProblemShowing change the box's
        ' form and buttons.
        AddHandler args.Showing, AddressOf NativeProblemShowing
        Dim result As DialogResult
        Try
            result = DevExpress.XtraEditors.XtraMessageBox.Show(args)
        Finally
            ' Runs even if Show throws. It detaches the Layout handler added in
            ' NativeProblemShowing and drops both references, so later menu clicks find no box.
            If _nativeDialog IsNot Nothing Then
                RemoveHandler _nativeDialog.Layout, AddressOf NativeProblemLayout
            End If
            _nativeDialog = Nothing
            _nativeOk = Nothing
        End Try
        ' Both OK and Send close the box with OK, so this flag is the only way to tell that the
        ' user chose to send.
        If _sendAfterClose Then
            SendSupportInBackground(owner)
        End If
        ' The result is OK whether the box was closed by OK, Enter, Escape or Send.
        Return result
    End Function

    ''' <summary>
    ''' BtnOptions takes the OK button's text, font and place. OK stays under BtnOptions rather than
    ''' hidden or removed, so the box still lays it out (and keeps room for it) and its position can
    ''' be tracked.
    ''' </summary>
    Private Sub NativeProblemShowing(sender As Object, e As DevExpress.XtraEditors.XtraMessageShowingArgs)
        ' Kept for the other handlers, which act on the box while it is open.
        _nativeDialog = e.MessageBoxForm
        _nativeOk = e.Buttons(DialogResult.OK)
        _nativeOk.Text = "موافق"

        _nativeDialog.AllowFormSkin = True
        _nativeDialog.LookAndFeel.UseDefaultLookAndFeel = True
        _nativeDialog.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        ' A box with no owner (an unexpected error) opens in the middle of the screen.
        If e.MessageBoxArgs.Owner Is Nothing Then _nativeDialog.StartPosition = FormStartPosition.CenterScreen

        BtnOptions.Text = _nativeOk.Text
        BtnOptions.Font = _nativeOk.Font
        ' The options manager is bound to the box before ForceInitialize, so the popup menu works
        ' on the box rather than on this form, which is never shown.
        OptionsManager.Form = _nativeDialog
        ' Adding BtnOptions to the box's Controls moves it off this form onto the box.
        _nativeDialog.Controls.Add(BtnOptions)
        OptionsManager.ForceInitialize()
        ' Realigns BtnOptions whenever the box lays itself out again. ShowNative's Finally removes
        ' this handler.
        AddHandler _nativeDialog.Layout, AddressOf NativeProblemLayout
        AlignNativeOptions()
        BtnOptions.BringToFront()
        ' Enter and Escape both click BtnOptions, which closes the box with OK.
        _nativeDialog.AcceptButton = BtnOptions
        _nativeDialog.CancelButton = BtnOptions

        ' A local copy is needed because _nativeDialog is set to Nothing when Show returns, which
        ' can happen before the queued callback runs.
        Dim dialog = _nativeDialog
        ' The callback runs once the message loop processes it, after the box is shown and laid
        ' out. It aligns the button one more time and records the dialog for tracing. The disposal
        ' check covers a box that has already closed.
        dialog.BeginInvoke(
            Sub()
                If Not dialog.IsDisposed Then
                    AlignNativeOptions()
                    SilaWorkspacePerformanceTrace.RecordProblemDialogWithSeverity(
                        dialog, dialog.Owner, _message, _record.Reference, _severity)
                End If
            End Sub)
    End Sub

    Private Sub NativeMoreClick(sender As Object, e As EventArgs) Handles BtnOptions.ArrowButtonClick
        If _nativeDialog IsNot Nothing AndAlso Not _nativeDialog.IsDisposed Then
            ' Opens the menu just below the button's lower-left corner, converted to screen
            ' coordinates.
            OptionsMenu.ShowPopup(BtnOptions.PointToScreen(New Point(0, BtnOptions.Height)))
        End If
    End Sub

    ''' <summary>
    ''' Handles only the main part of the split button; the arrow part opens the menu.
    ''' </summary>
    Private Sub NativeOkClick(sender As Object, e As EventArgs) Handles BtnOptions.Click
        If _nativeDialog IsNot Nothing AndAlso Not _nativeDialog.IsDisposed Then
            _nativeDialog.DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub NativeProblemLayout(sender As Object, e As LayoutEventArgs)
        AlignNativeOptions()
    End Sub

    Private Sub AlignNativeOptions()
        If _nativeDialog Is Nothing OrElse _nativeDialog.IsDisposed OrElse _nativeOk Is Nothing OrElse
           _nativeOk.Parent Is Nothing Then
            Return
        End If

        ' OK's location is relative to its own parent. Converting it through screen coordinates
        ' gives box-client coordinates, even if OK sits inside a nested panel.
        Dim location = _nativeDialog.PointToClient(_nativeOk.Parent.PointToScreen(_nativeOk.Location))
        ' Widens the button by 11 px on each side and keeps OK's top and height. For example, OK
        ' at (200,150) with size 80×25 gives BtnOptions bounds (189,150,102,25).
        Dim bounds As New Rectangle(location.X - 11, location.Y, _nativeOk.Width + 22, _nativeOk.Height)
        ' Assigning only when the bounds differ stops repeated Layout events from setting the same
        ' bounds again.
        If BtnOptions.Bounds <> bounds Then BtnOptions.Bounds = bounds
        ' Keeps BtnOptions above OK so OK stays hidden underneath.
        BtnOptions.BringToFront()
    End Sub

    Public Shared Sub ShowFailure(message As String, failure As Exception, stage As String, Optional owner As IWin32Window = Nothing, Optional diagnostic As String = "", Optional existingReference As String = "")
        ShowFailureWithSeverity(message, failure, stage, owner, diagnostic, MessageBoxIcon.Error, existingReference)
    End Sub

    Public Shared Sub ShowOpaqueFailure(fallback As String, diagnosticText As String, stage As String, owner As IWin32Window, severity As MessageBoxIcon)
        ' Starts from the message built from the fallback. Diagnostic text feeds the visible
        ' message only when HasUnknownCommit accepts it.
        Dim visibleMessage As String = VelratoFailureDiagnostics.CustomerMessage(Nothing, fallback)
        If VelratoFailureDiagnostics.HasUnknownCommit(diagnosticText) Then
            visibleMessage = VelratoFailureDiagnostics.CustomerMessage(diagnosticText, fallback)
        End If
        ShowFailureWithSeverity(
            visibleMessage,
            New InvalidOperationException(If(diagnosticText, "")), stage, owner, diagnosticText, severity)
    End Sub

    Public Shared Sub ShowResultFailure(fallback As String, resultText As String, stage As String, owner As IWin32Window, severity As MessageBoxIcon)
        ' The result text is used three times: for the visible message, as the exception text and
        ' as the diagnostic.
        ShowFailureWithSeverity(
            VelratoFailureDiagnostics.CustomerMessage(resultText, fallback),
            New InvalidOperationException(If(resultText, "")), stage, owner, resultText, severity)
    End Sub

    Public Shared Sub ShowFailureWithSeverity(message As String, failure As Exception, stage As String, owner As IWin32Window, diagnostic As String, severity As MessageBoxIcon, Optional existingReference As String = "")
        ' When a loan sentence is found, only a warning notice is shown (not in headless mode),
        ' and the method returns without capturing a record or opening the details box.
        Dim loanSentence As String = VelratoDocumentNumbering.LoanSentenceIn(failure, diagnostic)
        If loanSentence <> "" Then
            If Not SilaHeadlessCompanyHost.IsHeadless Then
                Dim ownerControl As Control = TryCast(owner, Control)
                ' A non-control owner counts as Nothing and still gets the notice. A disposed
                ' control owner gets nothing.
                If ownerControl Is Nothing OrElse Not ownerControl.IsDisposed Then
                    ' BeginInvoke needs a created handle. It is used only when the call comes from
                    ' a thread other than the owner's.
                    If ownerControl IsNot Nothing AndAlso ownerControl.IsHandleCreated AndAlso ownerControl.InvokeRequired Then
                        ownerControl.BeginInvoke(New Action(Sub() VelratoOfflineDialogs.NoticeOne(owner, "الدفتر مع الفرع", loanSentence, VelratoOfflineDialogs.DialogIcon.Warning)))
                    Else
                        VelratoOfflineDialogs.NoticeOne(owner, "الدفتر مع الفرع", loanSentence, VelratoOfflineDialogs.DialogIcon.Warning)
                    End If
                End If
            End If
            Return
        End If

        ' Capture runs even in headless mode. A supplied reference replaces the new one, so the
        ' reference shown to the user matches the earlier one.
        Dim capturedRecord = VelratoFailureDiagnostics.Capture(failure, stage, diagnostic, Nothing)
        If Not String.IsNullOrWhiteSpace(existingReference) Then
            capturedRecord.Reference = existingReference
        End If
        ' Classification may change the severity the caller asked for, and the new value controls
        ' both the icon and whether a reference line is added.
        Dim capturedSeverity = VelratoFailureDiagnostics.ClassifySeverity(failure, diagnostic, severity)
        ' The application reason is added first. WithPlainReasonAndReference then sees the reason
        ' label and does not add a second reason line.
        message = WithApplicationReason(message, failure, diagnostic)
        message = WithPlainReasonAndReference(message, failure, capturedRecord.Reference, capturedSeverity)
        ' In headless mode the record is kept but nothing is shown.
        If SilaHeadlessCompanyHost.IsHeadless Then
            Return
        End If

        Dim targetControl = TryCast(owner, Control)
        If targetControl IsNot Nothing AndAlso targetControl.IsDisposed Then
            Return
        End If

        ' The values are copied into locals so that the queued lambda uses the values from this
        ' moment.
        If targetControl IsNot Nothing AndAlso targetControl.IsHandleCreated AndAlso targetControl.InvokeRequired Then
            Dim capturedOwner = owner
            Dim capturedMessage = message
            targetControl.BeginInvoke(New Action(Sub() ShowCapturedFailure(capturedMessage, capturedRecord, capturedOwner, capturedSeverity)))
            Return
        End If

        ' Shows the box directly when on the owner's thread, when the owner is not a control, or
        ' when its handle does not exist yet.
        ShowCapturedFailure(message, capturedRecord, owner, capturedSeverity)
    End Sub

    ''' <summary>
    ''' Checks the base exception's message first, then the diagnostic, and takes the first that
    ''' qualifies. On any error it returns the message unchanged.
    ''' </summary>
    Private Shared Function WithApplicationReason(message As String, failure As Exception, diagnostic As String) As String
        Try
            For Each candidate In {
                    If(failure Is Nothing, Nothing, failure.GetBaseException().Message),
                    diagnostic
                }
                Dim clean = (If(candidate, "")).Trim()
                ' A candidate must be 8 to 400 characters after trimming, contain at least one
                ' character from the Arabic block U+0600–U+06FF, and come back unchanged from
                ' CustomerMessage. A 5-character base message is skipped, so the diagnostic is
                ' checked next.
                If clean.Length < 8 OrElse clean.Length > 400 OrElse
                   Not clean.Any(Function(ch As Char) ch >= ChrW(&H600S) AndAlso ch <= ChrW(&H6FFS)) OrElse
                   Not VelratoFailureDiagnostics.CustomerMessage(clean, "").Equals(clean, StringComparison.Ordinal) Then
                    Continue For
                End If
                ' A reason already present in the message is not repeated, and the message is
                ' returned without trimming.
                If If(message, "").Contains(clean) Then Return message
                ' Adds the reason on a new line after the label, so the reason label appears only
                ' once.
                Return If(message, "").TrimEnd() & vbCrLf & "السبب: " & clean
            Next
        Catch
        End Try
        Return message
    End Function

    Private Shared Function WithPlainReasonAndReference(message As String, failure As Exception, reference As String, severity As MessageBoxIcon) As String
        Try
            Dim result As String = If(message, "").TrimEnd()
            ' A reason line already added by WithApplicationReason or by the caller stops the
            ' plain reason from being added.
            If Not result.Contains("السبب:") Then
                Dim reason As String = VelratoFailureDiagnostics.PlainReason(failure)
                If reason <> "" Then result &= vbCrLf & "السبب: " & reason
            End If

            ' Warnings get no reference line unless the failure is classified as busy.
            If severity = MessageBoxIcon.Warning AndAlso Not VelratoFailureDiagnostics.IsBusyFailure(failure) Then
                Return result
            End If

            Dim shortReference As String = VelratoFailureDiagnostics.ShortReference(reference)
            ' Adds the short reference once, and not at all when the message already has a
            ' reference label.
            If shortReference <> "" AndAlso Not result.Contains("رقم المرجع:") Then
                result &= vbCrLf & "رقم المرجع: " & shortReference
            End If
            Return result
        Catch
            ' On any error the original, untrimmed message is returned.
            Return message
        End Try
    End Function

    Private Shared Sub ShowCapturedFailure(message As String, record As SilaFailureRecord, owner As IWin32Window, severity As MessageBoxIcon)
        Dim ownerControl = TryCast(owner, Control)
        ' Checked again because a call queued through BeginInvoke can run after the owner has been
        ' disposed.
        If ownerControl IsNot Nothing AndAlso ownerControl.IsDisposed Then
            Return
        End If

        ' Using disposes the form once ShowNative returns, which is after the box has closed and
        ' any send has been queued.
        Using dialog As New FrmVelratoErrorDetails(message, record, severity)
            dialog.ShowNative(owner)
        End Using
    End Sub

    ''' <summary>
    ''' The form has no status area, so feedback goes into the tooltip and accessible description of
    ''' BtnOptions.
    ''' </summary>
    Private Sub Feedback(text As String)
        BtnOptions.ToolTip = text
        BtnOptions.AccessibleDescription = text
    End Sub

    Private Sub CopyClick(sender As Object, e As EventArgs) Handles BtnCopy.ItemClick
        Try
            Dim data As New DataObject()
            data.SetText(_record.Text, TextDataFormat.UnicodeText)
            ' Copy is True, so the text stays on the clipboard after the process exits. The copy
            ' is retried 5 times with 40 ms between attempts when the clipboard is busy.
            Clipboard.SetDataObject(data, True, 5, 40)
            Feedback("تم نسخ تفاصيل المشكلة.")
        Catch
            Feedback("تعذر النسخ. افتح «التفاصيل» وحدد النص وانسخه.")
        End Try
    End Sub

    Private Sub DetailsClick(sender As Object, e As EventArgs) Handles BtnDetails.ItemClick
        ' Gives the editor a fixed size before it is hosted in a dialog owned by the box.
        DetailsText.Size = New Size(620, 300)
        DevExpress.XtraEditors.XtraDialog.Show(_nativeDialog, DetailsText, "تفاصيل المشكلة", MessageBoxButtons.OK)
    End Sub

    Private Sub FileClick(sender As Object, e As EventArgs) Handles BtnFile.ItemClick, BtnFolder.ItemClick
        Try
            Dim clickEvent = TryCast(e, ItemClickEventArgs)
            ' For the folder item, the path is the Tag set by a successful export, or else the
            ' record file's directory. Otherwise it is the record's file path.
            Dim path = If(sender Is BtnFolder OrElse (clickEvent IsNot Nothing AndAlso clickEvent.Item Is BtnFolder),
                If(TryCast(BtnFolder.Tag, String), IO.Path.GetDirectoryName(_record.FilePath)), _record.FilePath)
            If String.IsNullOrEmpty(path) Then Return

            ' Shell execution opens the file with its default handler, or opens the folder.
            Process.Start(New ProcessStartInfo(path) With {.UseShellExecute = True})
        Catch ex As Exception
            Feedback("تعذر فتح الملف. يمكنك نسخ التفاصيل أو تصدير حزمة المشكلة.")
            ' The failure is captured as its own record; the user sees only the feedback text.
            VelratoFailureDiagnostics.Capture(ex, "SupportBundle.OpenFile", "", Nothing)
        End Try
    End Sub

    Private Sub SendClick(sender As Object, e As EventArgs) Handles BtnSend.ItemClick
        ' Ignored during an export or when no live box exists.
        If _exportingBundle OrElse _nativeDialog Is Nothing OrElse _nativeDialog.IsDisposed Then
            Return
        End If

        ' Closes the box. ShowNative sees the flag once the box has closed and queues the report.
        _sendAfterClose = True
        _nativeDialog.DialogResult = DialogResult.OK
    End Sub

    Private Sub SendSupportInBackground(owner As IWin32Window)
        Try
            ' Uses Login when no user caption is set. Otherwise it uses MainShell in Workspace
            ' mode and Settings in any other mode.
            Dim entryPoint = ZaldaTorEntryPoint.Login
            If Not String.IsNullOrWhiteSpace(Convert.ToString(UserCaption)) Then
                entryPoint = If(VelratoMainShellModeResolver.Resolve() = SilaMainShellMode.Workspace,
                                ZaldaTorEntryPoint.MainShell,
                                ZaldaTorEntryPoint.Settings)
            End If
            ' A False return from Enqueue gets a warning pointing to the ZIP export. An exception
            ' is captured and its reference is shown instead.
            If Not ZaldaTorBackgroundReporter.Enqueue(
                owner,
                entryPoint,
                _bundleIssueID,
                _message,
                _record.Text) Then
                XtraMessageBox.Show(
                    owner,
                    "تعذر إرسال البلاغ إلى الدعم من هذا الجهاز. استخدم «تصدير ZIP» لإرسال تفاصيل المشكلة إلى الفني.",
                    "الدعم الفني",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            Dim sendError = VelratoFailureDiagnostics.Capture(ex, "SupportBundle.SendBackground", "", Nothing)
            XtraMessageBox.Show(
                owner,
                "تعذر إرسال البلاغ إلى الدعم. أعد المحاولة. مرجع المشكلة: " & sendError.Reference,
                "الدعم الفني",
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub OpenSupportAfterClose(owner As IWin32Window)
        Try
            Dim problemFolder = IO.Path.Combine(
                Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                "TelvaBex", "Support", "Problems", _bundleIssueID.ToString("N"))
            Dim attachmentPaths As New List(Of String)()
            Dim problemText = _message
            Try
                IO.Directory.CreateDirectory(problemFolder)
                Dim textPath = IO.Path.Combine(problemFolder, "تفاصيل-المشكلة.txt")
                IO.File.WriteAllText(textPath, _record.Text, New UTF8Encoding(False))
                attachmentPaths.Add(textPath)
            Catch
                ' When the details file cannot be written, the details travel in the description
                ' text instead of as an attachment.
                problemText &= Environment.NewLine & _record.Text
            End Try
            Dim entryPoint = ZaldaTorEntryPoint.Login
            If Not String.IsNullOrWhiteSpace(Convert.ToString(UserCaption)) Then
                entryPoint = If(VelratoMainShellModeResolver.Resolve() = SilaMainShellMode.Workspace,
                                ZaldaTorEntryPoint.MainShell,
                                ZaldaTorEntryPoint.Settings)
            End If
            If Not ZaldaTorRuntime.OpenDiagnostic(
                owner, entryPoint, attachmentPaths,
                "مشكلة في النظام", problemText) Then
                XtraMessageBox.Show(
                    owner,
                    "تعذر فتح الدعم. أعد فتح البرنامج أو استخدم «تصدير ZIP» لإرسال تفاصيل المشكلة إلى الفني.",
                    "الدعم الفني",
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Warning)
            End If
        Catch ex As Exception
            Dim supportError = VelratoFailureDiagnostics.Capture(ex, "SupportBundle.OpenSupport", "", Nothing)
            XtraMessageBox.Show(
                owner,
                "تعذر فتح الدعم. أعد المحاولة. مرجع المشكلة: " & supportError.Reference,
                "الدعم الفني",
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Sets an item's identity and text, and loads its icon from SVG markup stored in the resources
    ''' at 18×18.
    ''' </summary>
    Private Shared Sub ConfigureProblemMenu(item As BarButtonItem,
                                            name As String,
                                            caption As String,
                                            hint As String,
                                            iconKey As String,
                                            id As Integer,
                                            resources As ComponentModel.ComponentResourceManager)
        item.Name = name
        item.Caption = caption
        item.Hint = hint
        item.Id = id
        item.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(
            New IO.MemoryStream(Encoding.UTF8.GetBytes(resources.GetString(iconKey))))
        item.ImageOptions.SvgImageSize = New Size(18, 18)
    End Sub

    Private Async Function EnsureProblemBundleAsync() As Task(Of String)
        ' Returns the cached bundle only while its file still exists; otherwise it builds a new
        ' one.
        If Not String.IsNullOrWhiteSpace(_bundlePath) AndAlso IO.File.Exists(_bundlePath) Then
            Return _bundlePath
        End If

        ' The client name falls back from the company name to the activation key owner, then to a
        ' fixed placeholder.
        Dim company = Convert.ToString(SysCompanyName).Trim()
        If company = "" Then company = Convert.ToString(GlobalVariables.ActivationKeyOwner).Trim()
        If company = "" Then company = "عميل غير محدد"
        Dim problem As New ZaldaTorProblemInfo With {
            .IssueID = _bundleIssueID,
            .ClientName = company,
            .RequestedBy = Convert.ToString(UserCaption),
            .Product = Convert.ToString(VelratoName),
            .Version = Application.ProductVersion,
            .Subject = "تفاصيل مشكلة في النظام",
            .Description = _message,
            .DiagnosticReference = _record.Reference}
        ' The details text is attached as UTF-8 without a byte order mark.
        Dim problemAttachments = New List(Of KeyValuePair(Of String, Byte()))() From {
            New KeyValuePair(Of String, Byte())(
                "تفاصيل-المشكلة.txt",
                New UTF8Encoding(False).GetBytes(_record.Text))}
        ' The request is captured on the calling thread. Collecting the snapshot and exporting the
        ' bundle run on a pool thread inside Task.Run.
        Dim environmentRequest = ZaldaTorEnvironmentSnapshot.CaptureRequest()
        Dim problemFolder = IO.Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
            "TelvaBex", "Support", "Problems")
        ' In a WinForms handler the code after Await resumes on the UI thread, so the caching and
        ' the callers' UI updates stay on that thread.
        Dim createdPath = Await Task.Run(Function()
            Dim allAttachments = New List(Of KeyValuePair(Of String, Byte()))(problemAttachments)
            allAttachments.AddRange(ZaldaTorEnvironmentSnapshot.Collect(environmentRequest))
            Return ZaldaTorProblemBundle.Export(problem, allAttachments, problemFolder)
        End Function)
        _bundlePath = createdPath
        Return createdPath
    End Function

    ''' <summary>
    ''' Async Sub event handler: every exception is caught here, because none can reach a caller.
    ''' </summary>
    Private Async Sub ExportClick(sender As Object, e As EventArgs) Handles BtnExport.ItemClick
        If _exportingBundle Then Return
        _exportingBundle = True
        BtnExport.Enabled = False
        BtnSend.Enabled = False
        ' The box title stands in for a progress indicator during the export.
        If _nativeDialog IsNot Nothing Then _nativeDialog.Text = "جار تجهيز ملف المشكلة…"
        Try
            Dim path = Await EnsureProblemBundleAsync()
            ' If the box closed during the export, the UI is left alone, but the path stays
            ' cached. Finally still runs after this Return.
            If _nativeDialog Is Nothing OrElse _nativeDialog.IsDisposed Then Return
            ' The folder item now opens the export folder through FileClick.
            BtnFolder.Tag = IO.Path.GetDirectoryName(path)
            BtnFolder.Enabled = True
            BtnExport.Hint = path
            Feedback("صُدّر ملف المشكلة. اختر «فتح المجلد» لعرضه.")
            If _nativeDialog IsNot Nothing Then _nativeDialog.Text = "تم التصدير — اختر فتح المجلد من السهم"
        Catch ex As Exception
            Feedback("تعذر التصدير. انسخ التفاصيل أو أعد المحاولة.")
            Dim exportError = VelratoFailureDiagnostics.Capture(ex, "SupportBundle.Export", "", Nothing)
            If _nativeDialog IsNot Nothing AndAlso Not _nativeDialog.IsDisposed Then
                _nativeDialog.Text = "تعذر التصدير — يمكنك إرسال الخطأ إلى الدعم"
                XtraMessageBox.Show(_nativeDialog,
                    "تعذر حفظ ملف المشكلة. يمكنك اختيار «إرسال إلى الدعم» مباشرة. مرجع المشكلة: " & exportError.Reference,
                    "تصدير المشكلة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Finally
            ' Export and Send are re-enabled whatever the outcome, unless this form has already
            ' been disposed.
            _exportingBundle = False
            If Not IsDisposed Then BtnExport.Enabled = True
            If Not IsDisposed Then BtnSend.Enabled = True
        End Try
    End Sub

End Class
