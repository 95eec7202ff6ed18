''' <summary>
''' Collects and checks the input for one of four fiscal-year closing actions, chosen through
''' InputKind before the form loads. On load it shows only the panel for that kind and sets the
''' captions. On confirm it checks only the fields that kind needs and closes with OK only when
''' every check passes. Callers then read RolloverID, ArchiveDatabaseName, Reason, ApprovedIssueID
''' and AdjustmentID, which trim or reparse the editor text on every read, so they reflect whatever
''' the editors hold at that moment.
''' </summary>
Public Class FrmFiscalYearClosingActionInput
    ''' <summary>
    ''' Must be set before the form is shown, because Load reads it once to pick the panel and any
    ''' value outside the four handled kinds makes Load throw.
    ''' </summary>
    Public Property InputKind As SilaFiscalYearClosingActionInputKind
    Public Property DefaultArchiveDatabaseName As String = ""

    ''' <summary>
    ''' The relative 100 column takes whatever width is left after the fixed 190-pixel column, so
    ''' resizing the form changes only the first column's width.
    ''' </summary>
    Private Sub ConfigureTwoColumnTable(ByVal table As DevExpress.Utils.Layout.TablePanel)
        table.Columns.AddRange(New DevExpress.Utils.Layout.TablePanelColumn() {
            New DevExpress.Utils.Layout.TablePanelColumn(DevExpress.Utils.Layout.TablePanelEntityStyle.Relative, 100.0!),
            New DevExpress.Utils.Layout.TablePanelColumn(DevExpress.Utils.Layout.TablePanelEntityStyle.Absolute, 190.0!)})
        table.Dock = System.Windows.Forms.DockStyle.Fill
        table.Padding = New System.Windows.Forms.Padding(18, 14, 18, 14)
        table.RightToLeft = System.Windows.Forms.RightToLeft.Yes
    End Sub

    ''' <summary>
    ''' Auto-size is off and the label fills its cell, so long captions wrap inside the cell instead
    ''' of resizing the label.
    ''' </summary>
    Private Sub ConfigureFieldLabel(ByVal label As DevExpress.XtraEditors.LabelControl, ByVal caption As String)
        label.Appearance.Options.UseTextOptions = True
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.Margin = New System.Windows.Forms.Padding(4)
        label.Text = caption
    End Sub

    ''' <summary>
    ''' The 8-pixel top and bottom margins keep the editor inset from its cell edges, unlike the
    ''' uniform 4-pixel margin used for labels and check boxes.
    ''' </summary>
    Private Sub ConfigureTextEdit(ByVal editor As DevExpress.XtraEditors.TextEdit, ByVal toolTip As String)
        editor.Dock = System.Windows.Forms.DockStyle.Fill
        editor.Margin = New System.Windows.Forms.Padding(4, 8, 4, 8)
        editor.Properties.Appearance.Options.UseTextOptions = True
        editor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        editor.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        editor.ToolTip = toolTip
    End Sub

    Private Sub ConfigureCheckEdit(ByVal editor As DevExpress.XtraEditors.CheckEdit, ByVal caption As String)
        editor.Dock = System.Windows.Forms.DockStyle.Fill
        editor.Margin = New System.Windows.Forms.Padding(4)
        editor.Properties.Appearance.Options.UseTextOptions = True
        editor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        editor.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        editor.Properties.Caption = caption
    End Sub

    ''' <summary>
    ''' The button shows only its 28-pixel icon because its text is cleared, which leaves the
    ''' tooltip as its only description; TabStop False keeps it out of the Tab order.
    ''' </summary>
    Private Sub ConfigureActionButton(ByVal button As DevExpress.XtraEditors.SimpleButton, ByVal dockStyle As System.Windows.Forms.DockStyle, ByVal toolTip As String, ByVal image As DevExpress.Utils.Svg.SvgImage)
        button.Dock = dockStyle
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        button.ImageOptions.SvgImage = image
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(28, 28)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Size = New System.Drawing.Size(51, 41)
        button.TabStop = False
        button.Text = ""
        button.ToolTip = toolTip
    End Sub

    ''' <summary>
    ''' The run number comes from ResumeRunID for the ResumeRun kind and from BuildRunID for every
    ''' other kind, so read it only for those two kinds.
    ''' </summary>
    Public ReadOnly Property RolloverID As Long
        Get
            Dim value As Long = 0
            ' A failed parse leaves 0: "12a", an empty box or a number beyond the Long range all
            ' give 0, and "-5" gives -5; BtnConfirm_Click rejects each of these with its <= 0
            ' check.
            Long.TryParse((If(InputKind = SilaFiscalYearClosingActionInputKind.ResumeRun, ResumeRunID.Text, BuildRunID.Text).Trim()), value)
            Return value
        End Get
    End Property

    ''' <summary>
    ''' Trimming turns a whitespace-only entry into "", which the empty check in BtnConfirm_Click
    ''' then rejects.
    ''' </summary>
    Public ReadOnly Property ArchiveDatabaseName As String
        Get
            Return ReopenDatabaseName.Text.Trim()
        End Get
    End Property

    Public ReadOnly Property Reason As String
        Get
            Return ReopenReason.Text.Trim()
        End Get
    End Property

    ''' <summary>
    ''' Same parse rule as RolloverID: any unparsable text yields 0, which the confirm check treats
    ''' as missing.
    ''' </summary>
    Public ReadOnly Property ApprovedIssueID As Long
        Get
            Dim value As Long = 0
            Long.TryParse(BuildIssueID.Text.Trim(), value)
            Return value
        End Get
    End Property

    Public ReadOnly Property AdjustmentID As Long
        Get
            Dim value As Long = 0
            Long.TryParse(PostAdjustmentID.Text.Trim(), value)
            Return value
        End Get
    End Property

    Private Sub FrmFiscalYearClosingActionInput_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' All four panels are hidden first so that exactly one is visible after the Select Case
        ' picks the current kind.
        PanelResume.Visible = False
        PanelReopen.Visible = False
        PanelBuildAdjustment.Visible = False
        PanelPostAdjustment.Visible = False

        Select Case InputKind
            Case SilaFiscalYearClosingActionInputKind.ResumeRun
                Text = "استكمال عملية إقفال أو ترحيل"
                GroupData.Text = "بيانات العملية المتوقفة"
                DescriptionLabel.Text = "أدخل رقم عملية الإقفال أو الترحيل المتوقفة. سيعرض النظام حالتها ويستكمل فقط الخطوات الآمنة المتاحة دون تكرار المستندات."
                PanelResume.Visible = True
                ResumeRunID.Focus()
            Case SilaFiscalYearClosingActionInputKind.ReopenArchive
                Text = "إعادة فتح سنة مؤرشفة"
                GroupData.Text = "بيانات إعادة فتح الأرشيف"
                DescriptionLabel.Text = "حدد قاعدة السنة المؤرشفة واكتب سبب إعادة فتحها. سيأخذ النظام نسخة احتياطية ثم يعكس قيد الإقفال السابق دون حذفه."
                ' The default fills the field only once, at load; any edit the user makes
                ' afterwards is what ArchiveDatabaseName returns.
                ReopenDatabaseName.Text = DefaultArchiveDatabaseName
                PanelReopen.Visible = True
                ReopenDatabaseName.Focus()
            Case SilaFiscalYearClosingActionInputKind.BuildPriorYearAdjustment
                Text = "تجهيز فرق سنة سابقة"
                GroupData.Text = "ربط الترحيل بالإصدار المصحح"
                DescriptionLabel.Text = "أدخل رقم عملية الترحيل الأصلية ورقم إصدار القوائم المصحح والمعتمد داخل قاعدة الأرشيف لتجهيز فروق السنة السابقة."
                PanelBuildAdjustment.Visible = True
                BuildRunID.Focus()
            Case SilaFiscalYearClosingActionInputKind.PostPriorYearAdjustment
                Text = "اعتماد قيد تصحيح سنة سابقة"
                GroupData.Text = "بيانات التسوية المعتمدة"
                DescriptionLabel.Text = "أدخل رقم التسوية بعد مراجعة الحسابات والمبالغ. سيُنشئ النظام قيد فرق السنة السابقة داخل السنة النشطة."
                PanelPostAdjustment.Visible = True
                PostAdjustmentID.Focus()
            Case Else
                ' An unset or unknown kind stops the form here instead of showing it with no input
                ' panel.
                Throw New InvalidOperationException("نوع بيانات عملية الإقفال غير محدد.")
        End Select
    End Sub

    ''' <summary>
    ''' Checks run in on-screen order and stop at the first failure, so the user is sent to one
    ''' field at a time; for the reopen and post kinds the confirmation box is checked only after
    ''' the fields are valid.
    ''' </summary>
    Private Sub BtnConfirm_Click(sender As Object, e As EventArgs) Handles BtnConfirm.Click
        Select Case InputKind
            Case SilaFiscalYearClosingActionInputKind.ResumeRun
                If RolloverID <= 0 Then
                    ShowRequiredMessage("أدخل رقم عملية صحيحاً.", ResumeRunID)
                    Exit Sub
                End If
            Case SilaFiscalYearClosingActionInputKind.ReopenArchive
                If ArchiveDatabaseName = "" Then
                    ShowRequiredMessage("أدخل اسم قاعدة السنة المؤرشفة.", ReopenDatabaseName)
                    Exit Sub
                End If
                If Reason = "" Then
                    ShowRequiredMessage("اكتب سبب إعادة فتح السنة المؤرشفة.", ReopenReason)
                    Exit Sub
                End If
                If Not ReopenConfirmation.Checked Then
                    DevExpress.XtraEditors.XtraMessageBox.Show("يجب تأكيد فهم أثر إعادة فتح السنة المؤرشفة.", Text, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
                    Exit Sub
                End If
            Case SilaFiscalYearClosingActionInputKind.BuildPriorYearAdjustment
                If RolloverID <= 0 Then
                    ShowRequiredMessage("أدخل رقم عملية الترحيل الأصلية.", BuildRunID)
                    Exit Sub
                End If
                If ApprovedIssueID <= 0 Then
                    ShowRequiredMessage("أدخل رقم إصدار القوائم المصحح والمعتمد.", BuildIssueID)
                    Exit Sub
                End If
            Case SilaFiscalYearClosingActionInputKind.PostPriorYearAdjustment
                If AdjustmentID <= 0 Then
                    ShowRequiredMessage("أدخل رقم تسوية صحيحاً.", PostAdjustmentID)
                    Exit Sub
                End If
                If Not PostConfirmation.Checked Then
                    DevExpress.XtraEditors.XtraMessageBox.Show("يجب تأكيد مراجعة حسابات ومبالغ التسوية.", Text, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
                    Exit Sub
                End If
        End Select

        ' OK is reached only when no check above exited, so a caller that sees OK can use the
        ' result properties for the chosen kind.
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    ''' <summary>
    ''' Warns using the form caption as title, then moves focus to the field at fault so the user
    ''' can correct it right away.
    ''' </summary>
    Private Sub ShowRequiredMessage(message As String, editor As DevExpress.XtraEditors.BaseEdit)
        DevExpress.XtraEditors.XtraMessageBox.Show(message, Text, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Warning)
        editor.Focus()
    End Sub

    Private Sub NumericText_KeyPress(sender As Object, e As Windows.Forms.KeyPressEventArgs) Handles ResumeRunID.KeyPress, BuildRunID.KeyPress, BuildIssueID.KeyPress, PostAdjustmentID.KeyPress
        ' Only the four numeric ID editors are wired here; the archive name and reason editors
        ' accept free text.
        OBJ.AllowDicemal(sender, e, 0)
    End Sub

    Private Sub FrmFiscalYearClosingActionInput_KeyDown(sender As Object, e As Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Esc closes as Cancel only with no modifier keys and only when VelratoEscClose.ShouldClose
        ' agrees. KeyPreview lets the form see the key before the focused editor.
        If e.KeyCode = Windows.Forms.Keys.Escape AndAlso e.Modifiers = Windows.Forms.Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            ' Cancel lets a ShowDialog caller tell this close apart from the OK set only by a
            ' passing confirm.
            DialogResult = Windows.Forms.DialogResult.Cancel
            Close()
        End If
    End Sub
End Class
