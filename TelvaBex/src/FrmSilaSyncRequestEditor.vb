' Shows one web sync request read from the service and lets the user edit its payload and resubmit
' it as a new request when editing is allowed. The constructor stores the service, the request id
' and whether editing was asked for. Load starts in read-only mode, then fetches the details, and
' Bind fills the fields and switches to edit mode only if the request allows resubmission.
' Validate and Send both run CheckPayload, which compacts the memo JSON with Reformat and then
' calls the service's prevalidation. After a confirmation, Send calls Resubmit, stores the new id
' in NewRequestID and closes with OK; shared helpers at the end set up tabs, groups, grids, memos
' and buttons.
Imports System.IO
Imports System.Text
Imports Newtonsoft.Json

''' <summary>
''' تفاصيل طلب المزامنة وتعديله وإعادته بأدوات Dev Express وواجهة عربية (RTL).
''' التعديل والإعادة للطلب الذي يسمح بها فقط، وإعادة الحساب والتحقق تكون في العامل
''' عند المعالجة.
''' </summary>
Public Class FrmSilaSyncRequestEditor

    ''' <summary>
    ''' معرّف الطلب الجديد بعد إرسال الحمولة المعدّلة.
    ''' </summary>
    Public Property NewRequestID As Guid = Guid.Empty

    ''' <summary>
    ''' Stays Nothing when the parameterless constructor is used, and Load then returns before
    ''' reading anything.
    ''' </summary>
    Private ReadOnly _service As SilaWebSyncCenterService
    Private ReadOnly _id As Guid
    ''' <summary>
    ''' This is only the caller's wish; _editMode holds the mode actually applied, which Bind turns
    ''' on only if the details also allow resubmission.
    ''' </summary>
    Private ReadOnly _editRequested As Boolean
    Private _details As SilaWebSyncRequestDetails
    Private _editMode As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Me.New() runs InitializeComponent first, so the controls exist before any handler reads
    ''' these fields.
    ''' </summary>
    Public Sub New(service As SilaWebSyncCenterService, id As Guid, editMode As Boolean)
        Me.New()
        _service = service
        _id = id
        _editRequested = editMode
    End Sub

