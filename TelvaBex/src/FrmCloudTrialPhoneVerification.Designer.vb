<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmCloudTrialPhoneVerification
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCloudTrialPhoneVerification))
        '
        'countdown
        '
        Me.countdown = New System.Windows.Forms.Timer(Me.components)
        Me.countdown.Interval = 1000
        '
        'layout
        '
        Dim layout As System.Windows.Forms.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel() With {
            .Dock = System.Windows.Forms.DockStyle.Fill,
            .Padding = New System.Windows.Forms.Padding(16),
            .ColumnCount = 2,
            .RowCount = 6,
            .AutoScroll = True,
            .RightToLeft = System.Windows.Forms.RightToLeft.Yes
        }
        layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 170.0!))
        layout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Dim header As System.Windows.Forms.Control
        Dim countryLabel As DevExpress.XtraEditors.LabelControl
        Dim phoneLabel As DevExpress.XtraEditors.LabelControl
        Dim codeLabel As DevExpress.XtraEditors.LabelControl
        Dim phoneActions As System.Windows.Forms.TableLayoutPanel
        Dim actionsLayout As System.Windows.Forms.TableLayoutPanel
        Dim preparedCancel As DevExpress.XtraEditors.SimpleButton
        For Each height As Integer In New Integer() {72, 44, 44, 44, -1, 44}
            layout.RowStyles.Add(New System.Windows.Forms.RowStyle(If(height < 0,
                                                                           System.Windows.Forms.SizeType.Percent,
                                                                           System.Windows.Forms.SizeType.Absolute),
                                                                       If(height < 0, 100.0!, CSng(height))))
        Next
        header = SilaEntryDialogLayout.Header("تأكيد رقم الواتساب",
                                              "رمز من 6 أرقام صالح لمدة 5 دقائق. لا تشاركه مع أحد.",
                                              Nothing,
                                              Nothing)
        countryLabel = New DevExpress.XtraEditors.LabelControl() With {
            .Text = "الدولة",
            .Dock = System.Windows.Forms.DockStyle.Fill,
            .AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        }
        phoneLabel = New DevExpress.XtraEditors.LabelControl() With {
            .Text = "رقم الواتساب",
            .Dock = System.Windows.Forms.DockStyle.Fill,
            .AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        }
        codeLabel = New DevExpress.XtraEditors.LabelControl() With {
            .Text = "رمز التحقق",
            .Dock = System.Windows.Forms.DockStyle.Fill,
            .AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        }
        '
        'country
        '
        Me.country = New DevExpress.XtraEditors.ImageComboBoxEdit()
        Me.country.Dock = System.Windows.Forms.DockStyle.Fill
        Me.country.TabIndex = 0
        '
        'CountryIcons
        '
        Me.CountryIcons = New DevExpress.Utils.SvgImageCollection(Me.components)
        Me.CountryIcons.Add("country", CType(resources.GetObject("CountryIcon"), DevExpress.Utils.Svg.SvgImage))
        Me.CountryIcons.ImageSize = New System.Drawing.Size(16, 16)
        Me.country.Properties.SmallImages = Me.CountryIcons
        Me.country.Properties.AutoHeight = False
        Me.country.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.country.Properties.Buttons.Clear()
        Me.country.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.country.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.ImageComboBoxItem() {New DevExpress.XtraEditors.Controls.ImageComboBoxItem("ليبيا (+218)", "218", 0), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("تونس (+216)", "216", 0), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("مصر (+20)", "20", 0), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("الجزائر (+213)", "213", 0), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("المغرب (+212)", "212", 0), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("السعودية (+966)", "966", 0), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("الإمارات (+971)", "971", 0), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("تركيا (+90)", "90", 0), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("دولة أخرى — أدخل الرقم الدولي مع +", "", 0)})
        Me.country.EditValue = "218"
        '
        'phone
        '
        Me.phone = New DevExpress.XtraEditors.TextEdit() With {
            .Dock = System.Windows.Forms.DockStyle.Fill,
            .RightToLeft = System.Windows.Forms.RightToLeft.No,
            .TabIndex = 1
        }
        Me.phone.Properties.AutoHeight = False
        Me.phone.Properties.MaxLength = 80
        Me.phone.ToolTip = "رقمك المحلي بعد اختيار الدولة، أو الرقم الدولي مع + ومفتاح الدولة."
        '
        'SendButton
        '
        Me.SendButton = New DevExpress.XtraEditors.SimpleButton()
        Me.SendButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SendButton.Text = "إرسال رمز التحقق"
        Me.SendButton.TabIndex = 2
        Me.SendButton.ImageOptions.SvgImage = CType(resources.GetObject("SendIcon"), DevExpress.Utils.Svg.SvgImage)
        Me.SendButton.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.SendButton.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        '
        'code
        '
        Me.code = New DevExpress.XtraEditors.TextEdit() With {
            .Dock = System.Windows.Forms.DockStyle.Fill,
            .RightToLeft = System.Windows.Forms.RightToLeft.No,
            .TabIndex = 3
        }
        Me.code.Properties.AutoHeight = False
        Me.code.Properties.MaxLength = 6
        Me.code.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        '
        'status
        '
        Me.status = New DevExpress.XtraEditors.LabelControl() With {
            .Dock = System.Windows.Forms.DockStyle.Fill,
            .AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical,
            .Text = "راجع رقم الواتساب والدولة ثم أرسل رمز التحقق."
        }
        Me.status.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.status.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'VerifyButton
        '
        Me.VerifyButton = New DevExpress.XtraEditors.SimpleButton()
        Me.VerifyButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VerifyButton.Text = "تحقق وإنشاء التجربة"
        Me.VerifyButton.Enabled = False
        Me.VerifyButton.TabIndex = 4
        Me.VerifyButton.ImageOptions.SvgImage = CType(resources.GetObject("VerifyIcon"), DevExpress.Utils.Svg.SvgImage)
        Me.VerifyButton.ImageOptions.SvgImageSize = New System.Drawing.Size(24, 24)
        Me.VerifyButton.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        '
        'phoneActions
        '
        phoneActions = New System.Windows.Forms.TableLayoutPanel() With {
            .Dock = System.Windows.Forms.DockStyle.Fill,
            .ColumnCount = 2,
            .RowCount = 1,
            .Margin = New System.Windows.Forms.Padding(0),
            .RightToLeft = System.Windows.Forms.RightToLeft.Yes
        }
        phoneActions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        phoneActions.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 215.0!))
        phoneActions.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        phoneActions.Controls.Add(Me.phone, 0, 0)
        phoneActions.Controls.Add(Me.SendButton, 1, 0)
        layout.Controls.Add(header, 0, 0)
        layout.SetColumnSpan(header, 2)
        layout.Controls.Add(countryLabel, 0, 1)
        layout.Controls.Add(Me.country, 1, 1)
        layout.Controls.Add(phoneLabel, 0, 2)
        layout.Controls.Add(phoneActions, 1, 2)
        layout.Controls.Add(codeLabel, 0, 3)
        layout.Controls.Add(Me.code, 1, 3)
        layout.Controls.Add(Me.status, 0, 4)
        layout.SetColumnSpan(Me.status, 2)
        '
        'actionsLayout
        '
        actionsLayout = New System.Windows.Forms.TableLayoutPanel() With {
            .Dock = System.Windows.Forms.DockStyle.Fill,
            .ColumnCount = 2,
            .RowCount = 1,
            .RightToLeft = System.Windows.Forms.RightToLeft.Yes,
            .Margin = New System.Windows.Forms.Padding(0)
        }
        actionsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        actionsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        actionsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        preparedCancel = New DevExpress.XtraEditors.SimpleButton() With {
            .Text = "إلغاء"
        }
        preparedCancel.Dock = System.Windows.Forms.DockStyle.Fill
        preparedCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        preparedCancel.TabIndex = 5
        actionsLayout.Controls.Add(Me.VerifyButton, 0, 0)
        actionsLayout.Controls.Add(preparedCancel, 1, 0)
        layout.Controls.Add(actionsLayout, 0, 5)
        layout.SetColumnSpan(actionsLayout, 2)
        '
        'FrmCloudTrialPhoneVerification
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(820, 420)
        Me.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.Text = "التحقق من رقم الواتساب"
        Me.IconOptions.Image = My.Resources.OS_png
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.AcceptButton = Me.VerifyButton
        Me.CancelButton = preparedCancel
        Me.Controls.Add(layout)
        SilaEntryDialogLayout.Configure(Me)
        SilaEntryDialogLayout.Primary(Me.VerifyButton)

    End Sub

    Friend WithEvents country As DevExpress.XtraEditors.ImageComboBoxEdit
    Friend WithEvents phone As DevExpress.XtraEditors.TextEdit
    Friend WithEvents code As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SendButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents VerifyButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents status As DevExpress.XtraEditors.LabelControl
    Friend WithEvents countdown As System.Windows.Forms.Timer
    Friend CountryIcons As DevExpress.Utils.SvgImageCollection
End Class
