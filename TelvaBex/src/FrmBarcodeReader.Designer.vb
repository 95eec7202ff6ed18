<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmBarcodeReader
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
        Me.components = New System.ComponentModel.Container()
        Me.ClearTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SideTop = New DevExpress.XtraEditors.SidePanel()
        Me.UnitSar = New DevExpress.XtraEditors.TextEdit()
        Me.ItemSar = New DevExpress.XtraEditors.TextEdit()
        Me.ItemName = New DevExpress.XtraEditors.TextEdit()
        Me.ItemBarcode = New DevExpress.XtraEditors.TextEdit()
        Me.LabelInfo = New DevExpress.XtraEditors.LabelControl()
        Me.SideBottom = New DevExpress.XtraEditors.SidePanel()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.SidePanelFill = New DevExpress.XtraEditors.SidePanel()
        Me.PictureEdit1 = New DevExpress.XtraEditors.PictureEdit()
        Me.SideTop.SuspendLayout()
        CType(Me.UnitSar.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemSar.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemBarcode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SideBottom.SuspendLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SidePanelFill.SuspendLayout()
        CType(Me.PictureEdit1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ClearTimer
        '
        Me.ClearTimer.Interval = 7000
        '
        'SideTop
        '
        Me.SideTop.Appearance.BackColor = System.Drawing.Color.White
        Me.SideTop.Appearance.Options.UseBackColor = True
        Me.SideTop.BorderThickness = 0
        Me.SideTop.Controls.Add(Me.UnitSar)
        Me.SideTop.Controls.Add(Me.ItemSar)
        Me.SideTop.Controls.Add(Me.ItemName)
        Me.SideTop.Controls.Add(Me.ItemBarcode)
        Me.SideTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SideTop.Location = New System.Drawing.Point(0, 0)
        Me.SideTop.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideTop.Name = "SideTop"
        Me.SideTop.Size = New System.Drawing.Size(848, 346)
        Me.SideTop.TabIndex = 15
        '
        'UnitSar
        '
        Me.UnitSar.Dock = System.Windows.Forms.DockStyle.Top
        Me.UnitSar.EditValue = "0.000"
        Me.UnitSar.Location = New System.Drawing.Point(0, 286)
        Me.UnitSar.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.UnitSar.Name = "UnitSar"
        Me.UnitSar.Properties.AllowFocused = False
        Me.UnitSar.Properties.Appearance.BackColor = System.Drawing.Color.White
        Me.UnitSar.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 30.0!, System.Drawing.FontStyle.Bold)
        Me.UnitSar.Properties.Appearance.Options.UseBackColor = True
        Me.UnitSar.Properties.Appearance.Options.UseFont = True
        Me.UnitSar.Properties.Appearance.Options.UseTextOptions = True
        Me.UnitSar.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.UnitSar.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.UnitSar.Properties.AutoHeight = False
        Me.UnitSar.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.UnitSar.Properties.ReadOnly = True
        Me.UnitSar.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.UnitSar.Size = New System.Drawing.Size(848, 55)
        Me.UnitSar.TabIndex = 13
        '
        'ItemSar
        '
        Me.ItemSar.Dock = System.Windows.Forms.DockStyle.Top
        Me.ItemSar.EditValue = "0.000"
        Me.ItemSar.Location = New System.Drawing.Point(0, 155)
        Me.ItemSar.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemSar.Name = "ItemSar"
        Me.ItemSar.Properties.AllowFocused = False
        Me.ItemSar.Properties.Appearance.BackColor = System.Drawing.Color.White
        Me.ItemSar.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 70.0!, System.Drawing.FontStyle.Bold)
        Me.ItemSar.Properties.Appearance.Options.UseBackColor = True
        Me.ItemSar.Properties.Appearance.Options.UseFont = True
        Me.ItemSar.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemSar.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemSar.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemSar.Properties.AutoHeight = False
        Me.ItemSar.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ItemSar.Properties.ReadOnly = True
        Me.ItemSar.Size = New System.Drawing.Size(848, 131)
        Me.ItemSar.TabIndex = 12
        '
        'ItemName
        '
        Me.ItemName.Dock = System.Windows.Forms.DockStyle.Top
        Me.ItemName.EditValue = "اسم الصنف"
        Me.ItemName.Location = New System.Drawing.Point(0, 45)
        Me.ItemName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemName.Name = "ItemName"
        Me.ItemName.Properties.AllowFocused = False
        Me.ItemName.Properties.Appearance.BackColor = System.Drawing.Color.White
        Me.ItemName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 30.0!, System.Drawing.FontStyle.Bold)
        Me.ItemName.Properties.Appearance.Options.UseBackColor = True
        Me.ItemName.Properties.Appearance.Options.UseFont = True
        Me.ItemName.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemName.Properties.AutoHeight = False
        Me.ItemName.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ItemName.Properties.ReadOnly = True
        Me.ItemName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ItemName.Size = New System.Drawing.Size(848, 110)
        Me.ItemName.TabIndex = 11
        '
        'ItemBarcode
        '
        Me.ItemBarcode.Dock = System.Windows.Forms.DockStyle.Top
        Me.ItemBarcode.EditValue = "xxxxxxxxxx"
        Me.ItemBarcode.Location = New System.Drawing.Point(0, 0)
        Me.ItemBarcode.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ItemBarcode.Name = "ItemBarcode"
        Me.ItemBarcode.Properties.Appearance.BackColor = System.Drawing.Color.White
        Me.ItemBarcode.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 18.0!, System.Drawing.FontStyle.Bold)
        Me.ItemBarcode.Properties.Appearance.Options.UseBackColor = True
        Me.ItemBarcode.Properties.Appearance.Options.UseFont = True
        Me.ItemBarcode.Properties.Appearance.Options.UseTextOptions = True
        Me.ItemBarcode.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ItemBarcode.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ItemBarcode.Properties.AutoHeight = False
        Me.ItemBarcode.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.ItemBarcode.Size = New System.Drawing.Size(848, 45)
        Me.ItemBarcode.TabIndex = 10
        '
        'LabelInfo
        '
        Me.LabelInfo.Appearance.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelInfo.Appearance.Options.UseFont = True
        Me.LabelInfo.AutoSizeMode = CType(1, DevExpress.XtraEditors.LabelAutoSizeMode)
        Me.LabelInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelInfo.Location = New System.Drawing.Point(168, 0)
        Me.LabelInfo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelInfo.Name = "LabelInfo"
        Me.LabelInfo.Size = New System.Drawing.Size(680, 48)
        Me.LabelInfo.TabIndex = 73
        Me.LabelInfo.Tag = "CLEAR"
        Me.LabelInfo.Text = "  نــظام إدارة المبيعات ونـقـاط الـبيـع | شركة النموذج للتقنية - واتســــــاب: 0900000000"
        '
        'SideBottom
        '
        Me.SideBottom.Appearance.BackColor = System.Drawing.Color.White
        Me.SideBottom.Appearance.Options.UseBackColor = True
        Me.SideBottom.BorderThickness = 0
        Me.SideBottom.Controls.Add(Me.LabelInfo)
        Me.SideBottom.Controls.Add(Me.PictureBox3)
        Me.SideBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SideBottom.Location = New System.Drawing.Point(0, 466)
        Me.SideBottom.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideBottom.Name = "SideBottom"
        Me.SideBottom.Size = New System.Drawing.Size(848, 48)
        Me.SideBottom.TabIndex = 19
        Me.SideBottom.TabStop = False
        '
        'PictureBox3
        '
        Me.PictureBox3.Dock = System.Windows.Forms.DockStyle.Left
        Me.PictureBox3.Enabled = False
        Me.PictureBox3.Image = My.Resources.Resources.Velrato_Logo
        Me.PictureBox3.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(168, 48)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox3.TabIndex = 496
        Me.PictureBox3.TabStop = False
        Me.PictureBox3.Tag = "CLEAR"
        '
        'Timer1
        '
        Me.Timer1.Interval = 70
        '
        'Timer2
        '
        Me.Timer2.Interval = 3000
        '
        'SidePanelFill
        '
        Me.SidePanelFill.Controls.Add(Me.PictureEdit1)
        Me.SidePanelFill.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SidePanelFill.Location = New System.Drawing.Point(0, 346)
        Me.SidePanelFill.Name = "SidePanelFill"
        Me.SidePanelFill.Size = New System.Drawing.Size(848, 120)
        Me.SidePanelFill.TabIndex = 1054
        Me.SidePanelFill.Text = "SidePanelFill"
        '
        'PictureEdit1
        '
        Me.PictureEdit1.AllowHtmlTextInToolTip = DevExpress.Utils.DefaultBoolean.[False]
        Me.PictureEdit1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureEdit1.EditValue = My.Resources.Resources.Velrato_Logo
        Me.PictureEdit1.Location = New System.Drawing.Point(0, 0)
        Me.PictureEdit1.Name = "PictureEdit1"
        Me.PictureEdit1.Properties.AllowAnimationOnValueChanged = DevExpress.Utils.DefaultBoolean.[False]
        Me.PictureEdit1.Properties.AllowFocused = False
        Me.PictureEdit1.Properties.AllowHtmlDraw = DevExpress.Utils.DefaultBoolean.[False]
        Me.PictureEdit1.Properties.AllowScrollOnMouseWheel = DevExpress.Utils.DefaultBoolean.[False]
        Me.PictureEdit1.Properties.AllowZoom = DevExpress.Utils.DefaultBoolean.[False]
        Me.PictureEdit1.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PictureEdit1.Properties.ShowCameraMenuItem = DevExpress.XtraEditors.Controls.CameraMenuItemVisibility.Auto
        Me.PictureEdit1.Properties.ShowEditMenuItem = DevExpress.Utils.DefaultBoolean.[False]
        Me.PictureEdit1.Properties.ShowMenu = False
        Me.PictureEdit1.Properties.ShowZoomSubMenu = DevExpress.Utils.DefaultBoolean.[False]
        Me.PictureEdit1.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        Me.PictureEdit1.Size = New System.Drawing.Size(848, 120)
        Me.PictureEdit1.TabIndex = 0
        Me.PictureEdit1.Tag = "CLEAR"
        '
        'FrmBarcodeReader
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(848, 514)
        Me.Controls.Add(Me.SidePanelFill)
        Me.Controls.Add(Me.SideTop)
        Me.Controls.Add(Me.SideBottom)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.MinimizeBox = False
        Me.Name = "FrmBarcodeReader"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "قارئ الأسـعار"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.SideTop.ResumeLayout(False)
        CType(Me.UnitSar.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemSar.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemBarcode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SideBottom.ResumeLayout(False)
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SidePanelFill.ResumeLayout(False)
        CType(Me.PictureEdit1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ClearTimer As System.Windows.Forms.Timer
    Friend WithEvents SideTop As DevExpress.XtraEditors.SidePanel
    Friend WithEvents ItemBarcode As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ItemName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ItemSar As DevExpress.XtraEditors.TextEdit
    Friend WithEvents UnitSar As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelInfo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SideBottom As DevExpress.XtraEditors.SidePanel
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents SidePanelFill As DevExpress.XtraEditors.SidePanel
    Friend WithEvents PictureEdit1 As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
End Class
