<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmFatoraOrderPathHistory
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
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colSequence = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colPreviousStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colNewStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colChangedByUserName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colChangedDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colChangedTime = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PanelBottom = New DevExpress.XtraEditors.PanelControl()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(0, 0)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(900, 452)
        Me.GridControl1.TabIndex = 0
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colSequence, Me.colPreviousStatus, Me.colNewStatus, Me.colChangedByUserName, Me.colChangedDate, Me.colChangedTime})
        Me.GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.False
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.False
        Me.GridView1.OptionsBehavior.Editable = False
        Me.GridView1.OptionsCustomization.AllowFilter = False
        Me.GridView1.OptionsCustomization.AllowGroup = False
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridView1.OptionsView.ShowAutoFilterRow = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'colSequence
        '
        Me.colSequence.Caption = "التسلسل"
        Me.colSequence.AppearanceCell.Options.UseTextOptions = True
        Me.colSequence.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSequence.AppearanceHeader.Options.UseTextOptions = True
        Me.colSequence.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSequence.FieldName = "Sequence"
        Me.colSequence.MaxWidth = 80
        Me.colSequence.MinWidth = 65
        Me.colSequence.Name = "colSequence"
        Me.colSequence.OptionsColumn.AllowEdit = False
        Me.colSequence.OptionsColumn.ReadOnly = True
        Me.colSequence.Visible = True
        Me.colSequence.VisibleIndex = 0
        Me.colSequence.Width = 70
        '
        'colPreviousStatus
        '
        Me.colPreviousStatus.Caption = "الحالة السابقة"
        Me.colPreviousStatus.AppearanceCell.Options.UseTextOptions = True
        Me.colPreviousStatus.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colPreviousStatus.AppearanceHeader.Options.UseTextOptions = True
        Me.colPreviousStatus.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colPreviousStatus.FieldName = "PreviousStatusCaption"
        Me.colPreviousStatus.MinWidth = 145
        Me.colPreviousStatus.Name = "colPreviousStatus"
        Me.colPreviousStatus.OptionsColumn.AllowEdit = False
        Me.colPreviousStatus.OptionsColumn.ReadOnly = True
        Me.colPreviousStatus.Visible = True
        Me.colPreviousStatus.VisibleIndex = 1
        Me.colPreviousStatus.Width = 165
        '
        'colNewStatus
        '
        Me.colNewStatus.Caption = "الحالة الجديدة"
        Me.colNewStatus.AppearanceCell.Options.UseTextOptions = True
        Me.colNewStatus.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colNewStatus.AppearanceHeader.Options.UseTextOptions = True
        Me.colNewStatus.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colNewStatus.FieldName = "NewStatusCaption"
        Me.colNewStatus.MinWidth = 145
        Me.colNewStatus.Name = "colNewStatus"
        Me.colNewStatus.OptionsColumn.AllowEdit = False
        Me.colNewStatus.OptionsColumn.ReadOnly = True
        Me.colNewStatus.Visible = True
        Me.colNewStatus.VisibleIndex = 2
        Me.colNewStatus.Width = 165
        '
        'colChangedByUserName
        '
        Me.colChangedByUserName.Caption = "المستخدم"
        Me.colChangedByUserName.AppearanceCell.Options.UseTextOptions = True
        Me.colChangedByUserName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colChangedByUserName.AppearanceHeader.Options.UseTextOptions = True
        Me.colChangedByUserName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colChangedByUserName.FieldName = "ChangedByUserName"
        Me.colChangedByUserName.MinWidth = 150
        Me.colChangedByUserName.Name = "colChangedByUserName"
        Me.colChangedByUserName.OptionsColumn.AllowEdit = False
        Me.colChangedByUserName.OptionsColumn.ReadOnly = True
        Me.colChangedByUserName.Visible = True
        Me.colChangedByUserName.VisibleIndex = 3
        Me.colChangedByUserName.Width = 180
        '
        'colChangedDate
        '
        Me.colChangedDate.Caption = "التاريخ"
        Me.colChangedDate.AppearanceCell.Options.UseTextOptions = True
        Me.colChangedDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colChangedDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colChangedDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colChangedDate.FieldName = "ChangedDate"
        Me.colChangedDate.MinWidth = 110
        Me.colChangedDate.Name = "colChangedDate"
        Me.colChangedDate.OptionsColumn.AllowEdit = False
        Me.colChangedDate.OptionsColumn.ReadOnly = True
        Me.colChangedDate.Visible = True
        Me.colChangedDate.VisibleIndex = 4
        Me.colChangedDate.Width = 120
        '
        'colChangedTime
        '
        Me.colChangedTime.Caption = "الوقت"
        Me.colChangedTime.AppearanceCell.Options.UseTextOptions = True
        Me.colChangedTime.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colChangedTime.AppearanceHeader.Options.UseTextOptions = True
        Me.colChangedTime.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colChangedTime.FieldName = "ChangedTime"
        Me.colChangedTime.MinWidth = 100
        Me.colChangedTime.Name = "colChangedTime"
        Me.colChangedTime.OptionsColumn.AllowEdit = False
        Me.colChangedTime.OptionsColumn.ReadOnly = True
        Me.colChangedTime.Visible = True
        Me.colChangedTime.VisibleIndex = 5
        Me.colChangedTime.Width = 110
        '
        'PanelBottom
        '
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 452)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(900, 52)
        Me.PanelBottom.TabIndex = 1
        '
        'FrmFatoraOrderPathHistory
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(900, 504)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.PanelBottom)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(760, 420)
        Me.Name = "FrmFatoraOrderPathHistory"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "أرشيف مسار الطلب"
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelBottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colSequence As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colPreviousStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colNewStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colChangedByUserName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colChangedDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colChangedTime As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PanelBottom As DevExpress.XtraEditors.PanelControl
End Class
