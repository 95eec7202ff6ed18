Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports DorteNex

Public Class frmActivate
    ''' <summary>
    ''' Result of the last activation attempt. It is written by the worker thread or the replacement
    ''' flow and read by BackgroundWorker1_RunWorkerCompleted to choose between the success dialog
    ''' and the error display.
    ''' </summary>
    Dim activeflg As Boolean = False
    ''' <summary>
    ''' Message shown when activeflg is False. An empty or blank value means no warning box is shown
    ''' at all.
    ''' </summary>
    Dim ActivationErrorMessage As String = ""
    ''' <summary>
    ''' Fields 9 to 11 are set only for a cloud entry. CloudEntry is derived from _cloudCompanyId
    ''' being non-empty, and EntryContextCurrent compares the tenant and generation against the live
    ''' runtime.
    ''' </summary>
    ReadOnly _cloudCompanyId As Guid
    ReadOnly _cloudTenantId As Guid
    ReadOnly _cloudGeneration As Integer
    ''' <summary>
    ''' Product captured at construction. If SystemTypeName later differs, every operation treats
    ''' the entry as stale.
    ''' </summary>
    ReadOnly _entryProduct As String
    ''' <summary>
    ''' Snapshot of the local license state, used for local entries only. It is replaced when a
    ''' refresh, repair, release or replacement returns newer work, and stays Nothing for cloud
    ''' entries.
    ''' </summary>
    Private _entryWork As SilaLicenseWork
    ReadOnly _entryCompanyName As String
    ''' <summary>
    ''' Cancellation source for the cloud promote and refresh calls. Its token is passed to
    ''' SilaCloudRuntime on each request.
    ''' </summary>
    ReadOnly _entryCancellation As New System.Threading.CancellationTokenSource
    ''' <summary>
    ''' Busy flag shared by cloud activation, repair and refresh. It feeds UpdateEntryActions and
    ''' causes FormClosing to cancel.
    ''' </summary>
    Private _cloudBusy As Boolean
    ''' <summary>
    ''' Re-entrancy guard for ArrangeActivationActions. Resizing the shell row inside that method
    ''' raises SizeChanged on the actions panel again.
    ''' </summary>
    Private _actionLayoutBusy As Boolean
    Private _entryStatus As DevExpress.XtraEditors.LabelControl
    Private _refreshButton As DevExpress.XtraEditors.SimpleButton
    Private _copySerial As DevExpress.XtraEditors.SimpleButton
    Private _brandPanel As TableLayoutPanel
    Private _statusPanel As Panel
    ''' <summary>
    ''' Icon path data per button. It is recorded by SetEntryIcon and painted by ApplyEntryTheme,
    ''' because the SVG stroke colour depends on the current skin.
    ''' </summary>
    Private ReadOnly _entryIconPaths As New Dictionary(Of DevExpress.XtraEditors.SimpleButton, String)
    ''' <summary>
    ''' Optional status text that ShowEntryStatus shows in place of the normal caption, but only
    ''' while the local route is NoCompany.
    ''' </summary>
    Public Property InitialHint As String
    ''' <summary>
    ''' When True, the close button also exits the application. The cloud constructor path sets it
    ''' to False so cancelling only closes this dialog.
    ''' </summary>
    Public Property CloseApplicationOnCancel As Boolean = True
    ''' <summary>
    ''' Chooses between restarting the application and simply closing with OK after a successful
    ''' local activation. It is False for cloud entries.
    ''' </summary>
    Public Property RestartApplicationAfterActivation As Boolean = True

    ''' <summary>
    ''' Set while the support action is launching. It counts as busy, so the dialog cannot be closed
    ''' or used during the launch.
    ''' </summary>
    Private _supportOpening As Boolean

    ''' <summary>
    ''' Set while the device reset runs in BtnDeleteLicense_Click.
    ''' </summary>
    Private _suspendInProgress As Boolean

    ''' <summary>
    ''' Parameterless constructor for local-device activation. It forwards Nothing, which selects
    ''' the license-work path.
    ''' </summary>
    Public Sub New()
        Me.New(Nothing)
    End Sub

    ''' <summary>
    ''' With a company, the dialog is bound to that cloud company and requires the cloud runtime to
    ''' be online-capable and ready, otherwise it throws. Without a company, it captures the current
    ''' local license work.
    ''' </summary>
    Public Sub New(company As SilaCloudCompany)
        InitializeComponent()
        _entryProduct = SystemTypeName
        Dim companyName As String
        If company IsNot Nothing Then
            companyName = company.CompanyName
        Else
            ' The local entry prefills the name box from the stored key owner, falling back to an
            ' empty string.
            companyName = If(GlobalVariables.ActivationKeyOwner, String.Empty)
        End If
        _entryCompanyName = companyName
        If company IsNot Nothing Then
            If Not SilaCloudRuntime.SupportsOnline OrElse Not SilaCloudRuntime.IsReady Then
                Throw New InvalidOperationException("اختر الشركة السحابية أولًا.")
            End If
            _cloudCompanyId = company.CompanyId
            _cloudTenantId = SilaCloudRuntime.Profile.TenantId
            _cloudGeneration = SilaCloudRuntime.ActivationContextVersion
            ' Cloud activation runs inside an already running session, so cancelling must not exit
            ' the application and success must not restart it.
            CloseApplicationOnCancel = False
            RestartApplicationAfterActivation = False
        Else
            _entryWork = SilaActivationRuntime.CaptureLicenseWork()
        End If
        ' Layout is built last because it reads CloudEntry and _entryProduct to choose the
        ' captions and to hide device-only buttons.
        ConfigureUnifiedLayout()
    End Sub

    ''' <summary>
    ''' The entry counts as cloud exactly when a company id was captured; Guid.Empty means a local
    ''' device entry.
    ''' </summary>
    Private ReadOnly Property CloudEntry As Boolean
        Get
            Return _cloudCompanyId <> Guid.Empty
        End Get
    End Property

    ''' <summary>
    ''' Returns False whenever the context captured at construction no longer matches the runtime.
    ''' Callers use it to refuse actions or to discard results after an await.
    ''' </summary>
    Private Function EntryContextCurrent() As Boolean
        If Not String.Equals(_entryProduct, SystemTypeName, StringComparison.Ordinal) Then
            Return False
        End If
        If CloudEntry Then
            ' A cloud entry stays current only if the runtime is online and ready, the activation
            ' context version and tenant are unchanged, and the company is still in the profile's
            ' list.
            Return SilaCloudRuntime.IsOnline AndAlso
                   SilaCloudRuntime.IsReady AndAlso
                   SilaCloudRuntime.ActivationContextVersion = _cloudGeneration AndAlso
                   SilaCloudRuntime.Profile.TenantId = _cloudTenantId AndAlso
                   SilaCloudRuntime.Profile.Companies.Any(Function(c) c.CompanyId = _cloudCompanyId)
        End If
        ' A local entry is valid only while the cloud runtime is offline and SilaActivationRuntime
        ' still regards the captured work as current.
        Return Not SilaCloudRuntime.IsOnline AndAlso
               SilaActivationRuntime.IsLicenseWorkCurrent(_entryWork)
    End Function

    ''' <summary>
    ''' Builds the whole visual layout in code. It hides every designer control, then re-parents the
    ''' needed ones into a new shell table with content, action and footer rows.
    ''' </summary>
    Private Sub ConfigureUnifiedLayout()
        SuspendLayout()
        ' Anything not moved into the new shell stays hidden. TXTPASSWORD stays hidden on purpose,
        ' and its text is forced empty.
        For Each control As Control In Controls
            control.Visible = False
        Next

        ' The window title and brand caption differ only by whether the product is PelvatixName.
        Text = If(_entryProduct = PelvatixName, "ASAS ERP — التفعيل", "سيلا ERP — التفعيل")
        SilaEntryDialogLayout.Configure(Me)

        Dim shell As New TableLayoutPanel() With {
            .Name = "ActivationShell",
            .Dock = DockStyle.Fill,
            .Padding = New Padding(16),
            .ColumnCount = 1,
            .RowCount = 3,
            .RightToLeft = RightToLeft.Yes
        }
        shell.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        ' Shell rows: the content fills the space, the actions start at 58 px
        ' (ArrangeActivationActions later rewrites this height), and the footer is 22 px.
        shell.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        shell.RowStyles.Add(New RowStyle(SizeType.Absolute, 58))
        shell.RowStyles.Add(New RowStyle(SizeType.Absolute, 22))

        Dim content As New TableLayoutPanel() With {
            .Name = "ActivationContent",
            .Dock = DockStyle.Fill,
            .Margin = New Padding(0),
            .ColumnCount = 2,
            .RowCount = 1,
            .RightToLeft = RightToLeft.Yes
        }
        ' The brand column is fixed at 184 px and the input fields take the rest.
        content.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 184))
        content.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        content.RowStyles.Add(New RowStyle(SizeType.Percent, 100))

        _brandPanel = New TableLayoutPanel() With {
            .Name = "ActivationBrand",
            .Dock = DockStyle.Fill,
            .Padding = New Padding(16),
            .Margin = New Padding(0),
            .ColumnCount = 1,
            .RowCount = 5
        }
        _brandPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        ' A negative entry stands for a percent-100 filler row. Rows 74, 70 and 54 are fixed, the
        ' fourth row absorbs spare height, and the last row is 32 px. The mode label in row 4
        ' therefore stays at the bottom.
        For Each height As Single In New Single() {74, 70, 54, -1, 32}
            _brandPanel.RowStyles.Add(New RowStyle(If(height < 0, SizeType.Percent, SizeType.Absolute), If(height < 0, 100, height)))
        Next
        PictureBox3.Dock = DockStyle.Fill
        PictureBox3.SizeMode = PictureBoxSizeMode.Zoom
        PictureBox3.Margin = New Padding(4, 4, 4, 12)
        _brandPanel.Controls.Add(PictureBox3, 0, 0)
        Dim brandTitle = EntryLabel("ActivationTitle", "تفعيل" & vbCrLf & If(_entryProduct = PelvatixName, "ASAS ERP", "سيلا ERP"), 17, True)
        _brandPanel.Controls.Add(brandTitle, 0, 1)
        _brandPanel.Controls.Add(EntryLabel("ActivationHint", "أدخل كود التفعيل" & vbCrLf & "للمتابعة إلى شركتك.", 10), 0, 2)
        _brandPanel.Controls.Add(EntryLabel("ActivationMode", If(CloudEntry, "شركة سحابية", "تفعيل هذا الجهاز"), 10), 0, 4)
        content.Controls.Add(_brandPanel, 0, 0)

        Dim fields As New TableLayoutPanel() With {
            .Name = "ActivationFields",
            .Dock = DockStyle.Fill,
            .Padding = New Padding(0, 0, 20, 0),
            .Margin = New Padding(0),
            .ColumnCount = 1,
            .RowCount = 4,
            .RightToLeft = RightToLeft.Yes
        }
        fields.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        ' Three fixed 58 px rows hold name, code and serial, and the fourth row gives the status
        ' panel the remaining height.
        For row = 0 To 2
            fields.RowStyles.Add(New RowStyle(SizeType.Absolute, 58))
        Next
        fields.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        AddEntryRow(fields, 0, "اسم الشركة / العميل", EntryEditor(TXTUSERNAME))
        AddEntryRow(fields, 1, "كود التفعيل", EntryEditor(txtonlinekey))

        ' The serial row is laid out left-to-right so the read-only serial and its 76 px copy
        ' button keep a fixed order regardless of the form's right-to-left setting.
        Dim serialRow As New TableLayoutPanel() With {
            .Name = "ActivationSerialRow",
            .Dock = DockStyle.Fill,
            .ColumnCount = 2,
            .RowCount = 1,
            .RightToLeft = RightToLeft.No,
            .Margin = New Padding(0)
        }
        serialRow.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        serialRow.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 76))
        serialRow.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        _copySerial = New DevExpress.XtraEditors.SimpleButton() With {
            .Text = "نسخ"
        }
        _copySerial.Dock = DockStyle.Fill
        _copySerial.Name = "BtnCopySerial"
        _copySerial.Margin = New Padding(6, 0, 0, 0)
        serialRow.Controls.Add(EntryEditor(TextSrial), 0, 0)
        serialRow.Controls.Add(_copySerial, 1, 0)
        AddEntryRow(fields, 2, "سيريال الجهاز", serialRow)

        _statusPanel = New Panel() With {
            .Name = "ActivationStatusPanel",
            .Dock = DockStyle.Fill,
            .Padding = New Padding(12, 6, 12, 6),
            .Margin = New Padding(0, 8, 0, 0)
        }
        _entryStatus = EntryLabel("ActivationStatus", "أدخل كود التفعيل للمتابعة.", 10)
        _statusPanel.Controls.Add(_entryStatus)
        fields.Controls.Add(_statusPanel, 0, 3)
        content.Controls.Add(fields, 1, 0)
        shell.Controls.Add(content, 0, 0)

        Dim actions As New TableLayoutPanel() With {
            .Name = "ActivationActions",
            .Dock = DockStyle.Fill,
            .ColumnCount = 6,
            .RowCount = 1,
            .RightToLeft = RightToLeft.Yes,
            .Margin = New Padding(0, 12, 0, 4)
        }
        actions.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        ' These are the initial six columns, using the same negative-means-filler convention.
        ' ArrangeActivationActions replaces them with measured percentages as soon as the panel
        ' has a width.
        For Each width As Single In New Single() {146, 136, 128, -1, 146, 90}
            actions.ColumnStyles.Add(New ColumnStyle(If(width < 0, SizeType.Percent, SizeType.Absolute), If(width < 0, 100, width)))
        Next

        _refreshButton = New DevExpress.XtraEditors.SimpleButton() With {
            .Text = "تحديث الاشتراك"
        }
        _refreshButton.Name = "BtnRefreshLicense"
        SimpleButton4.Text = "تفعيل"
        SimpleButton3.Text = "إغلاق"
        BtnDeleteLicense.Text = "إلغاء تفعيل الجهاز"
        ' Buttons are added in this order, and ArrangeActivationActions places them in the same
        ' sequence when it re-flows them.
        actions.Controls.Add(SimpleButton4, 0, 0)
        actions.Controls.Add(_refreshButton, 1, 0)
        actions.Controls.Add(BtnSupport, 2, 0)
        actions.Controls.Add(BtnRepairThisDevice, 3, 0)
        actions.Controls.Add(BtnDeleteLicense, 4, 0)
        actions.Controls.Add(SimpleButton3, 5, 0)
        shell.Controls.Add(actions, 0, 1)

        lbllogo.Dock = DockStyle.Fill
        lbllogo.TextAlign = ContentAlignment.MiddleCenter
        lbllogo.Font = New Font("Segoe UI", 8)
        shell.Controls.Add(lbllogo, 0, 2)
        Controls.Add(shell)

        For Each field In {TXTUSERNAME, TextSrial, txtonlinekey}
            field.Visible = True
            field.Multiline = False
            field.Font = New Font("Segoe UI", 11)
            ' The serial box is read-only and is left out of tabbing, so Tab moves only between
            ' the name and the code.
            field.TabStop = field IsNot TextSrial
        Next
        txtonlinekey.Font = New Font("Consolas", 11)
        TextSrial.Font = New Font("Consolas", 9.5!)
        TextSrial.ReadOnly = True
        TextSrial.RightToLeft = RightToLeft.No
        txtonlinekey.RightToLeft = RightToLeft.No
        ' The 75-character limit bounds raw typing. The formatter in txtonlinekey_TextChanged only
        ' regroups input that reduces to at most 20 letters or digits.
        txtonlinekey.MaxLength = 75
        TXTPASSWORD.Visible = False
        TXTPASSWORD.TabStop = False
        TXTPASSWORD.Text = String.Empty
        TXTUSERNAME.TabIndex = 0
        txtonlinekey.TabIndex = 1

        ' All seven buttons are reset to the default look and feel, with colour overrides switched
        ' off, so ApplyEntryTheme and SilaEntryDialogLayout.Primary control their colours.
        For Each button In {SimpleButton4, _refreshButton, SimpleButton3, BtnSupport, BtnDeleteLicense, BtnRepairThisDevice, _copySerial}
            button.Dock = DockStyle.Fill
            button.Visible = True
            button.AllowFocus = True
            button.Margin = New Padding(3, 0, 3, 0)
            button.Cursor = Cursors.Hand
            button.ImageOptions.SvgImageSize = New Size(18, 18)
            button.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
            button.LookAndFeel.UseDefaultLookAndFeel = True
            button.Appearance.Options.UseForeColor = False
            button.Appearance.Options.UseBackColor = False
            button.AppearanceHovered.Options.UseForeColor = False
            button.AppearanceHovered.Options.UseBackColor = False
            button.AppearancePressed.Options.UseForeColor = False
            button.AppearancePressed.Options.UseBackColor = False
            button.Appearance.Font = New Font("Segoe UI", 10)
        Next
        ' These calls only record path data. The icons appear when ApplyEntryTheme runs below, so
        ' they must be registered before that call.
        SetEntryIcon(SimpleButton4, "M12 3 20 6v6c0 5-8 9-8 9S4 17 4 12V6z M8 12l3 3 5-6")
        SetEntryIcon(_refreshButton, "M20 7v5h-5 M4 17v-5h5 M5 8a8 8 0 0 1 13-3l2 3 M19 16A8 8 0 0 1 6 19l-2-3")
        SetEntryIcon(BtnDeleteLicense, "M4 7h16 M9 7V4h6v3 M6 7l1 14h10l1-14 M10 10v8 M14 10v8")
        SetEntryIcon(_copySerial, "M9 8h11v13H9z M15 8V3H4v13h5")
        SetEntryIcon(SimpleButton3, "m6 6 12 12 M18 6 6 18")
        SetEntryIcon(BtnSupport, "M4 13v-2a8 8 0 0 1 16 0v2 M4 11H2v7h4v-7z M20 11h2v7h-4v-7z M20 18v3h-7")
        PictureBox3.Visible = True
        lbllogo.Visible = True
        ' Device reset and repair do not apply to a cloud company, so those buttons are hidden for
        ' cloud entries.
        BtnDeleteLicense.Visible = Not CloudEntry
        BtnRepairThisDevice.Visible = Not CloudEntry

        AddHandler _copySerial.Click, Sub() CopySerialToClipboard()
        AddHandler _refreshButton.Click, AddressOf RefreshEntryLicense
        ' Re-theming on each skin change repaints the SVG icons in the new text colour.
        AddHandler LookAndFeel.StyleChanged, Sub() ApplyEntryTheme()
        ApplyEntryTheme()
        SilaEntryDialogLayout.Primary(SimpleButton4)

        ' The action bar is re-flowed whenever its size, or any button's font or text, changes.
        AddHandler actions.SizeChanged, Sub() ArrangeActivationActions(shell, actions)
        For Each action In {SimpleButton4, _refreshButton, BtnSupport, BtnRepairThisDevice, BtnDeleteLicense, SimpleButton3}
            AddHandler action.FontChanged, Sub() ArrangeActivationActions(shell, actions)
            AddHandler action.TextChanged, Sub() ArrangeActivationActions(shell, actions)
        Next
        ' Enter triggers activation and Escape triggers the close button. Both still go through
        ' the busy checks in their click handlers.
        AcceptButton = SimpleButton4
        CancelButton = SimpleButton3
        ResumeLayout(True)
        ' Runs once after ResumeLayout so the bar gets measured columns even if no SizeChanged
        ' event fires.
        ArrangeActivationActions(shell, actions)
    End Sub

    ''' <summary>
    ''' Re-flows the six action buttons into 6x1 when their measured widths fit the panel, otherwise
    ''' into 3x2. Columns get percentage widths proportional to the widest button in each column,
    ''' and the shell's action row is resized to the number of rows.
    ''' </summary>
    Private Sub ArrangeActivationActions(shell As TableLayoutPanel, primary As TableLayoutPanel)
        ' Skips work before the panel has a width, and skips re-entry caused by the shell row
        ' change below.
        If _actionLayoutBusy OrElse primary.ClientSize.Width <= 0 Then
            Return
        End If
        _actionLayoutBusy = True
        Try
            Dim actions = New DevExpress.XtraEditors.SimpleButton() {SimpleButton4, _refreshButton, BtnSupport, BtnRepairThisDevice, BtnDeleteLicense, SimpleButton3}
            Dim widths = actions.Select(
                Function(button) CSng(TextRenderer.MeasureText(
                    button.Text, button.Font, New Size(10000, 10000),
                    TextFormatFlags.NoPadding Or TextFormatFlags.SingleLine).Width + button.ImageOptions.SvgImageSize.Width + 24)).ToArray()
            ' Example: widths 102, 120, 90, 80, 130 and 70 sum to 592. On a 560 px panel that
            ' gives 3 columns and 2 rows; on 600 px it gives 6 columns in one row.
            Dim columns = If(widths.Sum() <= primary.ClientSize.Width, 6, 3)
            Dim rows = actions.Length \ columns
            primary.SuspendLayout()
            primary.ColumnCount = columns
            primary.RowCount = rows
            primary.ColumnStyles.Clear()
            primary.RowStyles.Clear()
            Dim total = 0.0F
            Dim columnWidths(0 To columns - 1) As Single
            For column = 0 To columns - 1
                For row = 0 To rows - 1
                    ' With 3 columns, column c takes the larger of widths c and c+3. For the
                    ' example, that is max(102,80)=102, max(120,130)=130 and max(90,70)=90, for a
                    ' total of 322.
                    columnWidths(column) = Math.Max(columnWidths(column), widths(row * columns + column))
                Next
                total += columnWidths(column)
            Next
            For column = 0 To columns - 1
                ' Proportional percentages: for the example, 102/322 = 31.7%, 130/322 = 40.4% and
                ' 90/322 = 28.0%.
                primary.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100 * columnWidths(column) / total))
            Next
            For row = 0 To rows - 1
                primary.RowStyles.Add(New RowStyle(SizeType.Percent, 100 / rows))
            Next
            For action = 0 To actions.Length - 1
                ' Button i goes to column i Mod columns and row i \ columns, so with 3 columns the
                ' last three buttons form the second row.
                primary.SetColumn(actions(action), action Mod columns)
                primary.SetRow(actions(action), action \ columns)
            Next
            Dim buttonHeight = 42
            ' Each row is at least 42 px, or font height plus 20 if that is larger. For example, 2
            ' rows at 42 plus the panel's 16 px vertical margin gives 100 px. This change resizes
            ' the panel and re-raises SizeChanged, which the busy flag absorbs.
            shell.RowStyles(1).Height = rows * Math.Max(buttonHeight,
                actions.Max(Function(button) button.Font.Height) + 20) + primary.Margin.Vertical
            primary.ResumeLayout(True)
        Finally
            _actionLayoutBusy = False
        End Try
    End Sub

    ''' <summary>
    ''' Wraps an editor in a two-row table: a 22 px caption over the editor, which fills the rest.
    ''' The table is placed in the given row of the fields table.
    ''' </summary>
    Private Shared Sub AddEntryRow(body As TableLayoutPanel, row As Integer, caption As String, editor As Control)
        Dim field As New TableLayoutPanel() With {
            .Name = "ActivationField" & row,
            .Dock = DockStyle.Fill,
            .Margin = New Padding(0, 0, 0, 2),
            .ColumnCount = 1,
            .RowCount = 2
        }
        field.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        field.RowStyles.Add(New RowStyle(SizeType.Absolute, 22))
        field.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        field.Controls.Add(EntryLabel("ActivationCaption" & row, caption, 10), 0, 0)
        field.Controls.Add(editor, 0, 1)
        body.Controls.Add(field, 0, row)
    End Sub

    ''' <summary>
    ''' Builds a single-line label that fills its cell, with near and vertically centred text. The
    ''' strong flag selects the semibold font.
    ''' </summary>
    Private Shared Function EntryLabel(name As String, text As String, size As Single, Optional strong As Boolean = False) As DevExpress.XtraEditors.LabelControl
        Dim label As New DevExpress.XtraEditors.LabelControl() With {
            .Name = name,
            .Text = text,
            .Dock = DockStyle.Fill,
            .AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal,
            .Margin = New Padding(0)
        }
        label.Appearance.Font = New Font(If(strong, "Segoe UI Semibold", "Segoe UI"), size)
        label.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Return label
    End Function

    ''' <summary>
    ''' Puts a borderless text box inside a bordered panel with 10 px side padding. The panel's top
    ''' and bottom padding keep the box vertically centred.
    ''' </summary>
    Private Shared Function EntryEditor(editor As TextBox) As Control
        Dim frame As New Panel() With {
            .Name = editor.Name & "Frame",
            .Dock = DockStyle.Fill,
            .Margin = New Padding(0),
            .Padding = New Padding(10, 0, 10, 0),
            .BorderStyle = BorderStyle.FixedSingle
        }
        editor.BorderStyle = BorderStyle.None
        editor.Dock = DockStyle.Fill
        frame.Controls.Add(editor)
        Dim center As EventHandler = Sub(sender As Object, args As EventArgs)
                                         ' Half of the spare height becomes equal top and bottom
                                         ' padding. For example, a 40 px frame with a 24 px
                                         ' preferred height gives 8 px; a negative result clamps
                                         ' to 0.
                                         Dim vertical = Math.Max(0, (frame.ClientSize.Height - editor.PreferredHeight) \ 2)
                                         ' Padding is reassigned only when it changes. Setting it
                                         ' raises Layout, and that handler calls this same
                                         ' routine.
                                         If frame.Padding.Top <> vertical Then
                                             frame.Padding = New Padding(frame.Padding.Left, vertical, frame.Padding.Right, vertical)
                                         End If
                                     End Sub
        AddHandler frame.Resize, center
        AddHandler editor.FontChanged, center
        AddHandler frame.Layout, Sub(sender, args) center(sender, EventArgs.Empty)
        Return frame
    End Function

    Private Sub SetEntryIcon(button As DevExpress.XtraEditors.SimpleButton, path As String)
        _entryIconPaths(button) = path
    End Sub

    ''' <summary>
    ''' Builds a 24x24 stroke-only SVG from the path data and colour, then loads it into the button.
    ''' It must be rebuilt for every colour change because the colour is embedded in the markup.
    ''' </summary>
    Private Shared Sub PaintEntryIcon(button As DevExpress.XtraEditors.SimpleButton, path As String, color As Color)
        Dim svg = "<svg xmlns='http://www.w3.org/2000/svg' width='24' height='24' viewBox='0 0 24 24'>" &
                  "<path d='" & path & "' fill='none' stroke='" & ColorTranslator.ToHtml(color) &
                  "' stroke-width='1.7' stroke-linecap='round' stroke-linejoin='round'/></svg>"
        Using stream = New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(svg))
            button.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(stream)
        End Using
    End Sub

    ''' <summary>
    ''' Applies the current skin's window colours to the form, the shell, the text fields and the
    ''' footer. It keeps the brand panel in the brand colour with white labels, then repaints every
    ''' registered icon.
    ''' </summary>
    Private Sub ApplyEntryTheme()
        Dim skin = DevExpress.Skins.CommonSkins.GetSkin(CType(LookAndFeel, DevExpress.Skins.ISkinProvider))
        Dim windowColor = skin.Colors.GetColor("Window", SystemColors.Window)
        Appearance.BackColor = windowColor
        Appearance.Options.UseBackColor = True
        BackColor = windowColor
        PictureBox3.BackColor = windowColor
        lbllogo.BackColor = windowColor
        ' Only direct children of the form are visited, so in practice this colours the shell
        ' table; nested tables keep their own background.
        For Each container As Control In Controls
            If TypeOf container Is TableLayoutPanel Then container.BackColor = windowColor
        Next
        For Each field In {TXTUSERNAME, TextSrial, txtonlinekey, TXTPASSWORD}
            field.BackColor = windowColor
            field.ForeColor = skin.Colors.GetColor("WindowText", ForeColor)
        Next
        lbllogo.ForeColor = skin.Colors.GetColor("ControlText", ForeColor)
        ' This can run before the layout exists, and the brand and status panels may still be
        ' Nothing then.
        If _brandPanel IsNot Nothing Then
            _brandPanel.BackColor = SilaEntryDialogLayout.BrandBlue
            For Each label In _brandPanel.Controls.OfType(Of DevExpress.XtraEditors.LabelControl)()
                label.Appearance.ForeColor = Color.White
                label.Appearance.Options.UseForeColor = True
                label.BackColor = SilaEntryDialogLayout.BrandBlue
            Next
            PictureBox3.BackColor = Color.White
        End If
        If _statusPanel IsNot Nothing Then
            _statusPanel.BackColor = skin.Colors.GetColor("Control", SystemColors.Control)
        End If
        ' A window brightness under 0.5 counts as a dark skin, which gets a light red for the
        ' reset button; light skins get a deeper red.
        BtnDeleteLicense.Appearance.ForeColor = If(windowColor.GetBrightness() < 0.5F, Color.FromArgb(255, 155, 155), Color.FromArgb(180, 45, 55))
        BtnDeleteLicense.Appearance.Options.UseForeColor = True
        SilaEntryDialogLayout.Primary(SimpleButton4)
        For Each iconEntry As KeyValuePair(Of DevExpress.XtraEditors.SimpleButton, String) In _entryIconPaths
            ' The primary activate button gets a white icon, the reset button matches its red
            ' text, and all others use the skin's WindowText colour.
            PaintEntryIcon(iconEntry.Key, iconEntry.Value,
                           If(iconEntry.Key Is SimpleButton4, Color.White,
                              If(iconEntry.Key Is BtnDeleteLicense, BtnDeleteLicense.Appearance.ForeColor,
                                 skin.Colors.GetColor("WindowText", ForeColor))))
        Next
    End Sub

    ''' <summary>
    ''' Cloud entries show the company's trial caption, but only while the context is still current;
    ''' a stale cloud entry leaves the status untouched. Local entries show the activation caption
    ''' for the captured work.
    ''' </summary>
    Private Sub ShowEntryStatus()
        If CloudEntry AndAlso EntryContextCurrent() Then
            ' First cannot fail here because EntryContextCurrent has just confirmed the company is
            ' in the profile's list.
            _entryStatus.Text = SilaCloudRuntime.TrialCaption(
                SilaCloudRuntime.Profile.Companies.First(Function(c) c.CompanyId = _cloudCompanyId))
        ElseIf Not CloudEntry Then
            _entryStatus.Text = If(Not String.IsNullOrWhiteSpace(InitialHint) AndAlso _entryWork.Route = SilaLicenseRoute.NoCompany,
                                   InitialHint,
                                   SilaActivationRuntime.ActivationStatusCaption(_entryWork))
        End If
    End Sub

    ''' <summary>
    ''' Returns the exception's message only when it contains at least one character from the
    ''' Unicode Arabic block, U+0600 to U+06FF. Any other message, and a Nothing exception, becomes
    ''' a generic retry message, and only the exception type is traced.
    ''' </summary>
    Private Shared Function SafeStatusText(ex As Exception) As String
        Dim message = (If(ex, New Exception(String.Empty))).Message
        Dim trimmed = If(message, String.Empty).Trim()
        If trimmed.Length > 0 AndAlso trimmed.Any(Function(c) c >= ChrW(&H600) AndAlso c <= ChrW(&H6FF)) Then
            Return trimmed
        End If
        If ex IsNot Nothing Then
            Trace.WriteLine("Activation entry failure hidden from status. ErrorType=" & ex.GetType().Name)
        End If
        Return "تعذر إكمال العملية. تحقق من الإنترنت ثم أعد المحاولة."
    End Function

    ''' <summary>
    ''' Adopts refreshed license work only if the form is alive, the product is unchanged, the
    ''' runtime is still offline, the result carries work, the selection behind the old work is
    ''' still current, and the new work itself is current. Returns False without changing state
    ''' otherwise.
    ''' </summary>
    Private Function AcceptRefreshedEntryWork(result As SilaLicenseRefreshResult) As Boolean
        If IsDisposed OrElse
           Not String.Equals(_entryProduct, SystemTypeName, StringComparison.Ordinal) OrElse
           SilaCloudRuntime.IsOnline OrElse
           result Is Nothing OrElse
           result.LicenseWork Is Nothing OrElse
           Not SilaActivationRuntime.IsLicenseSelectionCurrent(_entryWork) OrElse
           Not SilaActivationRuntime.IsLicenseWorkCurrent(result.LicenseWork) Then
            Return False
        End If
        _entryWork = result.LicenseWork
        Return True
    End Function
    ''' <summary>
    ''' On load, fills in the branding, the device serial and its tooltip, and the prefilled name.
    ''' It then refreshes buttons and status and may auto-start an activation handed over from an
    ''' earlier step.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Only the VelratoName and PelvatixName products replace the designer logo and footer
        ' text.
        If SystemTypeName = VelratoName Then
            PictureBox3.Image = My.Resources.Velrato_Logo
            lbllogo.Text = "© " & Now.Year & " VELRATO Technology. All Rights Reserved"
        ElseIf SystemTypeName = PelvatixName Then
            PictureBox3.Image = My.Resources.Pelvatix_logo_side
            lbllogo.Text = "© " & Now.Year & " Pelvatix Company. All Rights Reserved"
        End If

        ConfigureSupportButton()
        Me.Opacity = 1
        ' The fade-in timer is switched off and the form shown fully opaque immediately.
        Me.TrmFadeIn.Enabled = False
        ErrorProvider1.Clear()
        ' The serial box shows the display form of the current device fingerprint, which is the
        ' value the copy button places on the clipboard.
        TextSrial.Text = SilaDeviceIdentity.DisplaySerial(SilaActivationRuntime.GetCurrentDeviceFingerprint())
        Dim identity = SilaDeviceIdentity.Current()
        If identity IsNot Nothing AndAlso _copySerial IsNot Nothing Then
            _copySerial.ToolTip = "ينسخ السيريال. مكونات البصمة: " & String.Join("+", identity.Parts)
        End If
        TXTUSERNAME.Text = _entryCompanyName
        TXTUSERNAME.ReadOnly = CloudEntry
        txtonlinekey.Text = ""
        TXTPASSWORD.Text = ""
        TXTUSERNAME.Focus()
        ActiveControl = TXTUSERNAME
        ' Button states are set before the status text and before the pending-activation check, so
        ' a posted activation click finds the activate button enabled.
        UpdateEntryActions()
        ShowEntryStatus()
        TryStartPendingActivation()
    End Sub

    ''' <summary>
    ''' Consumes a code left by RunActivationEntryAsync through
    ''' VelratoPendingActivationCode.SetPending, fills it in, and presses Activate. This happens
    ''' only for local entries whose work route is Grouped or Legacy.
    ''' </summary>
    Private Sub TryStartPendingActivation()
        If CloudEntry OrElse _entryWork Is Nothing Then
            Return
        End If
        If _entryWork.Route <> SilaLicenseRoute.Grouped AndAlso _entryWork.Route <> SilaLicenseRoute.Legacy Then
            Return
        End If
        Dim code As String = Nothing, company As String = Nothing
        ' TryTake removes the pending code, so the automatic activation happens at most once per
        ' hand-over.
        If Not VelratoPendingActivationCode.TryTake(code, company) Then
            Return
        End If
        txtonlinekey.Text = code
        ' A company name from the hand-over only fills an empty name box; a name the user typed is
        ' kept.
        If String.IsNullOrWhiteSpace(TXTUSERNAME.Text) AndAlso Not String.IsNullOrWhiteSpace(company) Then
            TXTUSERNAME.Text = company
        End If
        _entryStatus.Text = "استُكمل كود التفعيل من الخطوة السابقة؛ جارٍ المتابعة…"
        ' The click is posted rather than performed inline so it runs after Load finishes. It is
        ' skipped if the form is disposed by then.
        BeginInvoke(New MethodInvoker(Sub()
                                          If Not IsDisposed AndAlso Not Disposing Then
                                              SimpleButton4.PerformClick()
                                          End If
                                      End Sub))
    End Sub

    ''' <summary>
    ''' Runs on the worker thread after discovery. The Grouped outcome activates the selected
    ''' business directly; every other outcome uses the legacy route, which calls
    ''' ActivateCurrentDevice and reads activeflg back. The result reaches the completion handler
    ''' only through the shared fields.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Try
            If _discovery.Response.Outcome = SilaGroupedOutcome.Grouped Then
                Dim grouped = SilaActivationRuntime.ActivateGroupedWithStatus(_discovery, _selectedBusiness)
                activeflg = grouped IsNot Nothing AndAlso grouped.Allowed
                If Not activeflg Then
                    Dim groupedStatus = If(grouped Is Nothing, "", grouped.Status)
                    ' For a BUSINESS_MISMATCH status, the locked business id is recorded so the
                    ' completion handler can show it and copy it to the clipboard. Every other
                    ' failure clears it.
                    _lockedBusinessId = If(groupedStatus = "BUSINESS_MISMATCH",
                                           SilaActivationRuntime.LockedCompanyBusinessId(), Guid.Empty)
                    ActivationErrorMessage = SilaActivationRuntime.GroupedActivationFailureMessage(groupedStatus, _lockedBusinessId)
                End If
            Else
                SilaActivationRuntime.ActivateDiscoveredLegacy(_discovery,
                    Sub() ActivateCurrentDevice(e),
                    Function() activeflg)
            End If
        Catch ex As Exception
            ' Any exception leaves activeflg as it was before the exception, normally False, and
            ' replaces the message with a generic one. Only the exception type is traced.
            ActivationErrorMessage = "تعذر إكمال التفعيل. لم يتغير التفعيل الحالي؛ تحقق من الإنترنت ثم أعد المحاولة."
            Trace.WriteLine("Activation transaction failed: " & ex.GetType().Name)
        End Try
    End Sub
    ''' <summary>
    ''' Legacy device activation, in this order: read the fingerprint, check the internet, open the
    ''' server, and try the modern service. Only when the fallback policy allows does it continue to
    ''' the legacy checks and then to validating and writing the key inside a replacement
    ''' transaction. Every exit path sets activeflg and ActivationErrorMessage.
    ''' </summary>
    Private Sub ActivateCurrentDevice(ByVal e As System.ComponentModel.DoWorkEventArgs)
        Try
            ActivationErrorMessage = ""
            activeflg = False
            Dim currentFingerprint = SilaActivationRuntime.GetCurrentDeviceFingerprint()
            ' Without a fingerprint no device can be bound, so it stops before any network call.
            If String.IsNullOrWhiteSpace(currentFingerprint) Then
                ActivationErrorMessage = "تعذر قراءة سيريال هذا الجهاز. أعد تشغيل البرنامج ثم أعد المحاولة."
                Return
            End If
            If Not Sec_Ref.CheckInternet() Then
                ActivationErrorMessage = "لا يوجد اتصال بالإنترنت. تحقق من الاتصال ثم أعد المحاولة."
                Return
            End If
            If Not Sec_Ref.Openserver(ServerConnectionString, False) Then
                ActivationErrorMessage = "تعذر الاتصال بخدمة التفعيل. تحقق من الإنترنت ثم أعد المحاولة."
                Return
            End If

            Dim modernState As VelratoClientLicenseState = Nothing
            ' The second argument, 8, is passed to the modern service constructor unchanged,
            ' together with the server connection string.
            Dim modernService = New VelratoModernActivationService(ServerConnectionString, 8)
            Dim serviceHandled = modernService.TryActivate(
                My.Settings.ApplicationName_, _enteredCode, currentFingerprint,
                Net.Dns.GetHostName(), TelvaBexVersion, _enteredPassword, modernState, Guid.Empty, Nothing, Guid.Empty)
            If serviceHandled AndAlso modernState IsNot Nothing Then
                ' Local state is written only when the modern result is successful and its
                ' authority decision is Active.
                If modernState.IsSuccessful AndAlso modernState.AuthorityDecision.Kind = SilaLicenseAuthorityKind.Active Then
                    SilaActivationRuntime.SaveModernLicenseState(modernState, _enteredCode, _enteredOwner, UserInfo.Machine_Serial.Value(), True)
                    If Not String.IsNullOrWhiteSpace(_enteredOwner) Then
                        modernService.TryRegisterActivationIdentity(My.Settings.ApplicationName_, _enteredCode, UserInfo.Machine_Serial.Value(), _enteredOwner)
                    End If
                    activeflg = True
                    Return
                End If
                ' A successful response without an Active decision ends here and never falls back
                ' to the legacy route.
                If modernState.IsSuccessful Then
                    ActivationErrorMessage = "لم يكتمل التفعيل. لم يتغير التفعيل الحالي؛ أعد المحاولة لاحقًا."
                    Return
                End If
                ' A failed modern response is logged with its result code and reported with the
                ' service's own message unless the fallback policy allows legacy handling.
                If Not VelratoActivationFallbackPolicy.CanUseLegacy(serviceHandled, modernState, False) Then
                    VelratoActivationLog.Append("Standalone", "Activate", modernState.ResultCode, 0, Nothing)
                    ActivationErrorMessage = VelratoClientLicenseState.GetArabicResultMessage(modernState.ResultCode, modernState.BillingStartsAtUtc)
                    Return
                End If
            End If

            ' The current license counts as modern only when it is flagged modern and its stored
            ' code equals the entered code, trimmed and compared case-insensitively. The fallback
            ' policy uses this to decide whether the legacy route may replace it.
            Dim currentIsModern = GlobalVariables.IsModernLicense AndAlso
                String.Equals(If(GlobalVariables.ActivationKeyCode, "").Trim(), _enteredCode.Trim(), StringComparison.OrdinalIgnoreCase)
            If Not VelratoActivationFallbackPolicy.CanUseLegacy(serviceHandled, modernState, currentIsModern) Then
                ActivationErrorMessage = "تعذر التحقق من هذا الكود. لم يتغير التفعيل الحالي؛ أعد المحاولة أو تواصل مع سيلا."
                Return
            End If

            ' A legacy code already linked online to another device or to a subscription is
            ' refused before any key checks.
            If Not SilaActivationRuntime.IsLegacyCodeUnlinkedOnline(_enteredCode.Trim(), currentFingerprint, Convert.ToString(My.Settings.ApplicationName_).Trim()) Then
                ActivationErrorMessage = "هذا الكود مرتبط بجهاز آخر أو باشتراك. تواصل مع سيلا؛ لم يتغير التفعيل الحالي."
                Return
            End If

            If Not Sec_Ref.CheckIfKey_IS_IN_List(_enteredCode, My.Settings.ApplicationName_) Then
                ActivationErrorMessage = "كود التفعيل غير صحيح. تحقق من كتابته."
                Exit Sub
            End If
            ' When Check_IS_Key_Available returns True, success depends only on
            ' TryRecoverLegacyActivation. Otherwise the key is validated locally and written
            ' below.
            If Sec_Ref.Check_IS_Key_Available(_enteredCode, My.Settings.ApplicationName_) Then
                If SilaActivationRuntime.TryRecoverLegacyActivation(_enteredCode.Trim(), currentFingerprint, Convert.ToString(My.Settings.ApplicationName_).Trim(), True) Then
                    activeflg = True
                    Return
                End If
                ActivationErrorMessage = "هذا الكود مستخدم على جهاز آخر. تواصل مع سيلا."
                Return
            Else
                ' The owner name must pass the legacy name rule before anything is written.
                Dim legacyNameError = VelratoActivationFallbackPolicy.LegacyUserNameError(_enteredOwner)
                If legacyNameError.Length > 0 Then
                    ActivationErrorMessage = legacyNameError
                    Return
                End If
                Sec_Ref.validate.Key = _enteredCode
                Sec_Ref.validate.secretPhase = My.Settings.ApplicationkEYPASSWORD_ & "<SECRET_PHASE_SUFFIX>"
                Dim TrialDays As Integer = 0
                Dim Acttype As String = ""
                Dim TrialDate, ExpDate As Date
                TrialDate = Now
                ExpDate = Now
                If Sec_Ref.validate.IsValid Then
                    ' Feature 0 marks a full version. Otherwise the key is a trial whose length in
                    ' days comes from SetTime.
                    Dim fullVersion As Boolean = Sec_Ref.validate.Features(0)
                    If fullVersion Then
                        Acttype = "Full Version"
                    Else
                        Acttype = "Trail Version"
                        TrialDays = Sec_Ref.validate.SetTime
                        ' Feature 1 starts the trial now. Without it, the trial starts at the
                        ' key's creation date, so a 30-day key created 10 days ago has 20 days
                        ' left.
                        If Sec_Ref.validate.Features(1) Then
                            ExpDate = TrialDate.AddDays(TrialDays)

                        Else
                            TrialDate = Sec_Ref.validate.CreationDate
                            ExpDate = TrialDate.AddDays(TrialDays)
                        End If
                        ' Expiry is judged against the validator's ExpireDate by calendar date,
                        ' not against the ExpDate computed above.
                        If Now.Date > Sec_Ref.validate.ExpireDate.Date Then
                            ActivationErrorMessage = "انتهت صلاحية هذا الكود بتاريخ " & Sec_Ref.validate.ExpireDate.ToString("yyyy/MM/dd") & ". تواصل مع سيلا."
                            Return
                        End If
                    End If
                    Dim Serial As String = UserInfo.Machine_Serial.Value()
                    Dim activationAt = Now
                    Dim writeRequest = New VelratoLegacyActivationWriteRequest() With {
                        .ActivationCode = _enteredCode,
                        .ApplicationCode = My.Settings.ApplicationName_,
                        .UserName = _enteredOwner,
                        .DeviceSerial = Serial,
                        .ActivationType = Acttype,
                        .IsFullVersion = fullVersion,
                        .ActivatedAt = activationAt,
                        .TrialDays = TrialDays,
                        .TrialStartsAt = TrialDate,
                        .TrialExpiresAt = ExpDate
                    }
                    ' The server mark, the JSON activation file and the local readiness check run
                    ' inside one replacement transaction, so a failure in any of them throws out
                    ' of the transaction.
                    SilaActivationRuntime.ExecuteActivationReplacementTransaction(
                        Sub()
                            VelratoLegacyActivationWriter.MarkActivated(Sec_Ref.OnlineServerConn, writeRequest)
                            Dim databaseNow As Date
                            Using utcCommand = New SqlClient.SqlCommand("SELECT SYSUTCDATETIME()", Sec_Ref.OnlineServerConn)
                                ' Timestamps saved in the JSON file use the database's UTC clock,
                                ' marked as UTC, rather than this machine's clock.
                                databaseNow = Date.SpecifyKind(CDate(utcCommand.ExecuteScalar()), DateTimeKind.Utc)
                            End Using
                            JsonActivationHelper.Save_Json_Activation_Info(_enteredCode, Serial, _enteredOwner.Trim(), Acttype, TrialDate, TrialDays, ExpDate, True,
                                                                            activationAt, activationAt, "None", False, "", "", Nothing, databaseNow,
                                                                            databaseNow, 1, 0, 7, 30, 40, "ACTIVE", "LEGACY_OK", "NONE", databaseNow,
                                                                            True, True, Nothing, False, Nothing, False, False)
                            ' The dataset mirror is best-effort: a failure is traced and does not
                            ' fail an activation that has already been saved.
                            Try
                                StoreDataSet.StoredaTable.Rows.Clear()
                                StoreDataSet.Save_Activation_Info(_enteredCode, Serial, _enteredOwner.Trim(), Acttype, CStr(TrialDate),
                                                                 CStr(TrialDays), CStr(ExpDate), True, CStr(activationAt), CStr(activationAt), "None")
                            Catch compatibilityEx As Exception
                                Trace.WriteLine("Activation compatibility mirror write failed after durable commit. ErrorType=" & compatibilityEx.GetType().Name)
                            End Try
                            ' If local license initialization does not reach Ready after saving,
                            ' an InvalidOperationException is thrown; its message is shown to the
                            ' user by the catch at the end of this method.
                            If SilaActivationRuntime.EnsureLocalLicenseInitialized(True, Nothing, False).Status <> SilaLocalLicenseInitializationStatus.Ready Then
                                Throw New InvalidOperationException("تعذر اعتماد بيانات التفعيل المحلية بعد حفظها بصورة موثوقة.")
                            End If
                        End Sub)
                Else
                    ActivationErrorMessage = "كود التفعيل غير صحيح. تحقق من كتابته."
                    Return
                End If
            End If
            ' Reached only after the transaction above returns without throwing.
            activeflg = True
        Catch ex As Exception
            activeflg = False
            Trace.WriteLine("Legacy activation failed. ErrorType=" & ex.GetType().Name)
            ' Only InvalidOperationException messages, such as the readiness failure above, reach
            ' the user; every other exception becomes a generic message.
            ActivationErrorMessage = If(TypeOf ex Is InvalidOperationException AndAlso Not String.IsNullOrWhiteSpace(ex.Message),
                                        ex.Message,
                                        "تعذر إكمال التفعيل. لم يتغير التفعيل الحالي؛ أعد المحاولة، وإن تكرر فتواصل مع سيلا.")
        End Try
    End Sub

    ''' <summary>
    ''' State captured on the UI thread before BackgroundWorker1 starts and read by the worker
    ''' thread. It must not change while the worker is busy.
    ''' </summary>
    Private _discovery As SilaLicenseDiscovery
    Private _selectedBusiness As Guid
    Private _lockedBusinessId As Guid
    Private _enteredCode As String
    Private _enteredPassword As String
    Private _enteredOwner As String

    ''' <summary>
    ''' Runs on the UI thread after the worker finishes. It hides the wait animation, releases the
    ''' server connection used on the legacy route, then shows success (restart or close) or the
    ''' error.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        UserInfo.WaitAnimation.SetControlEnabled(PictureBox1, False)
        UserInfo.WaitAnimation.SetControlVisible(PictureBox1, False)
        ' Only the Ungrouped route opened Sec_Ref's server connection through
        ' ActivateCurrentDevice, so only that route closes and disposes it here. Each step's
        ' failure is traced separately.
        If _discovery IsNot Nothing AndAlso _discovery.Response.Outcome = SilaGroupedOutcome.Ungrouped Then
            Dim connection = Sec_Ref.OnlineServerConn
            If connection IsNot Nothing Then
                Try
                    connection.Close()
                Catch ex As Exception
                    Trace.WriteLine("Activation connection close failed: " & ex.GetType().Name)
                Finally
                    Try
                        connection.Dispose()
                    Catch ex As Exception
                        Trace.WriteLine("Activation connection disposal failed: " & ex.GetType().Name)
                    End Try
                End Try
            End If
        End If

        Try
            If activeflg Then
                Dim successArgs As New DevExpress.XtraEditors.XtraMessageBoxArgs With {.Owner = Me}
                ' The success box closes by itself after 5000 ms and shows a countdown on its only
                ' button.
                successArgs.AutoCloseOptions.Delay = 5000
                successArgs.AutoCloseOptions.ShowTimerOnDefaultButton = True
                successArgs.DefaultButtonIndex = 0
                successArgs.Icon = SystemIcons.Information
                successArgs.Caption = "التفعيل"
                successArgs.Text = If(RestartApplicationAfterActivation,
                            "تم تفعيل الجهاز بنجاح. سيُعاد تشغيل البرنامج الآن.",
                            "تم تفعيل الجهاز بنجاح.")
                successArgs.Buttons = {DialogResult.OK}
                DevExpress.XtraEditors.XtraMessageBox.Show(successArgs).ToString()
                If RestartApplicationAfterActivation Then
                    DialogResult = System.Windows.Forms.DialogResult.OK
                    ' DialogResult is set before the restart so any caller still waiting on the
                    ' dialog sees OK.
                    Application.Restart()
                Else
                    DialogResult = System.Windows.Forms.DialogResult.OK
                    Close()
                End If
            Else
                If ActivationErrorMessage.Trim() <> "" Then
                    ' For a business mismatch, the locked business id is written into the status
                    ' and copied so the user can pass it on. A busy clipboard only skips the
                    ' "copied" note.
                    If _lockedBusinessId <> Guid.Empty Then
                        _entryStatus.Text = "هوية نشاط هذه الشركة: " & _lockedBusinessId.ToString("D")
                        Try
                            Clipboard.SetText(_lockedBusinessId.ToString("D"))
                            _entryStatus.Text &= " (نُسخت)"
                        Catch ex As ExternalException
                            Trace.WriteLine("Activation identity copy skipped: clipboard busy.")
                        End Try
                    End If
                    DevExpress.XtraEditors.XtraMessageBox.Show(Me, ActivationErrorMessage, "التفعيل", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If
        Catch ex As Exception
            Exit Sub
        Finally
            ' Buttons are refreshed in Finally so they are re-enabled whatever happened, unless
            ' the form is already closing.
            If Not IsDisposed AndAlso Not Disposing Then
                UpdateEntryActions()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Asks whether to clean and replace old activation data. The default button is index 1, so
    ''' Enter answers No, and the Showing handler localizes the buttons and flips the box to
    ''' right-to-left.
    ''' </summary>
    Private Function ConfirmActivationReplacement() As Boolean
        Dim args As New DevExpress.XtraEditors.XtraMessageBoxArgs() With {
            .Owner = Me,
            .Caption = "التفعيل",
            .Text = "وُجدت بيانات تفعيل قديمة. هل تريد تنظيفها واستبدالها بالكود الجديد؟ لن تتغير بيانات الشركة أو فواتيرها.",
            .Buttons = {DialogResult.Yes, DialogResult.No},
            .DefaultButtonIndex = 1,
            .Icon = SystemIcons.Question
        }
        AddHandler args.Showing, Sub(sender, e)
                                     e.Buttons(DialogResult.Yes).Text = "نعم"
                                     e.Buttons(DialogResult.No).Text = "لا"
                                     e.MessageBoxForm.RightToLeft = RightToLeft.Yes
                                 End Sub
        Return DevExpress.XtraEditors.XtraMessageBox.Show(args) = DialogResult.Yes
    End Function

    ''' <summary>
    ''' Always writes the outcome message into the status. Only a fully allowed result with no
    ''' cleanup pending gets a simple information box; every other result opens the failure-details
    ''' dialog, with an information icon when the result is allowed but cleanup is still pending,
    ''' and a warning icon otherwise.
    ''' </summary>
    Private Sub ShowReplacementResult(result As SilaActivationReplacementResult)
        Dim message = SilaActivationRuntime.ReplacementOutcomeMessage(result)
        _entryStatus.Text = message
        If result.Allowed AndAlso Not result.CleanupPending Then
            Dim args As New DevExpress.XtraEditors.XtraMessageBoxArgs() With {
                .Owner = Me,
                .Caption = "التفعيل",
                .Text = message,
                .Buttons = {DialogResult.OK},
                .Icon = SystemIcons.Information
            }
            AddHandler args.Showing, Sub(sender, e)
                                         e.Buttons(DialogResult.OK).Text = "موافق"
                                         e.MessageBoxForm.RightToLeft = RightToLeft.Yes
                                     End Sub
            DevExpress.XtraEditors.XtraMessageBox.Show(args)
        Else
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                message,
                VelratoFailureDiagnostics.ActivationFailure(result.Status, result.Failure),
                "Activation.Replacement",
                Me,
                SilaActivationRuntime.ReplacementDiagnosticCode(result),
                If(result.Allowed, MessageBoxIcon.Information, MessageBoxIcon.Warning),
                "")
        End If
    End Sub


    Private Sub SimpleButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton3.Click
        ' While any operation runs, the close button does nothing. FormClosing below blocks the
        ' title-bar close button and Alt+F4 for the same states.
        If _cloudBusy OrElse _discoveryBusy OrElse _suspendInProgress OrElse _supportOpening OrElse BackgroundWorker1.IsBusy Then
            Return
        End If
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
        ' Exiting the application happens only for the standalone entry; the cloud constructor
        ' turns this off.
        If CloseApplicationOnCancel Then
            Application.Exit()
        End If
    End Sub

    ''' <summary>
    ''' Cancels every close while any busy flag is set. Code paths that close the form themselves
    ''' clear their own flag just before calling Close.
    ''' </summary>
    Private Sub frmActivate_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        If _cloudBusy OrElse _discoveryBusy OrElse _suspendInProgress OrElse _supportOpening OrElse BackgroundWorker1.IsBusy Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Activation stays disabled while an activation reset is pending, except for cloud entries and
    ''' VelratoName. The key and name boxes become read-only while busy.
    ''' </summary>
    Private Sub UpdateEntryActions()
        ' Busy is the union of every in-flight operation, including the background worker.
        Dim busy = _cloudBusy OrElse _discoveryBusy OrElse _suspendInProgress OrElse _supportOpening OrElse BackgroundWorker1.IsBusy
        ' While an activation reset is pending, activation stays disabled for local
        ' non-VelratoName entries; the same rule is enforced again at the top of
        ' RunActivationEntryAsync.
        SimpleButton4.Enabled = Not busy AndAlso (CloudEntry OrElse SystemTypeName = VelratoName OrElse Not SilaActivationRuntime.IsActivationResetPending)
        BtnDeleteLicense.Enabled = Not busy AndAlso Not CloudEntry
        SimpleButton3.Enabled = Not busy
        BtnSupport.Enabled = Not busy
        BtnRepairThisDevice.Enabled = Not busy AndAlso Not CloudEntry
        If _refreshButton IsNot Nothing Then
            _refreshButton.Enabled = Not busy
        End If
        txtonlinekey.ReadOnly = busy
        TXTPASSWORD.ReadOnly = busy
        TXTUSERNAME.ReadOnly = busy OrElse CloudEntry
    End Sub

    ''' <summary>
    ''' Opens support according to the product's support route, with _supportOpening held so the
    ''' form cannot close or start other work during the launch. Any failure is traced and shown as
    ''' a generic message.
    ''' </summary>
    Private Sub BtnSupport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnSupport.Click
        If _cloudBusy OrElse _discoveryBusy OrElse _supportOpening OrElse _suspendInProgress OrElse BackgroundWorker1.IsBusy Then
            Exit Sub
        End If
        _supportOpening = True
        UpdateEntryActions()
        Try
            Select Case SilaActivationSupportPolicy.Resolve(SystemTypeName, VelratoName, PelvatixName)
                Case SilaActivationSupportRoute.CentralSupport
                    If CloudEntry Then
                        ZaldaTorRuntime.Open(Me, ZaldaTorEntryPoint.Login)
                        Exit Select
                    End If
                    ' For local entries, the support identity is prepared first; its result is not
                    ' checked, so support opens even if the identity is incomplete.
                    TryPrepareActivationSupportIdentity()
                    ZaldaTorRuntime.Open(Me, ZaldaTorEntryPoint.Login)
                Case SilaActivationSupportRoute.RustDesk
                    If Not OpenActivationRustDesk() Then
                        DevExpress.XtraEditors.XtraMessageBox.Show(Me, "تعذر فتح RustDesk المعتمد. ثبّت حزمة البرنامج الكاملة ثم أعد المحاولة.",
                                            "الدعم الفني", MessageBoxButtons.OK,
                                            MessageBoxIcon.Warning)
                    End If
            End Select
        Catch ex As Exception
            Trace.WriteLine("Activation support launch failed. ErrorType=" & ex.GetType().Name)
            DevExpress.XtraEditors.XtraMessageBox.Show(Me, "تعذر فتح الدعم الفني الآن. أعد المحاولة بعد قليل.", "الدعم الفني",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            _supportOpening = False
            If Not IsDisposed AndAlso Not Disposing Then
                UpdateEntryActions()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Hides the support button when the policy returns None, and chooses captions for the
    ''' remote-desktop route or for the support-request route.
    ''' </summary>
    Private Sub ConfigureSupportButton()
        Dim route = SilaActivationSupportPolicy.Resolve(SystemTypeName, VelratoName, PelvatixName)
        BtnSupport.Visible = route <> SilaActivationSupportRoute.None
        If route = SilaActivationSupportRoute.RustDesk Then
            BtnSupport.Text = "فتح RustDesk"
            BtnSupport.ToolTip = "فتح RustDesk"
        Else
            BtnSupport.Text = "الدعم الفني"
            BtnSupport.ToolTip = "فتح طلب دعم فني"
        End If
    End Sub

    ''' <summary>
    ''' Reloads the local license if the stored key code or machine serial is missing; a reload
    ''' failure is only traced. The serial then falls back to the machine's own value. Returns True
    ''' only when both values end up non-blank.
    ''' </summary>
    Private Function TryPrepareActivationSupportIdentity() As Boolean
        If String.IsNullOrWhiteSpace(GlobalVariables.ActivationKeyCode) OrElse
           String.IsNullOrWhiteSpace(GlobalVariables.MachineSerial) Then
            Try
                SilaActivationRuntime.LoadLocalLicense(True)
            Catch ex As Exception
                Trace.WriteLine("Activation support identity recovery failed. ErrorType=" & ex.GetType().Name)
            End Try
        End If
        If String.IsNullOrWhiteSpace(GlobalVariables.MachineSerial) Then
            GlobalVariables.MachineSerial = UserInfo.Machine_Serial.Value()
        End If
        Return Not String.IsNullOrWhiteSpace(GlobalVariables.ActivationKeyCode) AndAlso
               Not String.IsNullOrWhiteSpace(GlobalVariables.MachineSerial)
    End Function

    ''' <summary>
    ''' Starts the resolved executable through the shell from its own folder. Returns False when it
    ''' is unavailable, or when Process.Start returns Nothing, which can happen with shell
    ''' execution.
    ''' </summary>
    Private Function OpenActivationRustDesk() As Boolean
        Dim resolved = New SilaRustDeskExecutableResolver(Application.StartupPath).Resolve()
        If resolved Is Nothing OrElse Not resolved.IsAvailable Then
            Return False
        End If
        Dim started = Process.Start(New ProcessStartInfo(resolved.ExecutablePath) With {
            .UseShellExecute = True,
            .WorkingDirectory = IO.Path.GetDirectoryName(resolved.ExecutablePath)
        })
        ' Using with a Nothing reference is allowed in Visual Basic; it simply skips disposal.
        Using started
            Return started IsNot Nothing
        End Using
    End Function


    ''' <summary>
    ''' Editing either input clears the validation mark set when the code was missing.
    ''' </summary>
    Private Sub TXTUSERNAME_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXTUSERNAME.TextChanged
        ErrorProvider1.Clear()
    End Sub

    Private Sub txtonlinekey_TextChanged1(sender As Object, e As EventArgs) Handles txtonlinekey.TextChanged
        ErrorProvider1.Clear()
    End Sub

    ''' <summary>
    ''' Raises opacity by 0.05 per tick and stops the timer on reaching full opacity. Form1_Load
    ''' disables this timer, so it only runs if something else enables it.
    ''' </summary>
    Private Sub TrmFadeIn_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrmFadeIn.Tick
        Me.Opacity += 0.05
        If Me.Opacity = 1 Then
            Me.Opacity = 0.99
            Me.TrmFadeIn.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Reformats the key as upper-case letters and digits in groups of five separated by dashes,
    ''' keeping the caret in place. Input that cleans to more than 20 characters is left exactly as
    ''' typed.
    ''' </summary>
    Private Sub txtonlinekey_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtonlinekey.TextChanged
        Dim originalCursor = txtonlinekey.SelectionStart
        Dim cleanedText = Regex.Replace(txtonlinekey.Text.ToUpper(), "[^A-Z0-9]", "")
        If cleanedText.Length > 20 Then
            Exit Sub
        End If
        Dim formattedText As New System.Text.StringBuilder()
        For i As Integer = 0 To cleanedText.Length - 1
            If i > 0 AndAlso i Mod 5 = 0 Then
                formattedText.Append("-")
            End If
            formattedText.Append(cleanedText(i))
        Next
        Dim newPosition As Integer = originalCursor
        ' Caret correction: for example, typing "abcde1" with the caret at 6 gives "ABCDE-1", with
        ' 0 dashes before the caret originally and 1 within the first 6 formatted characters, so
        ' the caret moves to 7, the end.
        Dim originalDashesBeforeCursor = txtonlinekey.Text.Take(originalCursor).Count(Function(c) c = "-")
        Dim newDashesBeforeCursor = formattedText.ToString().Take(newPosition).Count(Function(c) c = "-")
        newPosition = originalCursor + (newDashesBeforeCursor - originalDashesBeforeCursor)
        ' The handler is detached while Text is assigned so the assignment does not re-enter this
        ' formatter. The other TextChanged handler still runs.
        RemoveHandler txtonlinekey.TextChanged, AddressOf txtonlinekey_TextChanged
        txtonlinekey.Text = formattedText.ToString()
        ' The caret position is clamped to the text length, because the cleaned text can be
        ' shorter than the caret offset.
        If newPosition <= txtonlinekey.Text.Length Then
            txtonlinekey.SelectionStart = newPosition
        Else
            txtonlinekey.SelectionStart = txtonlinekey.Text.Length
        End If
        AddHandler txtonlinekey.TextChanged, AddressOf txtonlinekey_TextChanged
    End Sub

    ''' <summary>
    ''' Copies the displayed serial; an empty box does nothing. A busy clipboard leaves a status
    ''' hint instead of throwing.
    ''' </summary>
    Private Sub CopySerialToClipboard()
        If TextSrial.TextLength = 0 Then Return
        Try
            Clipboard.SetText(TextSrial.Text)
        Catch ex As ExternalException
            _entryStatus.Text = "الحافظة مشغولة؛ حدد السيريال وانسخه يدويًا."
        End Try
    End Sub


    ''' <summary>
    ''' Promotes the cloud company with the entered code inside a runtime activation interaction,
    ''' then re-checks the context. A changed context becomes a cancellation message; other errors
    ''' go through SafeStatusText.
    ''' </summary>
    Private Async Function ActivateCloudEntry() As Task
        If _cloudBusy OrElse Not EntryContextCurrent() Then
            Return
        End If
        _cloudBusy = True
        UpdateEntryActions()
        _entryStatus.Text = "جارٍ التحقق من الكود…"
        Try
            Using cloudUse = SilaCloudRuntime.BeginActivationInteraction(Me)
                Await SilaCloudRuntime.PromoteAsync(_cloudCompanyId, txtonlinekey.Text, TXTPASSWORD.Text, _entryCancellation.Token)
            End Using
            ' The company list or tenant may have changed during the await; throwing here reuses
            ' the cancellation message instead of reporting success for the wrong company.
            If Not EntryContextCurrent() Then
                Throw New OperationCanceledException()
            End If
            ShowEntryStatus()
            DialogResult = System.Windows.Forms.DialogResult.OK
            ' The busy flag is cleared before Close because FormClosing cancels while it is set.
            _cloudBusy = False
            Me.Close()
        Catch ex As OperationCanceledException
            _entryStatus.Text = "تغيرت الشركة أو أُلغي الطلب. أعد فتح التفعيل للشركة المطلوبة."
        Catch ex As Exception
            _entryStatus.Text = SafeStatusText(ex)
        Finally
            _cloudBusy = False
            If Not IsDisposed Then
                UpdateEntryActions()
            End If
        End Try
    End Function

    Private _discoveryBusy As Boolean

    ''' <summary>
    ''' For VelratoName outside cloud entry, repair runs the normal activation with repair set,
    ''' which can refill the saved code. Other products need a chosen company route.
    ''' </summary>
    Private Async Sub RepairThisDevice_Click(sender As Object, e As EventArgs) Handles BtnRepairThisDevice.Click
        ' For a local VelratoName entry, repair is the normal activation with repair mode on,
        ' which can refill an empty code from the saved one. That method does its own busy checks.
        If Not CloudEntry AndAlso SystemTypeName = VelratoName Then
            Await RunActivationEntryAsync(True)
            Return
        End If
        If CloudEntry OrElse _cloudBusy OrElse _discoveryBusy OrElse _suspendInProgress OrElse _supportOpening OrElse BackgroundWorker1.IsBusy OrElse Not EntryContextCurrent() Then
            Return
        End If
        ' Repair needs a known company route; NoCompany and Unknown only get an instruction in the
        ' status.
        If _entryWork.Route = SilaLicenseRoute.NoCompany OrElse _entryWork.Route = SilaLicenseRoute.Unknown Then
            _entryStatus.Text = "اختر الشركة ثم اضغط «أصلح هذا الجهاز»."
            Return
        End If
        _cloudBusy = True
        UpdateEntryActions()
        _entryStatus.Text = "جارٍ التحقق من هوية الجهاز وإصلاح التفعيل…"
        Try
            ' Repair runs off the UI thread. Its message is shown only if AcceptRefreshedEntryWork
            ' takes the new work, so a stale result is silently dropped.
            Dim result = Await Task.Run(Function() SilaActivationRuntime.RepairThisDevice(_entryWork))
            If AcceptRefreshedEntryWork(result) Then
                _entryStatus.Text = result.Message
            End If
        Catch ex As Exception
            ' Failures are captured for diagnostics, and the user is told to send the support
            ' report.
            VelratoFailureDiagnostics.Capture(ex, "Activation.Repair", "", Nothing)
            _entryStatus.Text = "تعذر إكمال الإصلاح. انسخ تقرير الدعم من «بيانات التفعيل» وأرسله إلى سيلا."
        Finally
            _cloudBusy = False
            If Not IsDisposed Then
                UpdateEntryActions()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the subscription: a cloud entry refreshes the runtime and re-reads its caption if
    ''' still current; a local entry runs an online refresh off the UI thread and adopts the
    ''' returned work.
    ''' </summary>
    Private Async Sub RefreshEntryLicense(sender As Object, e As EventArgs)
        If _cloudBusy OrElse _discoveryBusy OrElse _suspendInProgress OrElse _supportOpening OrElse BackgroundWorker1.IsBusy Then
            Return
        End If
        If Not EntryContextCurrent() Then
            _entryStatus.Text = "تغيرت الشركة؛ أعد فتح شاشة التفعيل."
            Return
        End If
        _cloudBusy = True
        UpdateEntryActions()
        Try
            If CloudEntry Then
                Await SilaCloudRuntime.RefreshAsync(_entryCancellation.Token)
                If EntryContextCurrent() Then
                    ShowEntryStatus()
                End If
            Else
                ' Only Success or Unchanged results reload the status caption. Other results
                ' show just their message.
                Dim refreshed = Await Task.Run(Function() SilaActivationRuntime.TryRefreshLicenseOnline(SilaLicenseRefreshMode.Manual, 8, _entryWork))
                If AcceptRefreshedEntryWork(refreshed) Then
                    _entryStatus.Text = refreshed.Message
                    If refreshed.Status = SilaLicenseRefreshStatus.Success OrElse
                       refreshed.Status = SilaLicenseRefreshStatus.Unchanged Then
                        ShowEntryStatus()
                    End If
                End If
            End If
        Catch ex As Exception
            _entryStatus.Text = SafeStatusText(ex)
        Finally
            _cloudBusy = False
            If Not IsDisposed Then
                UpdateEntryActions()
            End If
        End Try
    End Sub

    Private Async Sub SimpleButton4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton4.Click
        Await RunActivationEntryAsync(False)
    End Sub

    ''' <summary>
    ''' Main activation flow. It checks busy state and context, optionally fills the saved code for
    ''' repair, and requires a code. It then either promotes the cloud company or discovers the code
    ''' online and branches on the outcome. Every path ends by clearing _discoveryBusy in Finally.
    ''' </summary>
    Private Async Function RunActivationEntryAsync(repair As Boolean) As Task
        If _cloudBusy OrElse _discoveryBusy OrElse _suspendInProgress OrElse _supportOpening OrElse BackgroundWorker1.IsBusy OrElse
           (Not CloudEntry AndAlso SystemTypeName <> VelratoName AndAlso SilaActivationRuntime.IsActivationResetPending) Then
            Return
        End If
        If Not EntryContextCurrent() Then
            _entryStatus.Text = "تغيرت الشركة؛ أعد فتح شاشة التفعيل."
            Return
        End If
        If repair AndAlso String.IsNullOrWhiteSpace(txtonlinekey.Text) Then
            ' In repair mode an empty code box is filled from the code saved for the current work,
            ' looked up off the UI thread.
            txtonlinekey.Text = Await Task.Run(Function() SilaActivationRuntime.SavedCodeForRepair(_entryWork))
        End If
        If String.IsNullOrWhiteSpace(txtonlinekey.Text) Then
            ErrorProvider1.SetError(txtonlinekey, "أدخل كود التفعيل")
            txtonlinekey.Focus()
            Return
        End If
        If CloudEntry Then
            Await ActivateCloudEntry()
            Return
        End If
        ' Inputs are copied into fields before any await, because the background worker reads
        ' these fields rather than the text boxes.
        _enteredCode = txtonlinekey.Text
        _enteredPassword = String.Empty
        _enteredOwner = TXTUSERNAME.Text
        ' A local copy of the work lets each await be followed by an IsLicenseWorkCurrent check
        ' against the work this attempt started with.
        Dim work = _entryWork
        _discoveryBusy = True
        activeflg = False
        ActivationErrorMessage = ""
        _lockedBusinessId = Guid.Empty
        _selectedBusiness = Guid.Empty
        Try
            UpdateEntryActions()
            ' Network work runs off the UI thread.
            _discovery = Await Task.Run(Function() SilaActivationRuntime.DiscoverActivation(work, _enteredCode, _enteredPassword))
            ' If the license state changed during discovery, the attempt ends silently without
            ' showing a result.
            If Not SilaActivationRuntime.IsLicenseWorkCurrent(work) Then
                Return
            End If
            If _discovery.Response.Outcome = SilaGroupedOutcome.Grouped Then
                ' Grouped code with no company open: instead of activating, the user is offered to
                ' create the subscription's company, unless one of its businesses already exists
                ' locally.
                If work.Route = SilaLicenseRoute.NoCompany OrElse work.Route = SilaLicenseRoute.Unknown Then
                    ' No company is selected yet: make sure the subscription's company does not
                    ' already exist locally before offering to create it.
                    Try
                        ' The lookup connects with the saved server, user, password and company
                        ' database, using the AccessPort as the port text.
                        Dim groupedRecoveryProfile = New SilaStartupConnectionProfile(
                            My.Settings.server_name, My.Settings.name_sa, My.Settings.pas_sa,
                            My.Settings.Company_db, False)
                        Dim groupedRecoveryConnection = SilaStartupConnectionDefaults.BuildCompanyConnectionString(
                            groupedRecoveryProfile, groupedRecoveryProfile.CompanyDatabase,
                            Convert.ToString(AccessPort))
                        Dim businessExists =
                            Await Task.Run(Function() VelratoCompanyBusinessRegistry.ContainsAnyBusiness(
                                groupedRecoveryConnection,
                                _discovery.Response.Businesses.Select(Function(b) b.BusinessId)))
                        If Not SilaActivationRuntime.IsLicenseWorkCurrent(work) Then
                            Return
                        End If
                        If businessExists Then
                            _entryStatus.Text = "هذه الشركة موجودة بالفعل. أغلق التفعيل واخترها من قائمة الشركات، ثم أدخل الكود داخلها."
                            Return
                        End If
                    Catch ex As Exception
                        VelratoFailureDiagnostics.Capture(ex, "Activation.CompanyLookup", "", Nothing)
                        _entryStatus.Text = "تعذر التحقق من قائمة الشركات. اختر الشركة الموجودة ثم أعد التفعيل؛ لا تنشئ شركة مكررة."
                        Return
                    End Try
                    ' The first business's name is used for the prompt, falling back to a generic
                    ' word when it is missing or blank.
                    Dim groupedName = If(_discovery.Response.Businesses.Count > 0,
                        _discovery.Response.Businesses(0).BusinessName, Nothing)
                    If String.IsNullOrWhiteSpace(groupedName) Then groupedName = "شركتك"
                    If DevExpress.XtraEditors.XtraMessageBox.Show(Me, "هذا كود اشتراك لـ«" & groupedName & "». أنشئ الشركة الآن وسنكمل التفعيل داخلها.",
                                           "التفعيل", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                        ' Hand the code to the company creation step.
                        VelratoPendingActivationCode.SetPending(_enteredCode, groupedName)
                        _discoveryBusy = False
                        ' Yes is the result that tells the caller to go on to company creation;
                        ' the busy flag is cleared first so FormClosing allows the close.
                        DialogResult = System.Windows.Forms.DialogResult.Yes
                        Close()
                    End If
                    Return
                End If
                Dim groupedNames = _discovery.Response.Businesses
                ' A single business is selected automatically; more than one opens a modal picker.
                If groupedNames.Count = 1 Then
                    _selectedBusiness = groupedNames(0).BusinessId
                Else
                    Using groupedPicker As New DevExpress.XtraEditors.XtraForm()
                        groupedPicker.Text = "اختر الشركة من هذا الاشتراك"
                        groupedPicker.Size = New Size(520, 320)
                        groupedPicker.StartPosition = FormStartPosition.CenterParent
                        groupedPicker.RightToLeft = RightToLeft.Yes
                        groupedPicker.RightToLeftLayout = True
                        Dim list As New DevExpress.XtraEditors.ListBoxControl() With {.Dock = DockStyle.Fill}
                        list.Appearance.Font = New Font("Segoe UI", 11)
                        For Each business As VelratoGroupedBusiness In groupedNames
                            list.Items.Add(business.BusinessName & " — " & business.ActivityCode)
                        Next
                        Dim confirm As New DevExpress.XtraEditors.SimpleButton() With {.Text = "تأكيد"}
                        confirm.Dock = DockStyle.Bottom
                        confirm.Height = 42
                        ' Confirm only closes the picker when an item is selected; closing it any
                        ' other way ends the attempt without activating.
                        AddHandler confirm.Click, Sub()
                                                     If list.SelectedIndex >= 0 Then
                                                         groupedPicker.DialogResult = System.Windows.Forms.DialogResult.OK
                                                     End If
                                                 End Sub
                        groupedPicker.Controls.Add(list)
                        groupedPicker.Controls.Add(confirm)
                        list.SelectedIndex = -1
                        If groupedPicker.ShowDialog(Me) <> System.Windows.Forms.DialogResult.OK Then
                            Return
                        End If
                        ' The list items were added in the same order as groupedNames, so the
                        ' selected index maps straight to a business.
                        _selectedBusiness = groupedNames(list.SelectedIndex).BusinessId
                    End Using
                End If
            ElseIf SystemTypeName <> VelratoName AndAlso _discovery.Response.Outcome = SilaGroupedOutcome.Ungrouped AndAlso
               work.Route = SilaLicenseRoute.Grouped Then
                ' A grouped company may only switch to this code when its subscription was deleted.
                Dim deletedDiscovery = _discovery
                ' For a company on a grouped subscription that receives an ungrouped code, it
                ' continues only if the subscription was deleted and the work is still current.
                ' Otherwise the discovery failure message is shown.
                If Not Await Task.Run(Function() SilaActivationRuntime.IsCompanySubscriptionDeleted(deletedDiscovery)) OrElse
                   Not SilaActivationRuntime.IsLicenseWorkCurrent(work) Then
                    DevExpress.XtraEditors.XtraMessageBox.Show(Me,
                        VelratoGroupedActivationService.DiscoveryFailureMessage(_discovery.Response, True),
                        "التفعيل")
                    Return
                End If
                ' The default button is No, so switching the company to the permanent code needs
                ' an explicit Yes.
                If DevExpress.XtraEditors.XtraMessageBox.Show(Me,
                    "كانت هذه الشركة تعمل باشتراك حُذف لدى سيلا، والكود المُدخل كود دائم." & vbCrLf &
                    "هل تريد تفعيل الشركة بهذا الكود الدائم؟ يمكن ربطها باشتراك جديد لاحقًا.",
                    "التفعيل", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
                    Return
                End If
                ' Releasing returns new work, or Nothing on failure. On success, both _entryWork
                ' and the local copy move to it, and the code is discovered again against it.
                Dim releasedWork = Await Task.Run(Function() SilaActivationRuntime.ReleaseCompanyFromDeletedSubscription(deletedDiscovery))
                If releasedWork Is Nothing Then
                    DevExpress.XtraEditors.XtraMessageBox.Show(Me,
                        "تعذر تحويل الشركة الآن. أغلق شاشة التفعيل وافتحها من جديد ثم أعد المحاولة بنفس الكود.",
                        "التفعيل")
                    Return
                End If
                _entryWork = releasedWork
                work = releasedWork
                _discovery = Await Task.Run(Function() SilaActivationRuntime.DiscoverActivation(releasedWork, _enteredCode, _enteredPassword))
                ' The repeated discovery must still be Ungrouped for the released work; anything
                ' else is reported and stops the flow.
                If Not (SilaActivationRuntime.IsLicenseWorkCurrent(releasedWork) AndAlso
                        _discovery.Response.Outcome = SilaGroupedOutcome.Ungrouped) Then
                    DevExpress.XtraEditors.XtraMessageBox.Show(Me,
                        VelratoGroupedActivationService.DiscoveryFailureMessage(_discovery.Response, False),
                        "التفعيل")
                    Return
                End If
            ElseIf _discovery.Response.Outcome <> SilaGroupedOutcome.Ungrouped OrElse
                   (SystemTypeName <> VelratoName AndAlso work.Route = SilaLicenseRoute.Grouped) Then
                If SystemTypeName = VelratoName Then
                    ShowReplacementResult(New SilaActivationReplacementResult() With {
                        .Status = _discovery.Response.ResultCode
                    })
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show(Me,
                        VelratoGroupedActivationService.DiscoveryFailureMessage(_discovery.Response,
                                                                            work.Route = SilaLicenseRoute.Grouped),
                        "التفعيل")
                End If
                Return
            End If

            ' VelratoName activation goes through a prepared replacement plan rather than the
            ' background worker, except for unlinked legacy codes.
            If SystemTypeName = VelratoName Then
                ' The code is validated before any confirmation or cleanup is offered.
                _entryStatus.Text = "جارٍ التحقق من الكود وبيانات التفعيل السابقة…"
                Dim plan = Await Task.Run(Function() SilaActivationRuntime.PrepareActivationReplacement(_discovery, _selectedBusiness))
                If Not SilaActivationRuntime.IsLicenseWorkCurrent(work) Then
                    Return
                End If
                ' A preflight INVALID_KEY on a Legacy or NoCompany route is treated as a legacy
                ' replacement when the code is unlinked online. The online check runs only if the
                ' first two conditions hold.
                Dim legacyReplacement = plan.Preflight.ResultCode = "INVALID_KEY" AndAlso
                    (work.Route = SilaLicenseRoute.Legacy OrElse work.Route = SilaLicenseRoute.NoCompany) AndAlso
                    Await Task.Run(Function() SilaActivationRuntime.IsLegacyCodeUnlinkedOnline(_enteredCode, SilaActivationRuntime.GetCurrentDeviceFingerprint(), "TelvaBex"))
                If legacyReplacement Then
                    ' An unlinked legacy code goes through the ordinary legacy activation.
                    If SilaActivationRuntime.PeekStoredActivation() AndAlso Not ConfirmActivationReplacement() Then
                        Return
                    End If
                    BackgroundWorker1.RunWorkerAsync()
                    Return
                End If
                If Not plan.Preflight.Allowed Then
                    ShowReplacementResult(New SilaActivationReplacementResult() With {
                        .Status = plan.Preflight.ResultCode
                    })
                    Return
                End If
                ' Plans that need confirmation stop here on No and leave activation and company
                ' data unchanged.
                If plan.NeedsConfirmation AndAlso Not ConfirmActivationReplacement() Then
                    _entryStatus.Text = "أُلغي الاستبدال. لم تتغير بيانات التفعيل أو الشركة."
                    Return
                End If
                _entryStatus.Text = "جارٍ حفظ التفعيل وتنظيف البيانات السابقة…"
                Dim result = Await Task.Run(Function() SilaActivationRuntime.ExecuteActivationReplacement(plan, _enteredOwner))
                ' New work from the replacement is adopted even when the result is not allowed, so
                ' later actions use the latest state.
                If result.Work IsNot Nothing Then
                    _entryWork = result.Work
                End If
                ShowReplacementResult(result)
                If result.Allowed Then
                    activeflg = True
                    ' On success the busy flag is cleared before Close so FormClosing allows it.
                    ' When restarting, Close still follows the restart request.
                    _discoveryBusy = False
                    DialogResult = System.Windows.Forms.DialogResult.OK
                    If RestartApplicationAfterActivation Then
                        Application.Restart()
                    End If
                    Close()
                End If
                Return
            End If
            _entryStatus.Text = "جارٍ التفعيل…"
            ' Discovery is done; the worker now owns the attempt, and its IsBusy keeps the buttons
            ' disabled after _discoveryBusy is cleared.
            BackgroundWorker1.RunWorkerAsync()
        Catch ex As Exception
            Trace.WriteLine("Activation discovery failed. ErrorType=" & ex.GetType().Name)
            ' Any exception in the flow is traced by type; VelratoName shows it as a failed
            ' replacement attempt carrying the exception, other products get a generic retry
            ' message.
            If SystemTypeName = VelratoName Then
                ShowReplacementResult(New SilaActivationReplacementResult() With {
                    .Status = "REPLACEMENT_ATTEMPT_FAILED",
                    .Failure = ex
                })
            Else
                DevExpress.XtraEditors.XtraMessageBox.Show(Me, "تعذر التحقق من الكود. تحقق من الإنترنت ثم أعد المحاولة بنفس الكود.",
                                    "التفعيل")
            End If
        Finally
            _discoveryBusy = False
            If Not IsDisposed AndAlso Not Disposing Then
                UpdateEntryActions()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Resets this device's activation after confirmation. It is available only for local entries
    ''' with a current context and no other operation running.
    ''' </summary>
    Private Async Sub BtnDeleteLicense_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDeleteLicense.Click
        If CloudEntry OrElse _cloudBusy OrElse Not EntryContextCurrent() OrElse
           _discoveryBusy OrElse _suspendInProgress OrElse _supportOpening OrElse BackgroundWorker1.IsBusy Then
            Return
        End If
        _suspendInProgress = True
        Try
            UpdateEntryActions()
            ' If the user declines or the reset fails, the form stays open with its inputs
            ' untouched.
            If Not Await VelratoActivationResetUi.ConfirmAndSuspendAsync(Me) Then
                Return
            End If
            activeflg = False
            TXTUSERNAME.Clear()
            txtonlinekey.Clear()
            TXTPASSWORD.Clear()
            ErrorProvider1.Clear()
            ' Cancel is returned so the caller does not treat the reset as an activation; the
            ' suspend flag is cleared first so FormClosing allows the close.
            DialogResult = DialogResult.Cancel
            _suspendInProgress = False
            Close()
        Finally
            _suspendInProgress = False
            If Not IsDisposed AndAlso Not Disposing Then
                UpdateEntryActions()
            End If
        End Try
    End Sub
End Class