#Region " تحميل وعرض "

    Private Sub FrmSilaSyncRequestEditor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Starting read-only keeps Validate and Send hidden and the payload locked, both while the
        ' details load and if loading fails.
        ApplyMode(False)
        If _service Is Nothing OrElse _id = Guid.Empty Then Return
        Try
            ' Exceptions from Details and from Bind end up in the same catch, and the form stays
            ' open with the message in the status label.
            Bind(_service.Details(_id))
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, NameOf(FrmSilaSyncRequestEditor) & ".FrmSilaSyncRequestEditor_Load", "تعذر قراءة الطلب: " & ex.Message)
        End Try
    End Sub

    ''' <summary>تعبئة الحقول من تفاصيل الطلب والسجل.</summary>
    Friend Sub Bind(details As SilaWebSyncRequestDetails)
        ' Stored even when Nothing, so CheckPayload later reports that there is no request. With
        ' no row, the mode from Load stays read-only.
        _details = details
        If details Is Nothing OrElse details.Row Is Nothing Then Return
        Dim row = details.Row

        KindValue.Text = details.KindLabel
        StateValue.Text = details.StateLabel
        ' For example, UserName "ali" and UserNo 7 give "ali (#7)".
        UserValue.Text = SilaWebSyncCenterService.TextOf(row, "UserName") & " (#" & SilaWebSyncCenterService.TextOf(row, "UserNo") & ")"
        SourceValue.Text = SilaWebSyncCenterService.SourceLabel(SilaWebSyncCenterService.TextOf(row, "OfflineRef"))
        ReceivedValue.Text = LocalText(row, "ReceivedUtc")
        ProcessedValue.Text = LocalText(row, "ProcessedUtc")
        AttemptsValue.Text = SilaWebSyncCenterService.TextOf(row, "Attempts")
        DocumentValue.Text = SilaWebSyncCenterService.DocumentLabel(SilaWebSyncCenterService.TextOf(row, "DocumentState"), SilaWebSyncCenterService.TextOf(row, "DocumentNo"))
        ' An empty document label is shown as a dash, the same placeholder LocalText uses.
        If DocumentValue.Text = "" Then DocumentValue.Text = "—"

        ' Pretty returns an empty string for blank text and returns unparsable JSON unchanged, so
        ' a bad stored payload still shows.
        PayloadMemo.Text = Pretty(SilaWebSyncCenterService.TextOf(row, "Payload"))
        ResultMemo.Text = Pretty(SilaWebSyncCenterService.TextOf(row, "ResultJson"))
        ErrorMemo.Text = If(details.ErrorText = "", "لا خطأ لهذا الطلب.", details.ErrorText)
        StackMemo.Text = SilaWebSyncCenterService.TextOf(row, "ErrorStack")

        Dim audit As New StringBuilder
        If details.Audit IsNot Nothing Then
            For Each line As DataRow In details.Audit.Rows
                ' AtLocal is formatted as stored, with no UTC conversion, unlike ReceivedUtc and
                ' ProcessedUtc, which go through LocalText.
                Dim at As String = If(IsDBNull(line("AtLocal")), "", Convert.ToDateTime(line("AtLocal")).ToString("yyyy/MM/dd HH:mm:ss"))
                ' Each line reads "time — actor — action", and " — detail" is added only when
                ' DetailText is non-empty.
                audit.AppendLine(at & " — " & SilaWebSyncCenterService.TextOf(line, "ActorName") & " — " & SilaWebSyncCenterService.TextOf(line, "ActionText") &
                                 If(SilaWebSyncCenterService.TextOf(line, "DetailText") = "", "", " — " & SilaWebSyncCenterService.TextOf(line, "DetailText")))
            Next
        End If
        AuditMemo.Text = If(audit.Length = 0, "لا سطور في السجل لهذا الطلب.", audit.ToString)

        ' Editing needs both the caller's request and the request's own CanResubmit flag.
        Dim editable As Boolean = _editRequested AndAlso details.CanResubmit
        ApplyMode(editable)

        ' The status has three cases: edit requested but refused, edit allowed with usage steps,
        ' or plain kind and state.
        If _editRequested AndAlso Not editable Then
            StatusLabel.Text = "لا يُعدَّل هذا الطلب: التعديل والإعادة للطلب الفاشل أو الملغى الذي لم يُعَد بعد، من المستندات والبطاقات فقط."
        ElseIf editable Then
            StatusLabel.Text = "عدّل الحمولة ثم «تحقق» ثم «إرسال كطلب جديد». مرجع الالتقاط بلا اتصال يبقى كما هو."
        Else
            StatusLabel.Text = details.KindLabel & " — " & details.StateLabel
        End If
    End Sub

    ''' <summary>
    ''' _editMode is the gate SendButton_Click checks, so this is the only place that arms sending.
    ''' </summary>
    Private Sub ApplyMode(editMode As Boolean)
        _editMode = editMode
        HeaderLabel.Text = If(editMode, "تعديل وإعادة طلب", "تفاصيل طلب المزامنة")
        Text = If(editMode, "مركز المزامنة | تعديل وإعادة", "مركز المزامنة | تفاصيل الطلب")
        PayloadMemo.Properties.ReadOnly = Not editMode
        ValidateButton.Visible = editMode
        SendButton.Visible = editMode
        ' Only edit mode forces the payload tab; read-only mode keeps whichever tab is selected.
        If editMode Then Pages.SelectedTabPage = PayloadTab
    End Sub

    Private Shared Function LocalText(row As DataRow, column As String) As String
        ' A missing column or a DBNull gives a dash instead of throwing.
        If Not row.Table.Columns.Contains(column) OrElse IsDBNull(row(column)) Then Return "—"
        ' SpecifyKind stamps the stored value as UTC whatever its Kind, so 10:00 stored shows as
        ' 13:00 on a UTC+3 machine.
        Dim whenUtc As DateTime = DateTime.SpecifyKind(Convert.ToDateTime(row(column)), DateTimeKind.Utc)
        Return whenUtc.ToLocalTime.ToString("yyyy/MM/dd HH:mm:ss")
    End Function

    ''' <summary>إعادة تنسيق JSON بمسافات وسطور؛ عند تعذّر القراءة يُعاد النص كما هو.</summary>
    Friend Shared Function Pretty(json As String) As String
        If String.IsNullOrWhiteSpace(json) Then Return ""
        Try
            Return Reformat(json, Newtonsoft.Json.Formatting.Indented)
        Catch ex As JsonException
            Return json
        End Try
    End Function

    Friend Shared Function Reformat(json As String, style As Newtonsoft.Json.Formatting) As String
        Using source As New StringReader(json)
            ' DateParseHandling.None keeps date-like strings as written, and Decimal float parsing
            ' keeps values such as 0.1 exact instead of rounding through Double.
            Using reader As New JsonTextReader(source) With {.DateParseHandling = DateParseHandling.None, .FloatParseHandling = FloatParseHandling.Decimal}
                Dim tokens = Newtonsoft.Json.Linq.JToken.ReadFrom(reader)
                ' An invariant-culture writer keeps the output independent of the machine's
                ' regional settings.
                Using buffer As New StringWriter(System.Globalization.CultureInfo.InvariantCulture)
                    Using writer As New JsonTextWriter(buffer) With {.Formatting = style}
                        tokens.WriteTo(writer)
                        writer.Flush()
                        Return buffer.ToString()
                    End Using
                End Using
            End Using
        End Using
    End Function

#End Region

#Region " تعديل وإعادة "

    ''' <summary>
    ''' يتحقّق من بنية الحمولة المعدّلة قبل الإرسال. يعيد نص الخطأ أو فارغًا عند سلامتها،
    ''' ويضع نسخة مضغوطة في compact عند نجاح التحليل.
    ''' </summary>
    Private Function CheckPayload(ByRef compact As String) As String
        ' Cleared first, so a failed parse never leaves an earlier value in the caller's variable.
        compact = ""
        If _details Is Nothing Then Return "لا طلب."
        Dim row = _details.Row
        Try
            compact = Reformat(PayloadMemo.Text, Newtonsoft.Json.Formatting.None)
        Catch ex As JsonException
            ' A parse error returns here, before the service prevalidation runs.
            Return "JSON غير صالح: " & ex.Message
        End Try
        ' Kind, OfflineRef and OfflineDevice come from the original row, not from the edited text,
        ' so the offline reference stays the same; only the compacted payload is checked.
        Return SilaWebSyncCenterService.Prevalidate(SilaWebSyncCenterService.TextOf(row, "Kind"), compact, SilaWebSyncCenterService.TextOf(row, "OfflineRef"), SilaWebSyncCenterService.TextOf(row, "OfflineDevice"))
    End Function

    Private Sub ValidateButton_Click(sender As Object, e As EventArgs) Handles ValidateButton.Click
        Dim normalized As String = ""
        ' The compacted text is discarded here, because Validate only reports a result and Send
        ' recomputes it.
        Dim failure As String = CheckPayload(normalized)
        StatusLabel.Text = If(failure = "", "البنية سليمة. العامل يعيد كل التحققات (الصلاحية، الدفتر، الأسعار، المخزون) عند المعالجة.", "لا تصلح: " & failure)
    End Sub

    ''' <summary>
    ''' يرسل الحمولة المعدّلة طلبًا جديدًا باسم مستخدم الويب الأصلي بعد التأكيد، وينتقل
    ''' الطلب الأصلي إلى «ملغى (أُعيد)». لا يُواصَل عند فشل البنية.
    ''' </summary>
    Private Sub SendButton_Click(sender As Object, e As EventArgs) Handles SendButton.Click
        ' Guards against the click arriving while the form is read-only or without loaded details.
        If Not _editMode OrElse _details Is Nothing Then Return
        Dim normalized As String = ""
        ' Checked again instead of trusting an earlier Validate click, since the memo may have
        ' changed since then.
        Dim failure As String = CheckPayload(normalized)
        If failure <> "" Then
            StatusLabel.Text = "لا تصلح: " & failure
            Return
        End If

        Dim row = _details.Row
        Dim owner As String = SilaWebSyncCenterService.TextOf(row, "UserName")
        Dim prompt As String = "سيُرسل «" & _details.KindLabel & "» طلبًا جديدًا باسم مستخدم الويب «" & owner & "» (بصلاحياته ودفاتره)، وتُسجَّل أنت منفّذًا في السجل." & vbCrLf &
                               "الطلب الأصلي يصير «ملغى (أُعيد)» ويبقى في السجل. متابعة؟"
        ' If the user declines, nothing is sent and the form stays as it is.
        If Not VelratoOfflineDialogs.AskOne(Me, "تعديل وإعادة", prompt, "متابعة", "رجوع", True, VelratoOfflineDialogs.DialogIcon.Question) Then Return

        Try
            ' Resubmit gets the compact single-line JSON, not the indented memo text. NewRequestID
            ' is set before DialogResult, so a caller that sees OK can read the new id.
            NewRequestID = _service.Resubmit(_id, normalized)
            DialogResult = DialogResult.OK
            Close()
        Catch unauthorized As UnauthorizedAccessException
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(unauthorized, NameOf(FrmSilaSyncRequestEditor) & ".SendButton_Click", unauthorized.Message)
        Catch operation As InvalidOperationException
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(operation, NameOf(FrmSilaSyncRequestEditor) & ".SendButton_Click", operation.Message)
        Catch ex As Exception
            ' Any other failure also opens the error details window, on top of the status message.
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage("تعذر الإرسال: " & ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, NameOf(FrmSilaSyncRequestEditor) & ".SendButton_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

#End Region

#Region " نسخ للدعم "

    Private Sub CopyButton_Click(sender As Object, e As EventArgs) Handles CopyButton.Click
        Try
            ' Whatever CopyForSupport returns goes straight to the clipboard, and any exception,
            ' clipboard ones included, becomes a status message.
            Clipboard.SetText(_service.CopyForSupport(_id))
            StatusLabel.Text = "نُسخ نص الخطأ للدعم (بلا محتوى المستند)."
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, NameOf(FrmSilaSyncRequestEditor) & ".CopyButton_Click", "تعذر النسخ: " & ex.Message)
        End Try
    End Sub

#End Region

#Region " الاختصارات "

    Private Sub FrmSilaSyncRequestEditor_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Only a plain Esc closes the form, and only when VelratoEscClose.ShouldClose agrees.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            ' Marking it handled stops the key from going on to other handlers once the form
            ' closes.
            e.Handled = True
            Close()
        End If
    End Sub

#End Region

#Region " إعداد عناصر التحكم "

    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As DevExpress.Utils.Svg.SvgImage
        ' The resource string holds SVG markup as text, which is turned into UTF-8 bytes so
        ' SvgImage can read it from a stream.
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    Private Shared Sub ConfigurePage(page As DevExpress.XtraTab.XtraTabPage, name As String, caption As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager)
        page.Name = name
        page.Text = caption
        page.Padding = New System.Windows.Forms.Padding(4)
        page.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        page.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
    End Sub

    Private Shared Sub ConfigureGroup(group As DevExpress.XtraEditors.GroupControl, name As String, caption As String, rows As Integer())
        group.Name = name
        group.Text = caption
        group.Dock = System.Windows.Forms.DockStyle.Top
        ' The height is 38 for the caption plus the sum of the row heights, so rows {30, 30, 30}
        ' give 128.
        group.Height = 38 + rows.Sum()
        group.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    Private Shared Sub ConfigurePairs(grid As System.Windows.Forms.TableLayoutPanel, name As String, rows As Integer())
        grid.Name = name
        grid.Dock = System.Windows.Forms.DockStyle.Fill
        grid.Padding = New System.Windows.Forms.Padding(4, 2, 4, 2)
        ' There are two caption/value pairs per row: fixed 120-pixel caption columns, with the
        ' value columns sharing the rest equally.
        grid.ColumnCount = 4
        grid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        grid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        grid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        grid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        ' There is one absolute-height row style per entry in rows, matching the sum
        ' ConfigureGroup uses for the group height.
        grid.RowCount = rows.Length
        For Each height As Integer In rows
            grid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, height))
        Next
    End Sub

    Private Shared Sub PlaceValue(grid As System.Windows.Forms.TableLayoutPanel, caption As String, editor As DevExpress.XtraEditors.TextEdit, name As String, pair As Integer, row As Integer)
        Dim captionLabel As New DevExpress.XtraEditors.LabelControl
        captionLabel.Name = name & "Caption"
        captionLabel.Text = caption
        captionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        captionLabel.Dock = System.Windows.Forms.DockStyle.Fill
        captionLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        captionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        captionLabel.Appearance.Options.UseTextOptions = True
        editor.Name = name
        editor.Dock = System.Windows.Forms.DockStyle.Fill
        editor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        editor.Properties.AutoHeight = False
        ' Value editors are display-only and are skipped by Tab navigation.
        editor.Properties.ReadOnly = True
        editor.TabStop = False
        ' Pair 0 uses columns 0 and 1, and pair 1 uses columns 2 and 3.
        grid.Controls.Add(captionLabel, pair * 2, row)
        grid.Controls.Add(editor, pair * 2 + 1, row)
    End Sub

    Private Shared Sub ConfigureMemo(memo As DevExpress.XtraEditors.MemoEdit, name As String, leftToRight As Boolean)
        memo.Name = name
        memo.Dock = System.Windows.Forms.DockStyle.Fill
        memo.Properties.ReadOnly = True
        memo.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Both
        ' Left-to-right memos get no wrapping, Consolas and RightToLeft.No, so JSON and stack
        ' lines keep their layout; other memos wrap in Segoe UI.
        memo.Properties.WordWrap = Not leftToRight
        If leftToRight Then
            memo.RightToLeft = System.Windows.Forms.RightToLeft.No
            memo.Properties.Appearance.Font = New System.Drawing.Font("Consolas", 10.0!)
        Else
            memo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        End If
        memo.Properties.Appearance.Options.UseFont = True
    End Sub

    Private Shared Sub ConfigureCommand(button As DevExpress.XtraEditors.SimpleButton, name As String, caption As String, hint As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager, width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        ' Every command button is 41 pixels high; only the width changes from call to call.
        button.Size = New System.Drawing.Size(width, 41)
        button.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
    End Sub

#End Region

End Class
