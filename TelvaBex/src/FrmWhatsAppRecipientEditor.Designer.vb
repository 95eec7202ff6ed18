<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmWhatsAppRecipientEditor
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmWhatsAppRecipientEditor))
        Me.RecipientEditorLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.RecipientHeaderGroup = New DevExpress.XtraEditors.GroupControl()
        Me.LblHeaderDescription = New DevExpress.XtraEditors.LabelControl()
        Me.RecipientBodyGroup = New DevExpress.XtraEditors.GroupControl()
        Me.RecipientFieldsLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.LblName = New DevExpress.XtraEditors.LabelControl()
        Me.TxtName = New DevExpress.XtraEditors.TextEdit()
        Me.LblPhone = New DevExpress.XtraEditors.LabelControl()
        Me.TxtPhone = New DevExpress.XtraEditors.TextEdit()
        Me.FooterPanel = New DevExpress.XtraEditors.PanelControl()
        Me.BtnAccept = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAcceptAndAddAnother = New DevExpress.XtraEditors.SimpleButton()
        Me.RecipientEditorLayout.SuspendLayout()
        CType(Me.RecipientHeaderGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RecipientHeaderGroup.SuspendLayout()
        CType(Me.RecipientBodyGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RecipientBodyGroup.SuspendLayout()
        Me.RecipientFieldsLayout.SuspendLayout()
        CType(Me.TxtName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtPhone.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FooterPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FooterPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'RecipientEditorLayout
        '
        Me.RecipientEditorLayout.ColumnCount = 1
        Me.RecipientEditorLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.RecipientEditorLayout.Controls.Add(Me.RecipientHeaderGroup, 0, 0)
        Me.RecipientEditorLayout.Controls.Add(Me.RecipientBodyGroup, 0, 2)
        Me.RecipientEditorLayout.Controls.Add(Me.FooterPanel, 0, 4)
        Me.RecipientEditorLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RecipientEditorLayout.Location = New System.Drawing.Point(0, 0)
        Me.RecipientEditorLayout.Name = "RecipientEditorLayout"
        Me.RecipientEditorLayout.Padding = New System.Windows.Forms.Padding(12)
        Me.RecipientEditorLayout.RowCount = 5
        Me.RecipientEditorLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 48.0!))
        Me.RecipientEditorLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 8.0!))
        Me.RecipientEditorLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.RecipientEditorLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 8.0!))
        Me.RecipientEditorLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 45.0!))
        Me.RecipientEditorLayout.Size = New System.Drawing.Size(620, 320)
        Me.RecipientEditorLayout.TabIndex = 0
        '
        'RecipientHeaderGroup
        '
        Me.RecipientHeaderGroup.Controls.Add(Me.LblHeaderDescription)
        Me.RecipientHeaderGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RecipientHeaderGroup.Location = New System.Drawing.Point(12, 12)
        Me.RecipientHeaderGroup.Margin = New System.Windows.Forms.Padding(0)
        Me.RecipientHeaderGroup.Name = "RecipientHeaderGroup"
        Me.RecipientHeaderGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!)
        Me.RecipientHeaderGroup.AppearanceCaption.Options.UseFont = True
        Me.RecipientHeaderGroup.Size = New System.Drawing.Size(596, 48)
        Me.RecipientHeaderGroup.TabIndex = 0
        Me.RecipientHeaderGroup.Text = "إضافة مستلم"
        '
        'LblHeaderDescription
        '
        Me.LblHeaderDescription.Appearance.Options.UseTextOptions = True
        Me.LblHeaderDescription.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblHeaderDescription.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblHeaderDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblHeaderDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblHeaderDescription.Location = New System.Drawing.Point(2, 23)
        Me.LblHeaderDescription.Name = "LblHeaderDescription"
        Me.LblHeaderDescription.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.LblHeaderDescription.Size = New System.Drawing.Size(586, 17)
        Me.LblHeaderDescription.TabIndex = 0
        Me.LblHeaderDescription.Text = "أدخل الاسم والرقم بصيغته المحلية أو الدولية."
        '
        'RecipientBodyGroup
        '
        Me.RecipientBodyGroup.Controls.Add(Me.RecipientFieldsLayout)
        Me.RecipientBodyGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RecipientBodyGroup.Location = New System.Drawing.Point(15, 71)
        Me.RecipientBodyGroup.Name = "RecipientBodyGroup"
        Me.RecipientBodyGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!)
        Me.RecipientBodyGroup.AppearanceCaption.Options.UseFont = True
        Me.RecipientBodyGroup.Size = New System.Drawing.Size(590, 183)
        Me.RecipientBodyGroup.TabIndex = 1
        Me.RecipientBodyGroup.Text = "بيانات المستلم"
        '
        'RecipientFieldsLayout
        '
        Me.RecipientFieldsLayout.ColumnCount = 2
        Me.RecipientFieldsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Me.RecipientFieldsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.RecipientFieldsLayout.Controls.Add(Me.LblName, 0, 0)
        Me.RecipientFieldsLayout.Controls.Add(Me.TxtName, 1, 0)
        Me.RecipientFieldsLayout.Controls.Add(Me.LblPhone, 0, 1)
        Me.RecipientFieldsLayout.Controls.Add(Me.TxtPhone, 1, 1)
        Me.RecipientFieldsLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RecipientFieldsLayout.Location = New System.Drawing.Point(2, 23)
        Me.RecipientFieldsLayout.Name = "RecipientFieldsLayout"
        Me.RecipientFieldsLayout.Padding = New System.Windows.Forms.Padding(8)
        Me.RecipientFieldsLayout.RowCount = 2
        Me.RecipientFieldsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.RecipientFieldsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.RecipientFieldsLayout.Size = New System.Drawing.Size(586, 158)
        Me.RecipientFieldsLayout.TabIndex = 0
        '
        'LblName
        '
        Me.LblName.Appearance.Options.UseTextOptions = True
        Me.LblName.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblName.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblName.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblName.Margin = New System.Windows.Forms.Padding(4)
        Me.LblName.Name = "LblName"
        Me.LblName.TabIndex = 0
        Me.LblName.TabStop = False
        Me.LblName.Text = "اسم المستلم :"
        '
        'TxtName
        '
        Me.TxtName.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtName.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtName.Name = "TxtName"
        Me.TxtName.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.TxtName.TabIndex = 0
        Me.TxtName.ToolTip = "اسم المستلم كما سيظهر في الحملة"
        '
        'LblPhone
        '
        Me.LblPhone.Appearance.Options.UseTextOptions = True
        Me.LblPhone.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblPhone.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblPhone.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblPhone.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblPhone.Margin = New System.Windows.Forms.Padding(4)
        Me.LblPhone.Name = "LblPhone"
        Me.LblPhone.TabIndex = 1
        Me.LblPhone.TabStop = False
        Me.LblPhone.Text = "رقم واتساب :"
        '
        'TxtPhone
        '
        Me.TxtPhone.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtPhone.Margin = New System.Windows.Forms.Padding(4)
        Me.TxtPhone.Name = "TxtPhone"
        Me.TxtPhone.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtPhone.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtPhone.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TxtPhone.TabIndex = 1
        Me.TxtPhone.ToolTip = "رقم الهاتف بصيغة محلية أو دولية"
        '
        'FooterPanel
        '
        Me.FooterPanel.Controls.Add(Me.BtnAccept)
        Me.FooterPanel.Controls.Add(Me.BtnAcceptAndAddAnother)
        Me.FooterPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FooterPanel.Location = New System.Drawing.Point(12, 263)
        Me.FooterPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.FooterPanel.Name = "FooterPanel"
        Me.FooterPanel.Size = New System.Drawing.Size(596, 45)
        Me.FooterPanel.TabIndex = 2
        '
        'BtnAccept
        '
        Me.BtnAccept.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnAccept.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnAccept.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.BtnAccept.ImageOptions.SvgImage = CType(resources.GetObject("BtnAccept.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnAccept.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnAccept.MinimumSize = New System.Drawing.Size(108, 41)
        Me.BtnAccept.Name = "BtnAccept"
        Me.BtnAccept.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAccept.Size = New System.Drawing.Size(108, 41)
        Me.BtnAccept.TabIndex = 0
        Me.BtnAccept.Text = "حفظ"
        Me.BtnAccept.ToolTip = "اعتماد المستلم"
        '
        'BtnAcceptAndAddAnother
        '
        Me.BtnAcceptAndAddAnother.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnAcceptAndAddAnother.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnAcceptAndAddAnother.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.BtnAcceptAndAddAnother.ImageOptions.SvgImage = CType(resources.GetObject("BtnAcceptAndAddAnother.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnAcceptAndAddAnother.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnAcceptAndAddAnother.MinimumSize = New System.Drawing.Size(108, 41)
        Me.BtnAcceptAndAddAnother.Name = "BtnAcceptAndAddAnother"
        Me.BtnAcceptAndAddAnother.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAcceptAndAddAnother.Size = New System.Drawing.Size(144, 41)
        Me.BtnAcceptAndAddAnother.TabIndex = 1
        Me.BtnAcceptAndAddAnother.Text = "حفظ وإضافة آخر"
        Me.BtnAcceptAndAddAnother.ToolTip = "حفظ وإضافة آخر"
        '
        'FrmWhatsAppRecipientEditor
        '
        Me.AcceptButton = Me.BtnAccept
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(620, 320)
        Me.Controls.Add(Me.RecipientEditorLayout)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(520, 300)
        Me.Name = "FrmWhatsAppRecipientEditor"
        Me.KeyPreview = True
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "بيانات مستلم واتساب"
        Me.RecipientEditorLayout.ResumeLayout(False)
        CType(Me.RecipientHeaderGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RecipientHeaderGroup.ResumeLayout(False)
        CType(Me.RecipientBodyGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RecipientBodyGroup.ResumeLayout(False)
        Me.RecipientFieldsLayout.ResumeLayout(False)
        CType(Me.TxtName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtPhone.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FooterPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FooterPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents RecipientEditorLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents RecipientHeaderGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LblHeaderDescription As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RecipientBodyGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents RecipientFieldsLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LblName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblPhone As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtPhone As DevExpress.XtraEditors.TextEdit
    Friend WithEvents FooterPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnAccept As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAcceptAndAddAnother As DevExpress.XtraEditors.SimpleButton
End Class
