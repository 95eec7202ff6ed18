<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmDocumentHistory
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SummaryLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colEventDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEventTime As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUserName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colHarakaType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colHarakaWasf As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colComputerName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents MemoRepository As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SummaryLabel = New DevExpress.XtraEditors.LabelControl()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colEventDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEventTime = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colUserName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colHarakaType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colHarakaWasf = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colComputerName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.MemoRepository = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MemoRepository, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Location = New System.Drawing.Point(0, 0)
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(12, 6, 12, 0)
        Me.HeaderLabel.Size = New System.Drawing.Size(900, 34)
        Me.HeaderLabel.TabIndex = 0
        Me.HeaderLabel.Text = "سجل حركة المستند"
        '
        'SummaryLabel
        '
        Me.SummaryLabel.Appearance.Options.UseTextOptions = True
        Me.SummaryLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.SummaryLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SummaryLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.SummaryLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.SummaryLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.SummaryLabel.Location = New System.Drawing.Point(0, 34)
        Me.SummaryLabel.Name = "SummaryLabel"
        Me.SummaryLabel.Padding = New System.Windows.Forms.Padding(12, 0, 12, 6)
        Me.SummaryLabel.Size = New System.Drawing.Size(900, 30)
        Me.SummaryLabel.TabIndex = 1
        Me.SummaryLabel.Text = "جارٍ قراءة حركة المستند..."
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(0, 64)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.MemoRepository})
        Me.GridControl1.Size = New System.Drawing.Size(900, 456)
        Me.GridControl1.TabIndex = 2
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colEventDate, Me.colEventTime, Me.colUserName, Me.colHarakaType, Me.colHarakaWasf, Me.colComputerName})
        Me.GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.Editable = False
        Me.GridView1.OptionsCustomization.AllowGroup = False
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.GridView1.OptionsView.RowAutoHeight = True
        Me.GridView1.OptionsView.ShowGroupPanel = False
        Me.GridView1.OptionsView.ShowIndicator = False
        '
        'colEventDate
        '
        Me.colEventDate.Caption = "التاريخ"
        Me.colEventDate.AppearanceCell.Options.UseTextOptions = True
        Me.colEventDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEventDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colEventDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEventDate.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEventDate.FieldName = "EventDateText"
        Me.colEventDate.MinWidth = 90
        Me.colEventDate.Name = "colEventDate"
        Me.colEventDate.Visible = True
        Me.colEventDate.VisibleIndex = 0
        Me.colEventDate.Width = 95
        '
        'colEventTime
        '
        Me.colEventTime.Caption = "الوقت"
        Me.colEventTime.AppearanceCell.Options.UseTextOptions = True
        Me.colEventTime.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEventTime.AppearanceHeader.Options.UseTextOptions = True
        Me.colEventTime.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEventTime.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEventTime.FieldName = "EventTimeText"
        Me.colEventTime.MinWidth = 70
        Me.colEventTime.Name = "colEventTime"
        Me.colEventTime.Visible = True
        Me.colEventTime.VisibleIndex = 1
        Me.colEventTime.Width = 75
        '
        'colUserName
        '
        Me.colUserName.Caption = "المستخدم"
        Me.colUserName.AppearanceCell.Options.UseTextOptions = True
        Me.colUserName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUserName.AppearanceHeader.Options.UseTextOptions = True
        Me.colUserName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUserName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUserName.FieldName = "UserName"
        Me.colUserName.MinWidth = 100
        Me.colUserName.Name = "colUserName"
        Me.colUserName.Visible = True
        Me.colUserName.VisibleIndex = 2
        Me.colUserName.Width = 120
        '
        'colHarakaType
        '
        Me.colHarakaType.Caption = "الحركة"
        Me.colHarakaType.AppearanceCell.Options.UseTextOptions = True
        Me.colHarakaType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colHarakaType.AppearanceHeader.Options.UseTextOptions = True
        Me.colHarakaType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colHarakaType.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colHarakaType.FieldName = "HarakaType"
        Me.colHarakaType.MinWidth = 100
        Me.colHarakaType.Name = "colHarakaType"
        Me.colHarakaType.Visible = True
        Me.colHarakaType.VisibleIndex = 3
        Me.colHarakaType.Width = 130
        '
        'colHarakaWasf
        '
        Me.colHarakaWasf.Caption = "الوصف"
        Me.colHarakaWasf.ColumnEdit = Me.MemoRepository
        Me.colHarakaWasf.AppearanceCell.Options.UseTextOptions = True
        Me.colHarakaWasf.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colHarakaWasf.AppearanceHeader.Options.UseTextOptions = True
        Me.colHarakaWasf.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colHarakaWasf.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colHarakaWasf.FieldName = "HarakaWasf"
        Me.colHarakaWasf.MinWidth = 200
        Me.colHarakaWasf.Name = "colHarakaWasf"
        Me.colHarakaWasf.Visible = True
        Me.colHarakaWasf.VisibleIndex = 4
        Me.colHarakaWasf.Width = 360
        '
        'colComputerName
        '
        Me.colComputerName.Caption = "الجهاز"
        Me.colComputerName.AppearanceCell.Options.UseTextOptions = True
        Me.colComputerName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colComputerName.AppearanceHeader.Options.UseTextOptions = True
        Me.colComputerName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colComputerName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colComputerName.FieldName = "ComputerName"
        Me.colComputerName.MinWidth = 90
        Me.colComputerName.Name = "colComputerName"
        Me.colComputerName.Visible = True
        Me.colComputerName.VisibleIndex = 5
        Me.colComputerName.Width = 110
        '
        'MemoRepository
        '
        Me.MemoRepository.Name = "MemoRepository"
        Me.MemoRepository.ReadOnly = True
        '
        'FrmDocumentHistory
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(900, 520)
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.SummaryLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(720, 380)
        Me.Name = "FrmDocumentHistory"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "سجل حركة المستند"
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MemoRepository, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
