<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSearchPrice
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
        Me.SideFill = New DevExpress.XtraEditors.SidePanel()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.G_price_exam_no = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_price_exam_name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Group_1 = New DevExpress.XtraEditors.GroupControl()
        Me.ComNo = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl50 = New DevExpress.XtraEditors.LabelControl()
        Me.ComName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl21 = New DevExpress.XtraEditors.LabelControl()
        Me.com_tamen_name = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.SideRight = New DevExpress.XtraEditors.SidePanel()
        Me.SideLeft = New DevExpress.XtraEditors.SidePanel()
        Me.SideBottom = New DevExpress.XtraEditors.SidePanel()
        Me.SideFill.SuspendLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Group_1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_1.SuspendLayout()
        CType(Me.ComNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.com_tamen_name.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SideFill
        '
        Me.SideFill.BorderThickness = 0
        Me.SideFill.Controls.Add(Me.GridControl1)
        Me.SideFill.Controls.Add(Me.Group_1)
        Me.SideFill.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SideFill.Location = New System.Drawing.Point(3, 0)
        Me.SideFill.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideFill.Name = "SideFill"
        Me.SideFill.Size = New System.Drawing.Size(492, 316)
        Me.SideFill.TabIndex = 14
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.EmbeddedNavigator.Appearance.Options.UseTextOptions = True
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Location = New System.Drawing.Point(0, 40)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(492, 276)
        Me.GridControl1.TabIndex = 3
        Me.GridControl1.TabStop = False
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.AppearancePrint.Row.Options.UseTextOptions = True
        Me.GridView1.AppearancePrint.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.AppearancePrint.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.G_price_exam_no, Me.G_price_exam_name})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(0, 418, 0, 243)
        Me.GridView1.DetailHeight = 267
        Me.GridView1.FixedLineWidth = 1
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.ReadOnly = True
        Me.GridView1.OptionsView.EnableAppearanceEvenRow = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        '
        'G_price_exam_no
        '
        Me.G_price_exam_no.AppearanceCell.Options.UseTextOptions = True
        Me.G_price_exam_no.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_price_exam_no.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_price_exam_no.AppearanceHeader.Options.UseTextOptions = True
        Me.G_price_exam_no.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_price_exam_no.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_price_exam_no.Caption = "رقم القائمة السعرية"
        Me.G_price_exam_no.FieldName = "PriceExamNo"
        Me.G_price_exam_no.MinWidth = 16
        Me.G_price_exam_no.Name = "G_price_exam_no"
        Me.G_price_exam_no.OptionsColumn.AllowEdit = False
        Me.G_price_exam_no.OptionsColumn.AllowFocus = False
        Me.G_price_exam_no.Visible = True
        Me.G_price_exam_no.VisibleIndex = 0
        Me.G_price_exam_no.Width = 120
        '
        'G_price_exam_name
        '
        Me.G_price_exam_name.AppearanceCell.Options.UseTextOptions = True
        Me.G_price_exam_name.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_price_exam_name.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_price_exam_name.AppearanceHeader.Options.UseTextOptions = True
        Me.G_price_exam_name.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_price_exam_name.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_price_exam_name.Caption = "اسـم القائمة الـسـعـريـة"
        Me.G_price_exam_name.FieldName = "PriceExamName"
        Me.G_price_exam_name.MinWidth = 16
        Me.G_price_exam_name.Name = "G_price_exam_name"
        Me.G_price_exam_name.OptionsColumn.AllowEdit = False
        Me.G_price_exam_name.OptionsColumn.AllowFocus = False
        Me.G_price_exam_name.Visible = True
        Me.G_price_exam_name.VisibleIndex = 1
        Me.G_price_exam_name.Width = 347
        '
        'Group_1
        '
        Me.Group_1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Group_1.Controls.Add(Me.ComNo)
        Me.Group_1.Controls.Add(Me.LabelControl50)
        Me.Group_1.Controls.Add(Me.ComName)
        Me.Group_1.Controls.Add(Me.LabelControl21)
        Me.Group_1.Controls.Add(Me.com_tamen_name)
        Me.Group_1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Group_1.Location = New System.Drawing.Point(0, 0)
        Me.Group_1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Group_1.Name = "Group_1"
        Me.Group_1.Size = New System.Drawing.Size(492, 40)
        Me.Group_1.TabIndex = 1
        '
        'ComNo
        '
        Me.ComNo.EnterMoveNextControl = True
        Me.ComNo.Location = New System.Drawing.Point(164, 10)
        Me.ComNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ComNo.Name = "ComNo"
        Me.ComNo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.ComNo.Properties.Appearance.Options.UseFont = True
        Me.ComNo.Properties.Appearance.Options.UseTextOptions = True
        Me.ComNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ComNo.Properties.ReadOnly = True
        Me.ComNo.Size = New System.Drawing.Size(46, 20)
        Me.ComNo.TabIndex = 8
        Me.ComNo.TabStop = False
        Me.ComNo.Tag = "CLEAR"
        Me.ComNo.Visible = False
        '
        'LabelControl50
        '
        Me.LabelControl50.Location = New System.Drawing.Point(410, 14)
        Me.LabelControl50.Name = "LabelControl50"
        Me.LabelControl50.Size = New System.Drawing.Size(73, 13)
        Me.LabelControl50.TabIndex = 5
        Me.LabelControl50.Text = "شـركـة التأمـيـن :"
        '
        'ComName
        '
        Me.ComName.EnterMoveNextControl = True
        Me.ComName.Location = New System.Drawing.Point(9, 10)
        Me.ComName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ComName.Name = "ComName"
        Me.ComName.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.ComName.Properties.Appearance.Options.UseFont = True
        Me.ComName.Properties.Appearance.Options.UseTextOptions = True
        Me.ComName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ComName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ComName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ComName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ComName.Properties.MaxLength = 50
        Me.ComName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ComName.Size = New System.Drawing.Size(201, 20)
        Me.ComName.TabIndex = 9
        Me.ComName.Tag = "CLEAR"
        '
        'LabelControl21
        '
        Me.LabelControl21.Location = New System.Drawing.Point(215, 14)
        Me.LabelControl21.Name = "LabelControl21"
        Me.LabelControl21.Size = New System.Drawing.Size(84, 13)
        Me.LabelControl21.TabIndex = 7
        Me.LabelControl21.Text = "الـشـركـة الـمؤمنة :"
        '
        'com_tamen_name
        '
        Me.com_tamen_name.EnterMoveNextControl = True
        Me.com_tamen_name.Location = New System.Drawing.Point(305, 10)
        Me.com_tamen_name.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.com_tamen_name.Name = "ComTamenName"
        Me.com_tamen_name.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.com_tamen_name.Properties.Appearance.Options.UseFont = True
        Me.com_tamen_name.Properties.Appearance.Options.UseTextOptions = True
        Me.com_tamen_name.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.com_tamen_name.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.com_tamen_name.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.com_tamen_name.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.com_tamen_name.Properties.ImmediatePopup = True
        Me.com_tamen_name.Properties.MaxLength = 50
        Me.com_tamen_name.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.com_tamen_name.Size = New System.Drawing.Size(100, 20)
        Me.com_tamen_name.TabIndex = 6
        Me.com_tamen_name.Tag = "CLEAR"
        '
        'SideRight
        '
        Me.SideRight.BorderThickness = 0
        Me.SideRight.Dock = System.Windows.Forms.DockStyle.Left
        Me.SideRight.Location = New System.Drawing.Point(0, 0)
        Me.SideRight.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideRight.Name = "SideRight"
        Me.SideRight.Size = New System.Drawing.Size(3, 316)
        Me.SideRight.TabIndex = 12
        '
        'SideLeft
        '
        Me.SideLeft.BorderThickness = 0
        Me.SideLeft.Dock = System.Windows.Forms.DockStyle.Right
        Me.SideLeft.Location = New System.Drawing.Point(495, 0)
        Me.SideLeft.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideLeft.Name = "SideLeft"
        Me.SideLeft.Size = New System.Drawing.Size(3, 316)
        Me.SideLeft.TabIndex = 13
        '
        'SideBottom
        '
        Me.SideBottom.BorderThickness = 0
        Me.SideBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SideBottom.Location = New System.Drawing.Point(0, 316)
        Me.SideBottom.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideBottom.MaximumSize = New System.Drawing.Size(0, 54)
        Me.SideBottom.Name = "SideBottom"
        Me.SideBottom.Size = New System.Drawing.Size(498, 2)
        Me.SideBottom.TabIndex = 11
        '
        'FrmSearchPrice
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(498, 318)
        Me.Controls.Add(Me.SideFill)
        Me.Controls.Add(Me.SideLeft)
        Me.Controls.Add(Me.SideRight)
        Me.Controls.Add(Me.SideBottom)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmSearchPrice"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "الـبـحـث عـن الـقـوائـم الـسـعـريـة"
        Me.SideFill.ResumeLayout(False)
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Group_1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_1.ResumeLayout(False)
        Me.Group_1.PerformLayout()
        CType(Me.ComNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.com_tamen_name.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SideFill As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideRight As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideLeft As DevExpress.XtraEditors.SidePanel
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents G_price_exam_no As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_price_exam_name As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents SideBottom As DevExpress.XtraEditors.SidePanel
    Friend WithEvents Group_1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ComNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl50 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ComName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl21 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents com_tamen_name As DevExpress.XtraEditors.ComboBoxEdit
End Class
