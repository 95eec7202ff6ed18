<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcWorkspaceRecentPatients
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            CancelPendingLoad()
            If components IsNot Nothing Then
                components.Dispose()
            End If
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UcWorkspaceRecentPatients))
        Me.pnlRecentPatients = New DevExpress.XtraEditors.PanelControl()
        Me.gcRecentPatients = New DevExpress.XtraGrid.GridControl()
        Me.gvRecentPatients = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colSickNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSickName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMobile = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSickBarcode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBirthDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.pnlRecentHeader = New DevExpress.XtraEditors.PanelControl()
        Me.lblLoadState = New DevExpress.XtraEditors.LabelControl()
        Me.btnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.lblTitle = New DevExpress.XtraEditors.LabelControl()
        CType(Me.pnlRecentPatients, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlRecentPatients.SuspendLayout()
        CType(Me.gcRecentPatients, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvRecentPatients, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pnlRecentHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlRecentHeader.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlRecentPatients
        '
        Me.pnlRecentPatients.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlRecentPatients.Appearance.Options.UseBackColor = True
        Me.pnlRecentPatients.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.pnlRecentPatients.Controls.Add(Me.gcRecentPatients)
        Me.pnlRecentPatients.Controls.Add(Me.pnlRecentHeader)
        Me.pnlRecentPatients.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRecentPatients.Location = New System.Drawing.Point(18, 8)
        Me.pnlRecentPatients.Name = "pnlRecentPatients"
        Me.pnlRecentPatients.Size = New System.Drawing.Size(1144, 304)
        Me.pnlRecentPatients.TabIndex = 0
        '
        'gcRecentPatients
        '
        Me.gcRecentPatients.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gcRecentPatients.Location = New System.Drawing.Point(2, 44)
        Me.gcRecentPatients.MainView = Me.gvRecentPatients
        Me.gcRecentPatients.Name = "gcRecentPatients"
        Me.gcRecentPatients.Size = New System.Drawing.Size(1140, 258)
        Me.gcRecentPatients.TabIndex = 1
        Me.gcRecentPatients.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.gvRecentPatients})
        '
        'gvRecentPatients
        '
        Me.gvRecentPatients.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.gvRecentPatients.Appearance.HeaderPanel.Options.UseFont = True
        Me.gvRecentPatients.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.gvRecentPatients.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvRecentPatients.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvRecentPatients.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.gvRecentPatients.Appearance.Row.Options.UseFont = True
        Me.gvRecentPatients.Appearance.Row.Options.UseTextOptions = True
        Me.gvRecentPatients.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvRecentPatients.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvRecentPatients.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.gvRecentPatients.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvRecentPatients.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvRecentPatients.Appearance.GroupRow.Options.UseTextOptions = True
        Me.gvRecentPatients.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.gvRecentPatients.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.gvRecentPatients.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colSickNo, Me.colSickName, Me.colMobile, Me.colSickBarcode, Me.colBirthDate})
        Me.gvRecentPatients.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.gvRecentPatients.GridControl = Me.gcRecentPatients
        Me.gvRecentPatients.Name = "gvRecentPatients"
        Me.gvRecentPatients.OptionsBehavior.AutoPopulateColumns = False
        Me.gvRecentPatients.OptionsBehavior.Editable = False
        Me.gvRecentPatients.OptionsBehavior.ReadOnly = True
        Me.gvRecentPatients.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.gvRecentPatients.OptionsView.EnableAppearanceEvenRow = True
        Me.gvRecentPatients.OptionsView.ShowGroupPanel = False
        Me.gvRecentPatients.OptionsView.ShowIndicator = False
        Me.gvRecentPatients.RowHeight = 30
        '
        'colSickNo
        '
        Me.colSickNo.Caption = "الرقم"
        Me.colSickNo.AppearanceCell.Options.UseTextOptions = True
        Me.colSickNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSickNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colSickNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSickNo.FieldName = "SickNo"
        Me.colSickNo.Name = "colSickNo"
        Me.colSickNo.Visible = True
        Me.colSickNo.VisibleIndex = 0
        Me.colSickNo.Width = 110
        '
        'colSickName
        '
        Me.colSickName.Caption = "اسم الحالة"
        Me.colSickName.AppearanceCell.Options.UseTextOptions = True
        Me.colSickName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSickName.AppearanceHeader.Options.UseTextOptions = True
        Me.colSickName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSickName.FieldName = "SickName"
        Me.colSickName.Name = "colSickName"
        Me.colSickName.Visible = True
        Me.colSickName.VisibleIndex = 1
        Me.colSickName.Width = 330
        '
        'colMobile
        '
        Me.colMobile.Caption = "الهاتف"
        Me.colMobile.AppearanceCell.Options.UseTextOptions = True
        Me.colMobile.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMobile.AppearanceHeader.Options.UseTextOptions = True
        Me.colMobile.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMobile.FieldName = "Mobile"
        Me.colMobile.Name = "colMobile"
        Me.colMobile.Visible = True
        Me.colMobile.VisibleIndex = 2
        Me.colMobile.Width = 170
        '
        'colSickBarcode
        '
        Me.colSickBarcode.Caption = "الباركود"
        Me.colSickBarcode.AppearanceCell.Options.UseTextOptions = True
        Me.colSickBarcode.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSickBarcode.AppearanceHeader.Options.UseTextOptions = True
        Me.colSickBarcode.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSickBarcode.FieldName = "SickBarcode"
        Me.colSickBarcode.Name = "colSickBarcode"
        Me.colSickBarcode.Visible = True
        Me.colSickBarcode.VisibleIndex = 3
        Me.colSickBarcode.Width = 170
        '
        'colBirthDate
        '
        Me.colBirthDate.Caption = "تاريخ الميلاد"
        Me.colBirthDate.AppearanceCell.Options.UseTextOptions = True
        Me.colBirthDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBirthDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colBirthDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBirthDate.DisplayFormat.FormatString = "dd/MM/yyyy"
        Me.colBirthDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colBirthDate.FieldName = "BirthDate"
        Me.colBirthDate.Name = "colBirthDate"
        Me.colBirthDate.Visible = True
        Me.colBirthDate.VisibleIndex = 4
        Me.colBirthDate.Width = 150
        '
        'pnlRecentHeader
        '
        Me.pnlRecentHeader.Appearance.BackColor = System.Drawing.Color.White
        Me.pnlRecentHeader.Appearance.Options.UseBackColor = True
        Me.pnlRecentHeader.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.pnlRecentHeader.Controls.Add(Me.lblLoadState)
        Me.pnlRecentHeader.Controls.Add(Me.btnRefresh)
        Me.pnlRecentHeader.Controls.Add(Me.lblTitle)
        Me.pnlRecentHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlRecentHeader.Location = New System.Drawing.Point(2, 2)
        Me.pnlRecentHeader.Name = "pnlRecentHeader"
        Me.pnlRecentHeader.Size = New System.Drawing.Size(1140, 42)
        Me.pnlRecentHeader.TabIndex = 0
        '
        'lblLoadState
        '
        Me.lblLoadState.Appearance.Font = New System.Drawing.Font("Segoe UI", 8.5!)
        Me.lblLoadState.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(100, Byte), Integer), CType(CType(110, Byte), Integer), CType(CType(124, Byte), Integer))
        Me.lblLoadState.Appearance.Options.UseFont = True
        Me.lblLoadState.Appearance.Options.UseForeColor = True
        Me.lblLoadState.Location = New System.Drawing.Point(52, 13)
        Me.lblLoadState.Name = "lblLoadState"
        Me.lblLoadState.Size = New System.Drawing.Size(0, 15)
        Me.lblLoadState.TabIndex = 2
        '
        'btnRefresh
        '
        Me.btnRefresh.AllowFocus = False
        Me.btnRefresh.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        Me.btnRefresh.ImageOptions.SvgImage = CType(resources.GetObject("btnRefresh.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnRefresh.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.btnRefresh.Location = New System.Drawing.Point(6, 6)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnRefresh.Size = New System.Drawing.Size(40, 30)
        Me.btnRefresh.TabIndex = 1
        Me.btnRefresh.ToolTip = "تحديث أحدث الحالات"
        '
        'lblTitle
        '
        Me.lblTitle.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(29, Byte), Integer), CType(CType(41, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.lblTitle.Appearance.Options.UseFont = True
        Me.lblTitle.Appearance.Options.UseForeColor = True
        Me.lblTitle.Appearance.Options.UseTextOptions = True
        Me.lblTitle.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblTitle.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Right
        Me.lblTitle.Location = New System.Drawing.Point(900, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Padding = New System.Windows.Forms.Padding(0, 0, 12, 0)
        Me.lblTitle.Size = New System.Drawing.Size(240, 42)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "أحدث الحالات"
        '
        'UcWorkspaceRecentPatients
        '
        Me.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(247, Byte), Integer), CType(CType(248, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.pnlRecentPatients)
        Me.Name = "UcWorkspaceRecentPatients"
        Me.Padding = New System.Windows.Forms.Padding(18, 8, 18, 8)
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Size = New System.Drawing.Size(1180, 320)
        CType(Me.pnlRecentPatients, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlRecentPatients.ResumeLayout(False)
        CType(Me.gcRecentPatients, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvRecentPatients, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pnlRecentHeader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlRecentHeader.ResumeLayout(False)
        Me.pnlRecentHeader.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlRecentPatients As DevExpress.XtraEditors.PanelControl
    Friend WithEvents gcRecentPatients As DevExpress.XtraGrid.GridControl
    Friend WithEvents gvRecentPatients As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colSickNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSickName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colMobile As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSickBarcode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBirthDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents pnlRecentHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents lblLoadState As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents lblTitle As DevExpress.XtraEditors.LabelControl

End Class
