<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSearchAlkhadamat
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSearchAlkhadamat))
        Me.SearchDelay = New System.Windows.Forms.Timer(Me.components)
        Me.SearchDelay.Interval = 250
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.G_IDNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_exam_no = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEiadaTypeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEiadaName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SidePanel3 = New DevExpress.XtraEditors.SidePanel()
        Me.SidePanel1 = New DevExpress.XtraEditors.SidePanel()
        Me.SidePanel2 = New DevExpress.XtraEditors.SidePanel()
        Me.SideBottom2 = New DevExpress.XtraEditors.SidePanel()
        Me.SideTop2 = New DevExpress.XtraEditors.SidePanel()
        Me.Group_1 = New DevExpress.XtraEditors.GroupControl()
        Me.EiadaName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.DocNo = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl17 = New DevExpress.XtraEditors.LabelControl()
        Me.EiadaTypeNo = New DevExpress.XtraEditors.TextEdit()
        Me.DocName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.EiadaNo = New DevExpress.XtraEditors.TextEdit()
        Me.EiadaTypeName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl45 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl16 = New DevExpress.XtraEditors.LabelControl()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SideTop2.SuspendLayout()
        CType(Me.Group_1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Group_1.SuspendLayout()
        CType(Me.EiadaName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaTypeNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaNo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EiadaTypeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.EmbeddedNavigator.Appearance.Options.UseTextOptions = True
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridControl1.EmbeddedNavigator.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Location = New System.Drawing.Point(3, 71)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(486, 270)
        Me.GridControl1.TabIndex = 0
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
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.G_IDNumber, Me.colItemID, Me.G_exam_no, Me.colItemName, Me.colEiadaTypeName, Me.colEiadaName})
        Me.GridView1.CustomizationFormBounds = New System.Drawing.Rectangle(0, 418, 0, 243)
        Me.GridView1.DetailHeight = 267
        Me.GridView1.FixedLineWidth = 1
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.GroupPanelText = "اسحب العنصر الذي تريد تصفية البيانات من خلاله"
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.ReadOnly = True
        Me.GridView1.OptionsSelection.MultiSelect = True
        Me.GridView1.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CheckBoxRowSelect
        Me.GridView1.OptionsView.EnableAppearanceEvenRow = True
        Me.GridView1.OptionsView.ShowAutoFilterRow = False
        Me.GridView1.OptionsCustomization.AllowFilter = False
        Me.GridView1.OptionsCustomization.AllowGroup = False
        Me.GridView1.OptionsFind.AllowFindPanel = False
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridView1.RowHeight = 38
        Me.GridView1.ColumnPanelRowHeight = 38
        Me.GridView1.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 11.0!)
        Me.GridView1.Appearance.Row.Options.UseFont = True
        Me.GridView1.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.GridView1.Appearance.HeaderPanel.Options.UseFont = True
        Me.GridView1.Appearance.GroupRow.Font = New System.Drawing.Font("Segoe UI", 10.5!, System.Drawing.FontStyle.Bold)
        Me.GridView1.Appearance.GroupRow.Options.UseFont = True
        Me.GridView1.GroupRowHeight = 36
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'G_IDNumber
        '
        Me.G_IDNumber.Caption = "IDNumber"
        Me.G_IDNumber.FieldName = "IDNumber"
        Me.G_IDNumber.MinWidth = 16
        Me.G_IDNumber.Name = "G_IDNumber"
        Me.G_IDNumber.OptionsColumn.AllowFocus = False
        Me.G_IDNumber.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.G_IDNumber.OptionsColumn.AllowMove = False
        Me.G_IDNumber.OptionsColumn.AllowShowHide = False
        Me.G_IDNumber.OptionsColumn.ShowInCustomizationForm = False
        Me.G_IDNumber.Width = 64
        '
        'colItemID
        '
        Me.colItemID.AppearanceCell.Options.UseTextOptions = True
        Me.colItemID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemID.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemID.Caption = "الـرقم"
        Me.colItemID.FieldName = "ItemID"
        Me.colItemID.MinWidth = 17
        Me.colItemID.Name = "colItemID"
        Me.colItemID.OptionsColumn.AllowFocus = False
        Me.colItemID.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemID.OptionsColumn.AllowMove = False
        Me.colItemID.OptionsColumn.AllowShowHide = False
        Me.colItemID.OptionsColumn.ShowInCustomizationForm = False
        Me.colItemID.Width = 64
        '
        'G_exam_no
        '
        Me.G_exam_no.AppearanceCell.Options.UseTextOptions = True
        Me.G_exam_no.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_exam_no.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_exam_no.AppearanceHeader.Options.UseTextOptions = True
        Me.G_exam_no.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_exam_no.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_exam_no.Caption = "رقـم الـخـدمـة"
        Me.G_exam_no.FieldName = "ExamNo"
        Me.G_exam_no.MinWidth = 100
        Me.G_exam_no.OptionsColumn.FixedWidth = True
        Me.G_exam_no.Name = "G_exam_no"
        Me.G_exam_no.OptionsColumn.AllowFocus = False
        Me.G_exam_no.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.G_exam_no.OptionsColumn.AllowMove = False
        Me.G_exam_no.OptionsColumn.AllowShowHide = False
        Me.G_exam_no.Visible = True
        Me.G_exam_no.VisibleIndex = 1
        Me.G_exam_no.Width = 130
        '
        'colItemName
        '
        Me.colItemName.AppearanceCell.Options.UseTextOptions = True
        Me.colItemName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemName.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemName.Caption = "اسـم الـخـدمـة"
        Me.colItemName.FieldName = "ItemName"
        Me.colItemName.MinWidth = 300
        Me.colItemName.Name = "colItemName"
        Me.colItemName.OptionsColumn.AllowFocus = False
        Me.colItemName.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colItemName.OptionsColumn.AllowMove = False
        Me.colItemName.OptionsColumn.AllowShowHide = False
        Me.colItemName.Visible = True
        Me.colItemName.VisibleIndex = 2
        Me.colItemName.Width = 287
        '
        'colEiadaTypeName
        '
        Me.colEiadaTypeName.Caption = "نوع القسم"
        Me.colEiadaTypeName.FieldName = "EiadaTypeName"
        Me.colEiadaTypeName.Name = "colEiadaTypeName"
        Me.colEiadaTypeName.OptionsColumn.AllowEdit = False
        '
        'colEiadaName
        '
        Me.colEiadaName.Caption = "القسم"
        Me.colEiadaName.AppearanceCell.Options.UseTextOptions = True
        Me.colEiadaName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEiadaName.AppearanceHeader.Options.UseTextOptions = True
        Me.colEiadaName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEiadaName.FieldName = "EiadaName"
        Me.colEiadaName.Name = "colEiadaName"
        Me.colEiadaName.OptionsColumn.AllowEdit = False
        '
        'SidePanel3
        '
        Me.SidePanel3.AllowResize = False
        Me.SidePanel3.BorderThickness = 0
        Me.SidePanel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SidePanel3.Location = New System.Drawing.Point(3, 341)
        Me.SidePanel3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SidePanel3.MaximumSize = New System.Drawing.Size(0, 54)
        Me.SidePanel3.Name = "SidePanel3"
        Me.SidePanel3.Size = New System.Drawing.Size(954, 52)
        Me.SidePanel3.TabIndex = 1
        '
        'SidePanel1
        '
        Me.SidePanel1.AllowResize = False
        Me.SidePanel1.BorderThickness = 0
        Me.SidePanel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.SidePanel1.Location = New System.Drawing.Point(489, 71)
        Me.SidePanel1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SidePanel1.Name = "SidePanel1"
        Me.SidePanel1.Size = New System.Drawing.Size(3, 272)
        Me.SidePanel1.TabIndex = 73
        '
        'SidePanel2
        '
        Me.SidePanel2.AllowResize = False
        Me.SidePanel2.BorderThickness = 0
        Me.SidePanel2.Dock = System.Windows.Forms.DockStyle.Left
        Me.SidePanel2.Location = New System.Drawing.Point(0, 71)
        Me.SidePanel2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SidePanel2.Name = "SidePanel2"
        Me.SidePanel2.Size = New System.Drawing.Size(3, 272)
        Me.SidePanel2.TabIndex = 72
        '
        'SideBottom2
        '
        Me.SideBottom2.AllowResize = False
        Me.SideBottom2.BorderThickness = 0
        Me.SideBottom2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SideBottom2.Location = New System.Drawing.Point(0, 343)
        Me.SideBottom2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideBottom2.Name = "SideBottom2"
        Me.SideBottom2.Size = New System.Drawing.Size(492, 2)
        Me.SideBottom2.TabIndex = 75
        '
        'SideTop2
        '
        Me.SideTop2.AllowResize = False
        Me.SideTop2.BorderThickness = 0
        Me.SideTop2.Controls.Add(Me.Group_1)
        Me.SideTop2.Dock = System.Windows.Forms.DockStyle.Top
        Me.SideTop2.Location = New System.Drawing.Point(0, 0)
        Me.SideTop2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SideTop2.Name = "SideTop2"
        Me.SideTop2.Size = New System.Drawing.Size(780, 98)
        Me.SideTop2.TabIndex = 0
        '
        'Group_1
        '
        Me.Group_1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.Group_1.Controls.Add(Me.EiadaName)
        Me.Group_1.Controls.Add(Me.DocNo)
        Me.Group_1.Controls.Add(Me.LabelControl17)
        Me.Group_1.Controls.Add(Me.EiadaTypeNo)
        Me.Group_1.Controls.Add(Me.DocName)
        Me.Group_1.Controls.Add(Me.EiadaNo)
        Me.Group_1.Controls.Add(Me.EiadaTypeName)
        Me.Group_1.Controls.Add(Me.LabelControl45)
        Me.Group_1.Controls.Add(Me.LabelControl16)
        Me.Group_1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Group_1.Location = New System.Drawing.Point(3, 0)
        Me.Group_1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Group_1.Name = "Group_1"
        Me.Group_1.ShowCaption = False
        Me.Group_1.Size = New System.Drawing.Size(774, 98)
        Me.Group_1.TabIndex = 0
        '
        'EiadaName
        '
        Me.EiadaName.EnterMoveNextControl = True
        Me.EiadaName.Location = New System.Drawing.Point(8, 11)
        Me.EiadaName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EiadaName.Name = "EiadaName"
        Me.EiadaName.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(-5, DevExpress.XtraEditors.Controls.ButtonPredefines)), New DevExpress.XtraEditors.Controls.EditorButton(CType(2, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.EiadaName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaName.Properties.MaxLength = 50
        Me.EiadaName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.EiadaName.Size = New System.Drawing.Size(224, 20)
        Me.EiadaName.TabIndex = 5
        '
        'DocNo
        '
        Me.DocNo.EnterMoveNextControl = True
        Me.DocNo.Location = New System.Drawing.Point(353, 40)
        Me.DocNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DocNo.Name = "DocNo"
        Me.DocNo.Properties.Appearance.Options.UseTextOptions = True
        Me.DocNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DocNo.Properties.ReadOnly = True
        Me.DocNo.Size = New System.Drawing.Size(46, 20)
        Me.DocNo.TabIndex = 7
        Me.DocNo.TabStop = False
        Me.DocNo.Visible = False
        '
        'LabelControl17
        '
        Me.LabelControl17.Location = New System.Drawing.Point(238, 15)
        Me.LabelControl17.Name = "LabelControl17"
        Me.LabelControl17.Size = New System.Drawing.Size(63, 13)
        Me.LabelControl17.TabIndex = 3
        Me.LabelControl17.Text = "اسـم الـقـسـم :"
        '
        'EiadaTypeNo
        '
        Me.EiadaTypeNo.EnterMoveNextControl = True
        Me.EiadaTypeNo.Location = New System.Drawing.Point(365, 11)
        Me.EiadaTypeNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EiadaTypeNo.Name = "EiadaTypeNo"
        Me.EiadaTypeNo.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaTypeNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaTypeNo.Properties.ReadOnly = True
        Me.EiadaTypeNo.Size = New System.Drawing.Size(34, 20)
        Me.EiadaTypeNo.TabIndex = 1
        Me.EiadaTypeNo.TabStop = False
        Me.EiadaTypeNo.Tag = "CLEAR"
        Me.EiadaTypeNo.Visible = False
        '
        'DocName
        '
        Me.DocName.Location = New System.Drawing.Point(8, 40)
        Me.DocName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.DocName.Name = "DocName"
        Me.DocName.Properties.Appearance.Options.UseTextOptions = True
        Me.DocName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DocName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(-5, DevExpress.XtraEditors.Controls.ButtonPredefines)), New DevExpress.XtraEditors.Controls.EditorButton(CType(2, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.DocName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.DocName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.DocName.Properties.MaxLength = 50
        Me.DocName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.DocName.Size = New System.Drawing.Size(391, 20)
        Me.DocName.TabIndex = 8
        '
        'EiadaNo
        '
        Me.EiadaNo.EnterMoveNextControl = True
        Me.EiadaNo.Location = New System.Drawing.Point(103, 11)
        Me.EiadaNo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EiadaNo.Name = "EiadaNo"
        Me.EiadaNo.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaNo.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaNo.Properties.ReadOnly = True
        Me.EiadaNo.Size = New System.Drawing.Size(34, 20)
        Me.EiadaNo.TabIndex = 4
        Me.EiadaNo.TabStop = False
        Me.EiadaNo.Visible = False
        '
        'EiadaTypeName
        '
        Me.EiadaTypeName.EnterMoveNextControl = True
        Me.EiadaTypeName.Location = New System.Drawing.Point(307, 11)
        Me.EiadaTypeName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.EiadaTypeName.Name = "EiadaTypeName"
        Me.EiadaTypeName.Properties.Appearance.Options.UseTextOptions = True
        Me.EiadaTypeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EiadaTypeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EiadaTypeName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(-5, DevExpress.XtraEditors.Controls.ButtonPredefines)), New DevExpress.XtraEditors.Controls.EditorButton(CType(2, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        Me.EiadaTypeName.Properties.DisplayFormat.FormatString = "d"
        Me.EiadaTypeName.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaTypeName.Properties.EditFormat.FormatString = "d"
        Me.EiadaTypeName.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.EiadaTypeName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.EiadaTypeName.Size = New System.Drawing.Size(92, 20)
        Me.EiadaTypeName.TabIndex = 2
        Me.EiadaTypeName.Tag = "CLEAR"
        '
        'LabelControl45
        '
        Me.LabelControl45.Location = New System.Drawing.Point(404, 15)
        Me.LabelControl45.Name = "LabelControl45"
        Me.LabelControl45.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl45.TabIndex = 0
        Me.LabelControl45.Text = "نـوع الـقـسـم :"
        '
        'LabelControl16
        '
        Me.LabelControl16.Location = New System.Drawing.Point(404, 44)
        Me.LabelControl16.Name = "LabelControl16"
        Me.LabelControl16.Size = New System.Drawing.Size(71, 13)
        Me.LabelControl16.TabIndex = 6
        Me.LabelControl16.Text = "اسـم الـطـبـيـب :"
        '
        'FrmSearchAlkhadamat
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(780, 520)
        Me.MinimumSize = New System.Drawing.Size(660, 420)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.SidePanel3)
        Me.Controls.Add(Me.SidePanel1)
        Me.Controls.Add(Me.SidePanel2)
        Me.Controls.Add(Me.SideBottom2)
        Me.Controls.Add(Me.SideTop2)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.MinimizeBox = False
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmSearchAlkhadamat"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "الـبـحـث عـن خـدمـة"
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SideTop2.ResumeLayout(False)
        CType(Me.Group_1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Group_1.ResumeLayout(False)
        Me.Group_1.PerformLayout()
        CType(Me.EiadaName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaTypeNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaNo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EiadaTypeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        '
        'WorkflowGuidance
        '
        Me.WorkflowGuidance = New DevExpress.XtraEditors.LabelControl()
        Me.WorkflowGuidance.Name = "WorkflowGuidance"
        Me.WorkflowGuidance.AutoSizeMode = CType(1, DevExpress.XtraEditors.LabelAutoSizeMode)
        Me.WorkflowGuidance.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.WorkflowGuidance.Height = 44
        Me.WorkflowGuidance.Padding = New System.Windows.Forms.Padding(10, 4, 10, 4)
        Me.WorkflowGuidance.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.WorkflowGuidance.Appearance.Options.UseFont = True
        Me.WorkflowGuidance.Appearance.Options.UseTextOptions = True
        Me.WorkflowGuidance.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.WorkflowGuidance.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WorkflowGuidance.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.WorkflowGuidance.ToolTip = "اختر القسم ثم حدد الخدمات؛ الطبيب المنفذ اختياري، وتصل الخدمات إلى القسم المحدد."
        Me.Controls.Add(Me.WorkflowGuidance)
        Me.WorkflowGuidance.Text = ""
        Me.WorkflowGuidance.Height = 30
        '
        'HeaderLayout
        '
        Me.HeaderLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.HeaderLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.HeaderLayout.Padding = New System.Windows.Forms.Padding(10, 6, 10, 6)
        Me.HeaderLayout.ColumnCount = 3
        Me.HeaderLayout.RowCount = 2
        Me.HeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 118.0!))
        Me.HeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.HeaderLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 262.0!))
        Me.HeaderLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.HeaderLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.EiadaTypeName.Visible = False
        Me.EiadaName.Visible = False
        Me.DocName.Visible = False
        Me.LabelControl45.Visible = False
        Me.LabelControl17.Visible = False
        Me.LabelControl16.Visible = False
        '
        'ContextLabel
        '
        Me.ContextLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ContextLabel.Name = "ContextLabel"
        Me.ContextLabel.AutoSizeMode = CType(1, DevExpress.XtraEditors.LabelAutoSizeMode)
        Me.ContextLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContextLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.ContextLabel.Appearance.Options.UseFont = True
        Me.ContextLabel.Appearance.Options.UseTextOptions = True
        Me.ContextLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ContextLabel.AutoEllipsis = True
        Me.HeaderLayout.Controls.Add(Me.ContextLabel, 0, 0)
        Me.HeaderLayout.SetColumnSpan(Me.ContextLabel, 2)
        '
        'PickerActions
        '
        Me.PickerActions = New System.Windows.Forms.FlowLayoutPanel()
        Me.PickerActions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PickerActions.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.PickerActions.WrapContents = False
        '
        'BtnChooseDepartment
        '
        Me.BtnChooseDepartment = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnChooseDepartment.Name = "BtnChooseDepartment"
        Me.BtnChooseDepartment.Text = "القسم المنفذ"
        Me.BtnChooseDepartment.Size = New System.Drawing.Size(132, 34)
        Me.BtnChooseDepartment.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CStr(resources.GetObject("PickerDepartmentSvg")))))
        Me.BtnChooseDepartment.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnChooseDepartment.ImageOptions.Location = CType(3, DevExpress.XtraEditors.ImageLocation)
        Me.BtnChooseDepartment.ToolTip = "اختيار القسم الذي سينفذ الخدمات"
        '
        'BtnChooseDoctor
        '
        Me.BtnChooseDoctor = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnChooseDoctor.Name = "BtnChooseDoctor"
        Me.BtnChooseDoctor.Text = "المنفذ"
        Me.BtnChooseDoctor.Size = New System.Drawing.Size(112, 34)
        Me.BtnChooseDoctor.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CStr(resources.GetObject("PickerDoctorSvg")))))
        Me.BtnChooseDoctor.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnChooseDoctor.ImageOptions.Location = CType(3, DevExpress.XtraEditors.ImageLocation)
        Me.BtnChooseDoctor.ToolTip = "اختيار الطبيب أو الفني المنفذ اختياري"
        Me.PickerActions.Controls.Add(Me.BtnChooseDoctor)
        Me.PickerActions.Controls.Add(Me.BtnChooseDepartment)
        Me.HeaderLayout.Controls.Add(Me.PickerActions, 2, 0)
        '
        'SearchLabel
        '
        Me.SearchLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SearchLabel.Text = "رقم أو اسم الخدمة :"
        Me.SearchLabel.AutoSizeMode = CType(1, DevExpress.XtraEditors.LabelAutoSizeMode)
        Me.SearchLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.SearchLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SearchLabel.Appearance.Options.UseTextOptions = True
        '
        'ServiceSearch
        '
        Me.ServiceSearch = New DevExpress.XtraEditors.ButtonEdit()
        Me.ServiceSearch.Name = "ServiceSearch"
        Me.ServiceSearch.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.ServiceSearch.Properties.Buttons.Clear()
        Me.ServiceSearch.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(CType(10, DevExpress.XtraEditors.Controls.ButtonPredefines)))
        Me.ServiceSearch.Properties.NullValuePrompt = "بحث بالرقم أو الاسم أو الكود"
        Me.ServiceSearch.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!)
        Me.ServiceSearch.Properties.Appearance.Options.UseFont = True
        Me.ServiceSearch.TabIndex = 0
        Me.HeaderLayout.Controls.Add(Me.SearchLabel, 0, 1)
        Me.HeaderLayout.Controls.Add(Me.ServiceSearch, 1, 1)
        Me.HeaderLayout.SetColumnSpan(Me.ServiceSearch, 2)
        Me.Group_1.Controls.Add(Me.HeaderLayout)
        Me.HeaderLayout.BringToFront()
        '
        'CommandLayout
        '
        Me.CommandLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.CommandLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CommandLayout.Padding = New System.Windows.Forms.Padding(6)
        Me.CommandLayout.ColumnCount = 4
        Me.CommandLayout.RowCount = 1
        Me.CommandLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.CommandLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 140.0!))
        Me.CommandLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CommandLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 140.0!))
        '
        'BtnAddSelected
        '
        Me.BtnAddSelected = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAddSelected.Name = "BtnAddSelected"
        Me.BtnAddSelected.Text = "إضافة المحدد"
        Me.BtnAddSelected.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnAddSelected.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CStr(resources.GetObject("PickerAddSvg")))))
        Me.BtnAddSelected.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnAddSelected.ToolTip = "إضافة الخدمات المحددة إلى الفاتورة"
        '
        'SelectedOnly
        '
        Me.SelectedOnly = New DevExpress.XtraEditors.CheckEdit()
        Me.SelectedOnly.Name = "SelectedOnly"
        Me.SelectedOnly.Text = "المحدد فقط"
        Me.SelectedOnly.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'SelectionCount
        '
        Me.SelectionCount = New DevExpress.XtraEditors.LabelControl()
        Me.SelectionCount.AutoSizeMode = CType(1, DevExpress.XtraEditors.LabelAutoSizeMode)
        Me.SelectionCount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SelectionCount.Appearance.Options.UseTextOptions = True
        Me.SelectionCount.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.SelectionCount.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.SelectionCount.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SelectionCount.Text = "المحدد: 0"
        '
        'BtnClearSelection
        '
        Me.BtnClearSelection = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClearSelection.Name = "BtnClearSelection"
        Me.BtnClearSelection.Text = "مسح التحديد"
        Me.BtnClearSelection.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnClearSelection.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CStr(resources.GetObject("PickerClearSvg")))))
        Me.BtnClearSelection.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnClearSelection.ToolTip = "إلغاء جميع الخدمات المحددة، بما فيها المخفية بالبحث"
        Me.CommandLayout.Controls.Add(Me.BtnAddSelected, 0, 0)
        Me.CommandLayout.Controls.Add(Me.SelectedOnly, 1, 0)
        Me.CommandLayout.Controls.Add(Me.SelectionCount, 2, 0)
        Me.CommandLayout.Controls.Add(Me.BtnClearSelection, 3, 0)
        Me.SidePanel3.Controls.Add(Me.CommandLayout)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents G_IDNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_exam_no As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEiadaTypeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEiadaName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents SidePanel3 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SidePanel1 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SidePanel2 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideBottom2 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideTop2 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents EiadaTypeNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl45 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EiadaTypeName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents EiadaNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents EiadaName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl17 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DocNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents DocName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl16 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Group_1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents WorkflowGuidance As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HeaderLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CommandLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ServiceSearch As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents SearchLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SearchDelay As System.Windows.Forms.Timer
    Friend WithEvents SelectedOnly As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents BtnChooseDepartment As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnChooseDoctor As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ContextLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PickerActions As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents SelectionCount As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnAddSelected As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClearSelection As DevExpress.XtraEditors.SimpleButton
End Class
