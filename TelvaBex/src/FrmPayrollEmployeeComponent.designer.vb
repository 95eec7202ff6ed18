<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPayrollEmployeeComponent
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(disposing As Boolean)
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPayrollEmployeeComponent))
        Me.PanelTop = New DevExpress.XtraEditors.PanelControl()
        Me.LblNote = New DevExpress.XtraEditors.LabelControl()
        Me.TxtNote = New DevExpress.XtraEditors.MemoEdit()
        Me.ChkActive = New DevExpress.XtraEditors.CheckEdit()
        Me.TxtEffectiveAmount = New DevExpress.XtraEditors.TextEdit()
        Me.LblEffectiveAmount = New DevExpress.XtraEditors.LabelControl()
        Me.DateTo = New DevExpress.XtraEditors.DateEdit()
        Me.LblDateTo = New DevExpress.XtraEditors.LabelControl()
        Me.DateFrom = New DevExpress.XtraEditors.DateEdit()
        Me.LblDateFrom = New DevExpress.XtraEditors.LabelControl()
        Me.TxtQuantity = New DevExpress.XtraEditors.TextEdit()
        Me.LblQuantity = New DevExpress.XtraEditors.LabelControl()
        Me.TxtRate = New DevExpress.XtraEditors.TextEdit()
        Me.LblRate = New DevExpress.XtraEditors.LabelControl()
        Me.TxtAmount = New DevExpress.XtraEditors.TextEdit()
        Me.LblAmount = New DevExpress.XtraEditors.LabelControl()
        Me.CmbComponentType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblComponentType = New DevExpress.XtraEditors.LabelControl()
        Me.BtnEmployeeSearch = New DevExpress.XtraEditors.SimpleButton()
        Me.TxtEmployee = New DevExpress.XtraEditors.TextEdit()
        Me.LblEmployee = New DevExpress.XtraEditors.LabelControl()
        Me.PanelBottom = New DevExpress.XtraEditors.PanelControl()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.GroupControlGrid = New DevExpress.XtraEditors.GroupControl()
        Me.SaveStatus = New SilaSaveStatusBar()
        Me.Grid = New DevExpress.XtraGrid.GridControl()
        Me.View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        CType(Me.PanelTop, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelTop.SuspendLayout()
        CType(Me.TxtNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkActive.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtEffectiveAmount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DateTo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DateTo.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DateFrom.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DateFrom.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtQuantity.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtRate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtAmount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CmbComponentType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtEmployee.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelBottom.SuspendLayout()
        CType(Me.GroupControlGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControlGrid.SuspendLayout()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.View, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.Controls.Add(Me.GroupControl1)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(1069, 151)
        Me.PanelTop.TabIndex = 0
        '
        'LblNote
        '
        Me.LblNote.Location = New System.Drawing.Point(1013, 95)
        Me.LblNote.Name = "LblNote"
        Me.LblNote.Size = New System.Drawing.Size(40, 13)
        Me.LblNote.TabIndex = 19
        Me.LblNote.Text = "ملاحظة :"
        '
        'TxtNote
        '
        Me.TxtNote.Location = New System.Drawing.Point(5, 91)
        Me.TxtNote.Name = "TxtNote"
        Me.TxtNote.Size = New System.Drawing.Size(1002, 48)
        Me.TxtNote.TabIndex = 18
        '
        'ChkActive
        '
        Me.ChkActive.EditValue = True
        Me.ChkActive.Location = New System.Drawing.Point(6, 29)
        Me.ChkActive.Name = "ChkActive"
        Me.ChkActive.Properties.AutoWidth = True
        Me.ChkActive.Properties.Caption = "نشط"
        Me.ChkActive.Size = New System.Drawing.Size(46, 20)
        Me.ChkActive.TabIndex = 17
        '
        'TxtEffectiveAmount
        '
        Me.TxtEffectiveAmount.Location = New System.Drawing.Point(726, 58)
        Me.TxtEffectiveAmount.Name = "TxtEffectiveAmount"
        Me.TxtEffectiveAmount.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtEffectiveAmount.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtEffectiveAmount.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtEffectiveAmount.Properties.ReadOnly = True
        Me.TxtEffectiveAmount.Size = New System.Drawing.Size(97, 22)
        Me.TxtEffectiveAmount.TabIndex = 16
        '
        'LblEffectiveAmount
        '
        Me.LblEffectiveAmount.Location = New System.Drawing.Point(831, 63)
        Me.LblEffectiveAmount.Name = "LblEffectiveAmount"
        Me.LblEffectiveAmount.Size = New System.Drawing.Size(80, 13)
        Me.LblEffectiveAmount.TabIndex = 15
        Me.LblEffectiveAmount.Text = "القيمة المحتسبة :"
        '
        'DateTo
        '
        Me.DateTo.EditValue = Nothing
        Me.DateTo.Location = New System.Drawing.Point(345, 58)
        Me.DateTo.Name = "DateTo"
        Me.DateTo.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DateTo.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DateTo.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.DateTo.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.DateTo.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        Me.DateTo.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.DateTo.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.DateTo.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.DateTo.Size = New System.Drawing.Size(130, 22)
        Me.DateTo.TabIndex = 14
        '
        'LblDateTo
        '
        Me.LblDateTo.Location = New System.Drawing.Point(483, 63)
        Me.LblDateTo.Name = "LblDateTo"
        Me.LblDateTo.Size = New System.Drawing.Size(48, 13)
        Me.LblDateTo.TabIndex = 13
        Me.LblDateTo.Text = "إلى تاريخ :"
        '
        'DateFrom
        '
        Me.DateFrom.EditValue = Nothing
        Me.DateFrom.Location = New System.Drawing.Point(537, 58)
        Me.DateFrom.Name = "DateFrom"
        Me.DateFrom.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DateFrom.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DateFrom.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.DateFrom.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.DateFrom.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        Me.DateFrom.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.DateFrom.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.DateFrom.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.DateFrom.Size = New System.Drawing.Size(130, 22)
        Me.DateFrom.TabIndex = 12
        '
        'LblDateFrom
        '
        Me.LblDateFrom.Location = New System.Drawing.Point(675, 63)
        Me.LblDateFrom.Name = "LblDateFrom"
        Me.LblDateFrom.Size = New System.Drawing.Size(45, 13)
        Me.LblDateFrom.TabIndex = 11
        Me.LblDateFrom.Text = "من تاريخ :"
        '
        'TxtQuantity
        '
        Me.TxtQuantity.Location = New System.Drawing.Point(917, 58)
        Me.TxtQuantity.Name = "TxtQuantity"
        Me.TxtQuantity.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtQuantity.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtQuantity.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtQuantity.Size = New System.Drawing.Size(90, 22)
        Me.TxtQuantity.TabIndex = 10
        '
        'LblQuantity
        '
        Me.LblQuantity.Location = New System.Drawing.Point(1013, 63)
        Me.LblQuantity.Name = "LblQuantity"
        Me.LblQuantity.Size = New System.Drawing.Size(35, 13)
        Me.LblQuantity.TabIndex = 9
        Me.LblQuantity.Text = "الكمية :"
        '
        'TxtRate
        '
        Me.TxtRate.Location = New System.Drawing.Point(58, 28)
        Me.TxtRate.Name = "TxtRate"
        Me.TxtRate.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtRate.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtRate.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtRate.Size = New System.Drawing.Size(90, 22)
        Me.TxtRate.TabIndex = 8
        '
        'LblRate
        '
        Me.LblRate.Location = New System.Drawing.Point(156, 33)
        Me.LblRate.Name = "LblRate"
        Me.LblRate.Size = New System.Drawing.Size(36, 13)
        Me.LblRate.TabIndex = 7
        Me.LblRate.Text = "النسبة :"
        '
        'TxtAmount
        '
        Me.TxtAmount.Location = New System.Drawing.Point(198, 28)
        Me.TxtAmount.Name = "TxtAmount"
        Me.TxtAmount.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtAmount.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtAmount.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtAmount.Size = New System.Drawing.Size(100, 22)
        Me.TxtAmount.TabIndex = 6
        '
        'LblAmount
        '
        Me.LblAmount.Location = New System.Drawing.Point(306, 33)
        Me.LblAmount.Name = "LblAmount"
        Me.LblAmount.Size = New System.Drawing.Size(33, 13)
        Me.LblAmount.TabIndex = 5
        Me.LblAmount.Text = "المبلغ :"
        '
        'CmbComponentType
        '
        Me.CmbComponentType.Location = New System.Drawing.Point(345, 28)
        Me.CmbComponentType.Name = "CmbComponentType"
        Me.CmbComponentType.Properties.Appearance.Options.UseTextOptions = True
        Me.CmbComponentType.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CmbComponentType.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CmbComponentType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CmbComponentType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CmbComponentType.Size = New System.Drawing.Size(322, 22)
        Me.CmbComponentType.TabIndex = 4
        '
        'LblComponentType
        '
        Me.LblComponentType.Location = New System.Drawing.Point(675, 33)
        Me.LblComponentType.Name = "LblComponentType"
        Me.LblComponentType.Size = New System.Drawing.Size(27, 13)
        Me.LblComponentType.TabIndex = 3
        Me.LblComponentType.Text = "البند :"
        '
        'BtnEmployeeSearch
        '
        Me.BtnEmployeeSearch.ImageOptions.Image = CType(resources.GetObject("BtnEmployeeSearch.ImageOptions.Image"), System.Drawing.Image)
        Me.BtnEmployeeSearch.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnEmployeeSearch.Location = New System.Drawing.Point(728, 29)
        Me.BtnEmployeeSearch.Name = "BtnEmployeeSearch"
        Me.BtnEmployeeSearch.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnEmployeeSearch.Size = New System.Drawing.Size(20, 20)
        Me.BtnEmployeeSearch.TabIndex = 2
        Me.BtnEmployeeSearch.ToolTip = "اختيار الموظف"
        '
        'TxtEmployee
        '
        Me.TxtEmployee.Location = New System.Drawing.Point(726, 28)
        Me.TxtEmployee.Name = "TxtEmployee"
        Me.TxtEmployee.Properties.Appearance.Options.UseTextOptions = True
        Me.TxtEmployee.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TxtEmployee.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TxtEmployee.Properties.ReadOnly = True
        Me.TxtEmployee.Size = New System.Drawing.Size(281, 22)
        Me.TxtEmployee.TabIndex = 1
        '
        'LblEmployee
        '
        Me.LblEmployee.Location = New System.Drawing.Point(1013, 33)
        Me.LblEmployee.Name = "LblEmployee"
        Me.LblEmployee.Size = New System.Drawing.Size(45, 13)
        Me.LblEmployee.TabIndex = 0
        Me.LblEmployee.Text = "الموظف :"
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.BtnRefresh)
        Me.PanelBottom.Controls.Add(Me.BtnNew)
        Me.PanelBottom.Controls.Add(Me.BtnDelete)
        Me.PanelBottom.Controls.Add(Me.BtnSave)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 605)
        Me.PanelBottom.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelBottom.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(1069, 45)
        Me.PanelBottom.TabIndex = 1
        '
        'BtnRefresh
        '
        Me.BtnRefresh.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnRefresh.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnRefresh.ImageOptions.SvgImage = CType(resources.GetObject("BtnRefresh.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnRefresh.Location = New System.Drawing.Point(865, 2)
        Me.BtnRefresh.Name = "BtnRefresh"
        Me.BtnRefresh.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRefresh.Size = New System.Drawing.Size(51, 41)
        Me.BtnRefresh.TabIndex = 0
        Me.BtnRefresh.TabStop = False
        Me.BtnRefresh.ToolTip = "تحديث"
        '
        'BtnNew
        '
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.Location = New System.Drawing.Point(916, 2)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Size = New System.Drawing.Size(51, 41)
        Me.BtnNew.TabIndex = 1
        Me.BtnNew.TabStop = False
        Me.BtnNew.ToolTip = "جديد"
        '
        'BtnDelete
        '
        Me.BtnDelete.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnDelete.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnDelete.ImageOptions.SvgImage = CType(resources.GetObject("BtnDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnDelete.Location = New System.Drawing.Point(967, 2)
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDelete.Size = New System.Drawing.Size(51, 41)
        Me.BtnDelete.TabIndex = 2
        Me.BtnDelete.TabStop = False
        Me.BtnDelete.ToolTip = "حذف"
        '
        'BtnSave
        '
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.Location = New System.Drawing.Point(1018, 2)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Size = New System.Drawing.Size(51, 41)
        Me.BtnSave.TabIndex = 3
        Me.BtnSave.TabStop = False
        Me.BtnSave.ToolTip = "حفظ"
        '
        'GroupControlGrid
        '
        Me.GroupControlGrid.Controls.Add(Me.Grid)
        Me.GroupControlGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControlGrid.Location = New System.Drawing.Point(0, 151)
        Me.GroupControlGrid.Name = "GroupControlGrid"
        Me.GroupControlGrid.Size = New System.Drawing.Size(1069, 454)
        Me.GroupControlGrid.TabIndex = 2
        Me.GroupControlGrid.Text = "سجل بنود الموظفين"
        '
        'Grid
        '
        Me.Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Grid.Location = New System.Drawing.Point(2, 22)
        Me.Grid.MainView = Me.View
        Me.Grid.Name = "Grid"
        Me.Grid.Size = New System.Drawing.Size(1065, 430)
        Me.Grid.TabIndex = 2
        Me.Grid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.View})
        '
        'View
        '
        Me.View.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.View.GridControl = Me.Grid
        Me.View.Name = "View"
        Me.View.OptionsBehavior.Editable = False
        Me.View.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.View.OptionsView.ColumnAutoWidth = True
        Me.View.OptionsView.ColumnHeaderAutoHeight = DevExpress.Utils.DefaultBoolean.[False]
        Me.View.OptionsView.ShowAutoFilterRow = True
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.BtnEmployeeSearch)
        Me.GroupControl1.Controls.Add(Me.TxtNote)
        Me.GroupControl1.Controls.Add(Me.LblNote)
        Me.GroupControl1.Controls.Add(Me.LblEmployee)
        Me.GroupControl1.Controls.Add(Me.TxtEmployee)
        Me.GroupControl1.Controls.Add(Me.ChkActive)
        Me.GroupControl1.Controls.Add(Me.TxtEffectiveAmount)
        Me.GroupControl1.Controls.Add(Me.LblComponentType)
        Me.GroupControl1.Controls.Add(Me.LblEffectiveAmount)
        Me.GroupControl1.Controls.Add(Me.CmbComponentType)
        Me.GroupControl1.Controls.Add(Me.DateTo)
        Me.GroupControl1.Controls.Add(Me.LblAmount)
        Me.GroupControl1.Controls.Add(Me.LblDateTo)
        Me.GroupControl1.Controls.Add(Me.TxtAmount)
        Me.GroupControl1.Controls.Add(Me.DateFrom)
        Me.GroupControl1.Controls.Add(Me.LblRate)
        Me.GroupControl1.Controls.Add(Me.LblDateFrom)
        Me.GroupControl1.Controls.Add(Me.TxtRate)
        Me.GroupControl1.Controls.Add(Me.TxtQuantity)
        Me.GroupControl1.Controls.Add(Me.LblQuantity)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControl1.Location = New System.Drawing.Point(3, 2)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(1064, 147)
        Me.GroupControl1.TabIndex = 20
        Me.GroupControl1.Text = "بيانات بند الموظف"
        '
        'FrmPayrollEmployeeComponent
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1069, 650)
        '
        'SaveStatus
        '
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.RecordTitleControlName = "TxtEmployee"
        Me.SaveStatus.TrackedInputControlNames = "TxtEmployee;CmbComponentType;TxtAmount;TxtRate;TxtQuantity;DateFrom;DateTo;ChkActive;TxtNote"
        Me.Controls.Add(Me.GroupControlGrid)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.PanelBottom)
        Me.Controls.Add(Me.PanelTop)
        Me.MinimumSize = New System.Drawing.Size(920, 560)
        Me.Name = "FrmPayrollEmployeeComponent"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "بنود الموظفين"
        CType(Me.PanelTop, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelTop.ResumeLayout(False)
        CType(Me.TxtNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkActive.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtEffectiveAmount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DateTo.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DateTo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DateFrom.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DateFrom.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtQuantity.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtRate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtAmount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CmbComponentType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtEmployee.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelBottom.ResumeLayout(False)
        CType(Me.GroupControlGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControlGrid.ResumeLayout(False)
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.View, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PanelTop As DevExpress.XtraEditors.PanelControl
    Friend WithEvents PanelBottom As DevExpress.XtraEditors.PanelControl
    Friend WithEvents GroupControlGrid As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Grid As DevExpress.XtraGrid.GridControl
    Friend WithEvents View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents TxtEmployee As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnEmployeeSearch As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CmbComponentType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents TxtAmount As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtRate As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtQuantity As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtEffectiveAmount As DevExpress.XtraEditors.TextEdit
    Friend WithEvents DateFrom As DevExpress.XtraEditors.DateEdit
    Friend WithEvents DateTo As DevExpress.XtraEditors.DateEdit
    Friend WithEvents ChkActive As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents TxtNote As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LblNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblEffectiveAmount As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblDateTo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblDateFrom As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblQuantity As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblRate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblAmount As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblComponentType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblEmployee As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents SaveStatus As SilaSaveStatusBar
End Class
