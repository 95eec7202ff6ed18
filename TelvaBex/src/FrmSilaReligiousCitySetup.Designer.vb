<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSilaReligiousCitySetup
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSilaReligiousCitySetup))
        Me.pnlHeader = New DevExpress.XtraEditors.PanelControl()
        Me.pnlHeaderText = New DevExpress.XtraEditors.PanelControl()
        Me.lblSubtitle = New DevExpress.XtraEditors.LabelControl()
        Me.lblTitle = New DevExpress.XtraEditors.LabelControl()
        Me.btnCityIcon = New DevExpress.XtraEditors.SimpleButton()
        Me.pnlBody = New DevExpress.XtraEditors.PanelControl()
        Me.lblStatus = New DevExpress.XtraEditors.LabelControl()
        Me.cmbCity = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblCity = New DevExpress.XtraEditors.LabelControl()
        Me.pnlFooter = New DevExpress.XtraEditors.PanelControl()
        Me.btnLater = New DevExpress.XtraEditors.SimpleButton()
        Me.btnSave = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.pnlHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlHeader.SuspendLayout()
        CType(Me.pnlHeaderText, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlHeaderText.SuspendLayout()
        CType(Me.pnlBody, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBody.SuspendLayout()
        CType(Me.cmbCity.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlFooter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFooter.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlHeader
        '
        Me.pnlHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlHeader.Controls.Add(Me.pnlHeaderText)
        Me.pnlHeader.Controls.Add(Me.btnCityIcon)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Padding = New System.Windows.Forms.Padding(14, 9, 14, 9)
        Me.pnlHeader.Size = New System.Drawing.Size(540, 82)
        Me.pnlHeader.TabIndex = 0
        '
        'pnlHeaderText
        '
        Me.pnlHeaderText.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlHeaderText.Controls.Add(Me.lblSubtitle)
        Me.pnlHeaderText.Controls.Add(Me.lblTitle)
        Me.pnlHeaderText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlHeaderText.Location = New System.Drawing.Point(14, 9)
        Me.pnlHeaderText.Name = "pnlHeaderText"
        Me.pnlHeaderText.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.pnlHeaderText.Size = New System.Drawing.Size(452, 64)
        Me.pnlHeaderText.TabIndex = 1
        '
        'lblSubtitle
        '
        Me.lblSubtitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblSubtitle.Appearance.Options.UseFont = True
        Me.lblSubtitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblSubtitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSubtitle.Location = New System.Drawing.Point(8, 34)
        Me.lblSubtitle.Name = "lblSubtitle"
        Me.lblSubtitle.Size = New System.Drawing.Size(436, 30)
        Me.lblSubtitle.TabIndex = 1
        Me.lblSubtitle.Text = "يُحفظ الاختيار لهذا الجهاز فقط ويمكن تغييره لاحقاً من الإعدادات."
        '
        'lblTitle
        '
        Me.lblTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 15.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.Appearance.Options.UseFont = True
        Me.lblTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTitle.Location = New System.Drawing.Point(8, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(436, 34)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "اختر مدينة مواقيت الصلاة"
        '
        'btnCityIcon
        '
        Me.btnCityIcon.AllowFocus = False
        Me.btnCityIcon.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnCityIcon.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.btnCityIcon.ImageOptions.SvgImage = CType(resources.GetObject("btnCityIcon.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnCityIcon.ImageOptions.SvgImageSize = New System.Drawing.Size(38, 38)
        Me.btnCityIcon.Location = New System.Drawing.Point(466, 9)
        Me.btnCityIcon.Name = "btnCityIcon"
        Me.btnCityIcon.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnCityIcon.Size = New System.Drawing.Size(60, 64)
        Me.btnCityIcon.TabIndex = 0
        Me.btnCityIcon.TabStop = False
        '
        'pnlBody
        '
        Me.pnlBody.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlBody.Controls.Add(Me.lblStatus)
        Me.pnlBody.Controls.Add(Me.cmbCity)
        Me.pnlBody.Controls.Add(Me.lblCity)
        Me.pnlBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBody.Location = New System.Drawing.Point(0, 82)
        Me.pnlBody.Name = "pnlBody"
        Me.pnlBody.Padding = New System.Windows.Forms.Padding(20, 14, 20, 10)
        Me.pnlBody.Size = New System.Drawing.Size(540, 139)
        Me.pnlBody.TabIndex = 1
        '
        'lblStatus
        '
        Me.lblStatus.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.lblStatus.Appearance.Options.UseFont = True
        Me.lblStatus.Appearance.Options.UseTextOptions = True
        Me.lblStatus.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.lblStatus.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.lblStatus.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.lblStatus.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblStatus.Location = New System.Drawing.Point(20, 84)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Padding = New System.Windows.Forms.Padding(4, 8, 4, 0)
        Me.lblStatus.Size = New System.Drawing.Size(500, 45)
        Me.lblStatus.TabIndex = 2
        Me.lblStatus.Text = "اختر مدينة هذا الجهاز."
        '
        'cmbCity
        '
        Me.cmbCity.Dock = System.Windows.Forms.DockStyle.Top
        Me.cmbCity.Location = New System.Drawing.Point(20, 42)
        Me.cmbCity.Name = "cmbCity"
        Me.cmbCity.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!)
        Me.cmbCity.Properties.Appearance.Options.UseFont = True
        Me.cmbCity.Properties.Appearance.Options.UseTextOptions = True
        Me.cmbCity.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.cmbCity.Properties.AutoHeight = False
        Me.cmbCity.Properties.NullValuePrompt = "اختر مدينة هذا الجهاز"
        Me.cmbCity.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cmbCity.Size = New System.Drawing.Size(500, 42)
        Me.cmbCity.TabIndex = 1
        '
        'lblCity
        '
        Me.lblCity.Appearance.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblCity.Appearance.Options.UseFont = True
        Me.lblCity.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblCity.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblCity.Location = New System.Drawing.Point(20, 14)
        Me.lblCity.Name = "lblCity"
        Me.lblCity.Size = New System.Drawing.Size(500, 28)
        Me.lblCity.TabIndex = 0
        Me.lblCity.Text = "مدينة هذا الجهاز"
        '
        'pnlFooter
        '
        Me.pnlFooter.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlFooter.Controls.Add(Me.btnLater)
        Me.pnlFooter.Controls.Add(Me.btnSave)
        Me.pnlFooter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlFooter.Location = New System.Drawing.Point(0, 221)
        Me.pnlFooter.Name = "pnlFooter"
        Me.pnlFooter.Padding = New System.Windows.Forms.Padding(6, 3, 6, 3)
        Me.pnlFooter.Size = New System.Drawing.Size(540, 48)
        Me.pnlFooter.TabIndex = 2
        '
        'btnLater
        '
        Me.btnLater.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnLater.Dock = System.Windows.Forms.DockStyle.Left
        Me.btnLater.Location = New System.Drawing.Point(6, 3)
        Me.btnLater.Name = "btnLater"
        Me.btnLater.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnLater.Size = New System.Drawing.Size(92, 42)
        Me.btnLater.TabIndex = 1
        Me.btnLater.Text = "لاحقاً"
        '
        'btnSave
        '
        Me.btnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnSave.ImageOptions.SvgImage = CType(resources.GetObject("btnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnSave.ImageOptions.SvgImageSize = New System.Drawing.Size(22, 22)
        Me.btnSave.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.btnSave.Location = New System.Drawing.Point(406, 3)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnSave.Size = New System.Drawing.Size(128, 42)
        Me.btnSave.TabIndex = 0
        Me.btnSave.Text = "حفظ المدينة"
        '
        'FrmSilaReligiousCitySetup
        '
        Me.AcceptButton = Me.btnSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnLater
        Me.ClientSize = New System.Drawing.Size(540, 269)
        Me.Controls.Add(Me.pnlBody)
        Me.Controls.Add(Me.pnlFooter)
        Me.Controls.Add(Me.pnlHeader)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmSilaReligiousCitySetup"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "إعداد مدينة مواقيت الصلاة"
        CType(Me.pnlHeader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlHeader.ResumeLayout(False)
        CType(Me.pnlHeaderText, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlHeaderText.ResumeLayout(False)
        CType(Me.pnlBody, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBody.ResumeLayout(False)
        CType(Me.cmbCity.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlFooter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFooter.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents pnlHeaderText As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblSubtitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnCityIcon As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents pnlBody As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblCity As DevExpress.XtraEditors.LabelControl
    Friend WithEvents cmbCity As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblStatus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlFooter As DevExpress.XtraEditors.PanelControl
    Friend WithEvents btnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnLater As DevExpress.XtraEditors.SimpleButton
End Class
