<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCashFlowSetup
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmFinancialStatements))
        Me.TreeListAccounts = New DevExpress.XtraTreeList.TreeList()
        Me.colTreeNum = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.colTreeName = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.colTreeType = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.colDirectActivityName = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.colEffectiveActivityName = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.colEffectiveLineCaption = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.GroupMapping = New DevExpress.XtraEditors.GroupControl()
        Me.EffectiveActivity = New DevExpress.XtraEditors.LabelControl()
        Me.LabelOrder = New DevExpress.XtraEditors.LabelControl()
        Me.DisplayOrder = New DevExpress.XtraEditors.TextEdit()
        Me.LabelCaption = New DevExpress.XtraEditors.LabelControl()
        Me.LineCaption = New DevExpress.XtraEditors.TextEdit()
        Me.LabelActivity = New DevExpress.XtraEditors.LabelControl()
        Me.ActivityName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.SelectedTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.PanelButtons = New DevExpress.XtraEditors.PanelControl()
        Me.SaveStatus = New SilaSaveStatusBar()
        Me.BtnSeed = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClear = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.TreeListAccounts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupMapping, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupMapping.SuspendLayout()
        CType(Me.DisplayOrder.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LineCaption.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ActivityName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SelectedTreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelButtons, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'TreeListAccounts
        '
        Me.TreeListAccounts.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {Me.colTreeNum, Me.colTreeName, Me.colTreeType, Me.colDirectActivityName, Me.colEffectiveActivityName, Me.colEffectiveLineCaption})
        Me.TreeListAccounts.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeListAccounts.Location = New System.Drawing.Point(0, 125)
        Me.TreeListAccounts.Name = "TreeListAccounts"
        Me.TreeListAccounts.OptionsBehavior.Editable = False
        Me.TreeListAccounts.OptionsBehavior.ReadOnly = True
        Me.TreeListAccounts.OptionsFind.AlwaysVisible = True
        Me.TreeListAccounts.OptionsView.FocusRectStyle = DevExpress.XtraTreeList.DrawFocusRectStyle.RowFullFocus
        Me.TreeListAccounts.OptionsView.ShowIndicator = False
        Me.TreeListAccounts.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeListAccounts.Size = New System.Drawing.Size(1114, 520)
        Me.TreeListAccounts.TabIndex = 1
        Me.ConfigureTreeColumnAlignment(Me.colTreeNum)
        Me.ConfigureTreeColumnAlignment(Me.colTreeName)
        Me.ConfigureTreeColumnAlignment(Me.colTreeType)
        Me.ConfigureTreeColumnAlignment(Me.colDirectActivityName)
        Me.ConfigureTreeColumnAlignment(Me.colEffectiveActivityName)
        Me.ConfigureTreeColumnAlignment(Me.colEffectiveLineCaption)
        '
        'colTreeNum
        '
        Me.colTreeNum.Caption = "رقم الحساب"
        Me.colTreeNum.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeNum.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeNum.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeNum.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeNum.FieldName = "TreeNum"
        Me.colTreeNum.Name = "colTreeNum"
        Me.colTreeNum.Visible = True
        Me.colTreeNum.VisibleIndex = 0
        Me.colTreeNum.Width = 100
        '
        'colTreeName
        '
        Me.colTreeName.Caption = "اسم الحساب"
        Me.colTreeName.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName.FieldName = "TreeName"
        Me.colTreeName.Name = "colTreeName"
        Me.colTreeName.Visible = True
        Me.colTreeName.VisibleIndex = 1
        Me.colTreeName.Width = 220
        '
        'colTreeType
        '
        Me.colTreeType.Caption = "نوع الحساب"
        Me.colTreeType.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeType.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeType.FieldName = "TreeType"
        Me.colTreeType.Name = "colTreeType"
        Me.colTreeType.Visible = True
        Me.colTreeType.VisibleIndex = 2
        Me.colTreeType.Width = 120
        '
        'colDirectActivityName
        '
        Me.colDirectActivityName.Caption = "التصنيف المباشر"
        Me.colDirectActivityName.AppearanceCell.Options.UseTextOptions = True
        Me.colDirectActivityName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDirectActivityName.AppearanceHeader.Options.UseTextOptions = True
        Me.colDirectActivityName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDirectActivityName.FieldName = "DirectActivityName"
        Me.colDirectActivityName.Name = "colDirectActivityName"
        Me.colDirectActivityName.Visible = True
        Me.colDirectActivityName.VisibleIndex = 3
        Me.colDirectActivityName.Width = 150
        '
        'colEffectiveActivityName
        '
        Me.colEffectiveActivityName.Caption = "التصنيف الفعلي"
        Me.colEffectiveActivityName.AppearanceCell.Options.UseTextOptions = True
        Me.colEffectiveActivityName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEffectiveActivityName.AppearanceHeader.Options.UseTextOptions = True
        Me.colEffectiveActivityName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEffectiveActivityName.FieldName = "EffectiveActivityName"
        Me.colEffectiveActivityName.Name = "colEffectiveActivityName"
        Me.colEffectiveActivityName.Visible = True
        Me.colEffectiveActivityName.VisibleIndex = 4
        Me.colEffectiveActivityName.Width = 150
        '
        'colEffectiveLineCaption
        '
        Me.colEffectiveLineCaption.Caption = "بيان التجميع"
        Me.colEffectiveLineCaption.AppearanceCell.Options.UseTextOptions = True
        Me.colEffectiveLineCaption.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEffectiveLineCaption.AppearanceHeader.Options.UseTextOptions = True
        Me.colEffectiveLineCaption.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEffectiveLineCaption.FieldName = "EffectiveLineCaption"
        Me.colEffectiveLineCaption.Name = "colEffectiveLineCaption"
        Me.colEffectiveLineCaption.Visible = True
        Me.colEffectiveLineCaption.VisibleIndex = 5
        Me.colEffectiveLineCaption.Width = 250
        '
        'GroupMapping
        '
        Me.GroupMapping.Controls.Add(Me.EffectiveActivity)
        Me.GroupMapping.Controls.Add(Me.LabelOrder)
        Me.GroupMapping.Controls.Add(Me.DisplayOrder)
        Me.GroupMapping.Controls.Add(Me.LabelCaption)
        Me.GroupMapping.Controls.Add(Me.LineCaption)
        Me.GroupMapping.Controls.Add(Me.LabelActivity)
        Me.GroupMapping.Controls.Add(Me.ActivityName)
        Me.GroupMapping.Controls.Add(Me.SelectedTreeID)
        Me.GroupMapping.Dock = System.Windows.Forms.DockStyle.Top
        Me.GroupMapping.Location = New System.Drawing.Point(0, 0)
        Me.GroupMapping.Name = "GroupMapping"
        Me.GroupMapping.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.GroupMapping.Size = New System.Drawing.Size(1114, 125)
        Me.GroupMapping.TabIndex = 0
        Me.GroupMapping.Text = "تصنيف الحساب المحدد"
        '
        'EffectiveActivity
        '
        Me.EffectiveActivity.Appearance.ForeColor = System.Drawing.Color.DimGray
        Me.EffectiveActivity.Appearance.Options.UseForeColor = True
        Me.EffectiveActivity.Location = New System.Drawing.Point(51, 92)
        Me.EffectiveActivity.Name = "EffectiveActivity"
        Me.EffectiveActivity.Size = New System.Drawing.Size(74, 13)
        Me.EffectiveActivity.TabIndex = 7
        Me.EffectiveActivity.Text = "التصنيف الفعلي:"
        '
        'LabelOrder
        '
        Me.LabelOrder.Location = New System.Drawing.Point(316, 40)
        Me.LabelOrder.Name = "LabelOrder"
        Me.LabelOrder.Size = New System.Drawing.Size(38, 13)
        Me.LabelOrder.TabIndex = 6
        Me.LabelOrder.Text = "الترتيب:"
        '
        'DisplayOrder
        '
        Me.DisplayOrder.Location = New System.Drawing.Point(204, 37)
        Me.DisplayOrder.Name = "DisplayOrder"
        Me.DisplayOrder.Properties.Appearance.Options.UseTextOptions = True
        Me.DisplayOrder.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DisplayOrder.Size = New System.Drawing.Size(100, 20)
        Me.DisplayOrder.TabIndex = 2
        '
        'LabelCaption
        '
        Me.LabelCaption.Location = New System.Drawing.Point(976, 81)
        Me.LabelCaption.Name = "LabelCaption"
        Me.LabelCaption.Size = New System.Drawing.Size(63, 13)
        Me.LabelCaption.TabIndex = 4
        Me.LabelCaption.Text = "بيان التجميع:"
        '
        'LineCaption
        '
        Me.LineCaption.Location = New System.Drawing.Point(369, 78)
        Me.LineCaption.Name = "LineCaption"
        Me.LineCaption.Size = New System.Drawing.Size(595, 20)
        Me.LineCaption.TabIndex = 1
        '
        'LabelActivity
        '
        Me.LabelActivity.Location = New System.Drawing.Point(973, 40)
        Me.LabelActivity.Name = "LabelActivity"
        Me.LabelActivity.Size = New System.Drawing.Size(66, 13)
        Me.LabelActivity.TabIndex = 2
        Me.LabelActivity.Text = "نوع التدفق:"
        '
        'ActivityName
        '
        Me.ActivityName.Location = New System.Drawing.Point(696, 37)
        Me.ActivityName.Name = "ActivityName"
        Me.ActivityName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ActivityName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ActivityName.Size = New System.Drawing.Size(268, 20)
        Me.ActivityName.TabIndex = 0
        '
        'SelectedTreeID
        '
        Me.SelectedTreeID.Location = New System.Drawing.Point(12, 37)
        Me.SelectedTreeID.Name = "SelectedTreeID"
        Me.SelectedTreeID.Size = New System.Drawing.Size(100, 20)
        Me.SelectedTreeID.TabIndex = 8
        Me.SelectedTreeID.Visible = False
        '
        'PanelButtons
        '
        Me.PanelButtons.Controls.Add(Me.BtnSeed)
        Me.PanelButtons.Controls.Add(Me.BtnClear)
        Me.PanelButtons.Controls.Add(Me.BtnSave)
        Me.PanelButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelButtons.Location = New System.Drawing.Point(0, 645)
        Me.PanelButtons.Name = "PanelButtons"
        Me.PanelButtons.Size = New System.Drawing.Size(1114, 45)
        Me.PanelButtons.TabIndex = 2
        '
        'BtnSeed
        '
        Me.BtnSeed.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSeed.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSeed.ImageOptions.SvgImage = CType(resources.GetObject("IconSetup"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSeed.ImageOptions.SvgImageSize = New System.Drawing.Size(28, 28)
        Me.BtnSeed.Location = New System.Drawing.Point(959, 2)
        Me.BtnSeed.Name = "BtnSeed"
        Me.BtnSeed.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSeed.Size = New System.Drawing.Size(51, 41)
        Me.BtnSeed.TabIndex = 2
        Me.BtnSeed.ToolTip = "كيف يُقترح تصنيف الحسابات تلقائيًا"
        '
        'BtnClear
        '
        Me.BtnClear.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnClear.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnClear.ImageOptions.SvgImage = CType(resources.GetObject("IconClose"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnClear.ImageOptions.SvgImageSize = New System.Drawing.Size(28, 28)
        Me.BtnClear.Location = New System.Drawing.Point(1010, 2)
        Me.BtnClear.Name = "BtnClear"
        Me.BtnClear.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnClear.Size = New System.Drawing.Size(51, 41)
        Me.BtnClear.TabIndex = 1
        Me.BtnClear.ToolTip = "مسح التصنيف المباشر للحساب المحدد"
        '
        'BtnSave
        '
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("IconSave"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.ImageOptions.SvgImageSize = New System.Drawing.Size(28, 28)
        Me.BtnSave.Location = New System.Drawing.Point(1061, 2)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Size = New System.Drawing.Size(51, 41)
        Me.BtnSave.TabIndex = 0
        Me.BtnSave.ToolTip = "حفظ تصنيف حساب التدفقات"
        '
        'FrmCashFlowSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1114, 700)
        '
        'SaveStatus
        '
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.RecordIdControlName = "SelectedTreeID"
        Me.SaveStatus.TrackedInputControlNames = "ActivityName;LineCaption;DisplayOrder"
        Me.Controls.Add(Me.TreeListAccounts)
        Me.Controls.Add(Me.GroupMapping)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.PanelButtons)
        Me.KeyPreview = True
        Me.MinimizeBox = False
        Me.Name = "FrmCashFlowSetup"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "إعداد تصنيف حسابات التدفقات النقدية"
        CType(Me.TreeListAccounts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupMapping, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupMapping.ResumeLayout(False)
        Me.GroupMapping.PerformLayout()
        CType(Me.DisplayOrder.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LineCaption.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ActivityName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SelectedTreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelButtons, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TreeListAccounts As DevExpress.XtraTreeList.TreeList
    Friend WithEvents colTreeNum As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents colTreeName As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents colTreeType As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents colDirectActivityName As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents colEffectiveActivityName As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents colEffectiveLineCaption As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents GroupMapping As DevExpress.XtraEditors.GroupControl
    Friend WithEvents EffectiveActivity As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelOrder As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DisplayOrder As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LineCaption As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelActivity As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ActivityName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents SelectedTreeID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PanelButtons As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnSeed As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClear As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SaveStatus As SilaSaveStatusBar
End Class
