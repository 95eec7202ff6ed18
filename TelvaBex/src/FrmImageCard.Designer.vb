<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmImageCard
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmImageCard))
        Me.SideBottom = New DevExpress.XtraEditors.SidePanel()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.finger_print = New DevExpress.XtraEditors.PictureEdit()
        Me.Group_1 = New DevExpress.XtraEditors.GroupControl()
        Me.ComNo = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl21 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl22 = New DevExpress.XtraEditors.LabelControl()
        Me.sick_com_id = New DevExpress.XtraEditors.TextEdit()
        Me.ComName = New DevExpress.XtraEditors.TextEdit()
        Me.sick_barcode = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.SickNo = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.SickName = New DevExpress.XtraEditors.TextEdit()
        Me.SideBottom.SuspendLayout()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.finger_print.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Group_1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_1.SuspendLayout()
        CType(Me.ComNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sick_com_id.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sick_barcode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SickNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SickName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SideBottom
        '
        Me.SideBottom.BorderThickness = 0
        Me.SideBottom.Controls.Add(Me.PanelControl1)
        Me.SideBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SideBottom.Location = New System.Drawing.Point(0, 216)
        Me.SideBottom.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideBottom.MaximumSize = New System.Drawing.Size(0, 54)
        Me.SideBottom.Name = "SideBottom"
        Me.SideBottom.Size = New System.Drawing.Size(519, 54)
        Me.SideBottom.TabIndex = 11
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.BtnDelete)
        Me.PanelControl1.Controls.Add(Me.BtnSave)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelControl1.Location = New System.Drawing.Point(0, 0)
        Me.PanelControl1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(519, 54)
        Me.PanelControl1.TabIndex = 9
        '
        'BtnDelete
        '
        Me.BtnDelete.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnDelete.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnDelete.ImageOptions.SvgImage = CType(resources.GetObject("BtnDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnDelete.Location = New System.Drawing.Point(397, 2)
        Me.BtnDelete.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDelete.Size = New System.Drawing.Size(60, 50)
        Me.BtnDelete.TabIndex = 10
        Me.BtnDelete.TabStop = False
        Me.BtnDelete.ToolTip = "حـذف (F12)"
        '
        'BtnSave
        '
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.Location = New System.Drawing.Point(457, 2)
        Me.BtnSave.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Size = New System.Drawing.Size(60, 50)
        Me.BtnSave.TabIndex = 8
        Me.BtnSave.ToolTip = "حـفـظ (F10)"
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.finger_print)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupControl1.Location = New System.Drawing.Point(281, 0)
        Me.GroupControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(238, 217)
        Me.GroupControl1.TabIndex = 151
        Me.GroupControl1.Text = "بـطـاقـة تـأمـيـن"
        '
        'finger_print
        '
        Me.finger_print.Dock = System.Windows.Forms.DockStyle.Fill
        Me.finger_print.Location = New System.Drawing.Point(2, 23)
        Me.finger_print.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.finger_print.Name = "FingerPrint"
        Me.finger_print.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Style3D
        Me.finger_print.Properties.NullText = "No FingerPrint Data"
        Me.finger_print.Properties.ShowMenu = False
        Me.finger_print.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Stretch
        Me.finger_print.Size = New System.Drawing.Size(234, 192)
        Me.finger_print.TabIndex = 18
        Me.finger_print.Tag = "CLEAR"
        '
        'Group_1
        '
        Me.Group_1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Group_1.Controls.Add(Me.ComNo)
        Me.Group_1.Controls.Add(Me.LabelControl21)
        Me.Group_1.Controls.Add(Me.LabelControl22)
        Me.Group_1.Controls.Add(Me.sick_com_id)
        Me.Group_1.Controls.Add(Me.ComName)
        Me.Group_1.Controls.Add(Me.sick_barcode)
        Me.Group_1.Controls.Add(Me.LabelControl8)
        Me.Group_1.Controls.Add(Me.LabelControl2)
        Me.Group_1.Controls.Add(Me.SickNo)
        Me.Group_1.Controls.Add(Me.LabelControl1)
        Me.Group_1.Controls.Add(Me.SickName)
        Me.Group_1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Group_1.Location = New System.Drawing.Point(0, 0)
        Me.Group_1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Group_1.Name = "Group_1"
        Me.Group_1.Size = New System.Drawing.Size(281, 216)
        Me.Group_1.TabIndex = 150
        '
        'ComNo
        '
        Me.ComNo.EnterMoveNextControl = True
        Me.ComNo.Location = New System.Drawing.Point(141, 136)
        Me.ComNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ComNo.Name = "ComNo"
        Me.ComNo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.ComNo.Properties.Appearance.Options.UseFont = True
        Me.ComNo.Properties.Appearance.Options.UseTextOptions = True
        Me.ComNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ComNo.Properties.ReadOnly = True
        Me.ComNo.Size = New System.Drawing.Size(46, 20)
        Me.ComNo.TabIndex = 46
        Me.ComNo.TabStop = False
        '
        'LabelControl21
        '
        Me.LabelControl21.Location = New System.Drawing.Point(193, 140)
        Me.LabelControl21.Name = "LabelControl21"
        Me.LabelControl21.Size = New System.Drawing.Size(75, 13)
        Me.LabelControl21.TabIndex = 42
        Me.LabelControl21.Text = "شـركـة الـتـأميـن :"
        '
        'LabelControl22
        '
        Me.LabelControl22.Location = New System.Drawing.Point(193, 174)
        Me.LabelControl22.Name = "LabelControl22"
        Me.LabelControl22.Size = New System.Drawing.Size(64, 13)
        Me.LabelControl22.TabIndex = 43
        Me.LabelControl22.Text = "رقـم الـبطاقة :"
        '
        'sick_com_id
        '
        Me.sick_com_id.EnterMoveNextControl = True
        Me.sick_com_id.Location = New System.Drawing.Point(61, 170)
        Me.sick_com_id.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.sick_com_id.Name = "SickComID"
        Me.sick_com_id.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.sick_com_id.Properties.Appearance.Options.UseFont = True
        Me.sick_com_id.Properties.Appearance.Options.UseTextOptions = True
        Me.sick_com_id.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.sick_com_id.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.sick_com_id.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.sick_com_id.Properties.MaxLength = 12
        Me.sick_com_id.Properties.ReadOnly = True
        Me.sick_com_id.Size = New System.Drawing.Size(127, 20)
        Me.sick_com_id.TabIndex = 44
        '
        'ComName
        '
        Me.ComName.Location = New System.Drawing.Point(15, 136)
        Me.ComName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ComName.Name = "ComName"
        Me.ComName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.ComName.Properties.Appearance.Options.UseFont = True
        Me.ComName.Properties.Appearance.Options.UseTextOptions = True
        Me.ComName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ComName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ComName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ComName.Properties.MaxLength = 50
        Me.ComName.Properties.ReadOnly = True
        Me.ComName.Size = New System.Drawing.Size(127, 20)
        Me.ComName.TabIndex = 45
        '
        'sick_barcode
        '
        Me.sick_barcode.EnterMoveNextControl = True
        Me.sick_barcode.Location = New System.Drawing.Point(15, 61)
        Me.sick_barcode.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.sick_barcode.Name = "SickBarcode"
        Me.sick_barcode.Properties.Appearance.BackColor = System.Drawing.Color.WhiteSmoke
        Me.sick_barcode.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.sick_barcode.Properties.Appearance.Options.UseBackColor = True
        Me.sick_barcode.Properties.Appearance.Options.UseFont = True
        Me.sick_barcode.Properties.Appearance.Options.UseTextOptions = True
        Me.sick_barcode.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.sick_barcode.Properties.ReadOnly = True
        Me.sick_barcode.Size = New System.Drawing.Size(172, 20)
        Me.sick_barcode.TabIndex = 4
        Me.sick_barcode.TabStop = False
        '
        'LabelControl8
        '
        Me.LabelControl8.Location = New System.Drawing.Point(193, 65)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(66, 13)
        Me.LabelControl8.TabIndex = 3
        Me.LabelControl8.Text = "باركود الحـالة :"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(193, 103)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(57, 13)
        Me.LabelControl2.TabIndex = 5
        Me.LabelControl2.Text = "اسـم الحـالة :"
        '
        'SickNo
        '
        Me.SickNo.EnterMoveNextControl = True
        Me.SickNo.Location = New System.Drawing.Point(117, 22)
        Me.SickNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SickNo.Name = "SickNo"
        Me.SickNo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.SickNo.Properties.Appearance.Options.UseFont = True
        Me.SickNo.Properties.Appearance.Options.UseTextOptions = True
        Me.SickNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SickNo.Properties.ReadOnly = True
        Me.SickNo.Size = New System.Drawing.Size(70, 20)
        Me.SickNo.TabIndex = 1
        Me.SickNo.TabStop = False
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(193, 26)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(55, 13)
        Me.LabelControl1.TabIndex = 0
        Me.LabelControl1.Text = "رقـم الحـالة :"
        '
        'SickName
        '
        Me.SickName.EnterMoveNextControl = True
        Me.SickName.Location = New System.Drawing.Point(15, 99)
        Me.SickName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SickName.Name = "SickName"
        Me.SickName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.SickName.Properties.Appearance.Options.UseFont = True
        Me.SickName.Properties.Appearance.Options.UseTextOptions = True
        Me.SickName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.SickName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.SickName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.SickName.Properties.MaxLength = 50
        Me.SickName.Properties.ReadOnly = True
        Me.SickName.Size = New System.Drawing.Size(172, 20)
        Me.SickName.TabIndex = 6
        '
        'FrmImageCard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(519, 270)
        Me.Controls.Add(Me.GroupControl1)
        Me.Controls.Add(Me.Group_1)
        Me.Controls.Add(Me.SideBottom)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmImageCard"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "إضـافـة بـطـاقـة تـأمـيـن"
        Me.SideBottom.ResumeLayout(False)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        CType(Me.finger_print.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Group_1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_1.ResumeLayout(False)
        Me.Group_1.PerformLayout()
        CType(Me.ComNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sick_com_id.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sick_barcode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SickNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SickName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents SideBottom As DevExpress.XtraEditors.SidePanel
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents finger_print As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents Group_1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents sick_barcode As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SickNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SickName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ComNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl21 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl22 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents sick_com_id As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ComName As DevExpress.XtraEditors.TextEdit
End Class
