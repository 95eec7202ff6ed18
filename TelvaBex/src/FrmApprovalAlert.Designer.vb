Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmApprovalAlert
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Grid = New DevExpress.XtraGrid.GridControl()
        Me.View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colAlertKind = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDocumentNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colScreenTitle = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colReason = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAlertTime = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFatoraID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSheet = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colBookType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colRowKind = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colEntry = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colLeftover = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnOpenInvoice = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrintAgain = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAcknowledge = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.View, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmApprovalAlert))
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "تنبيهات اعتماد الفواتير"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "فواتير لم يكتمل اعتمادها أو تعذرت طباعتها. افتح الفاتورة وراجعها، ثم اضغط «تم الا" &
    "طلاع»."
        '
        'Grid
        '
        Me.Grid.Name = "Grid"
        Me.Grid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Grid.MainView = Me.View
        Me.Grid.ViewCollection.Add(Me.View)
        '
        'View
        '
        Me.View.Name = "View"
        Me.View.GridControl = Me.Grid
        Me.View.OptionsBehavior.Editable = False
        Me.View.OptionsView.ShowGroupPanel = False
        Me.View.OptionsView.ShowIndicator = False
        Me.View.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.View.OptionsCustomization.AllowGroup = False
        Me.View.OptionsCustomization.AllowFilter = False
        Me.View.RowHeight = 28
        '
        'colAlertKind
        '
        Me.colAlertKind.Name = "colAlertKind"
        Me.colAlertKind.FieldName = "AlertKind"
        Me.colAlertKind.Caption = "التنبيه"
        Me.colAlertKind.Visible = True
        Me.colAlertKind.VisibleIndex = 0
        Me.colAlertKind.Width = 150
        Me.colAlertKind.MinWidth = 120
        '
        'colDocumentNo
        '
        Me.colDocumentNo.Name = "colDocumentNo"
        Me.colDocumentNo.FieldName = "DocumentNo"
        Me.colDocumentNo.Caption = "رقم الفاتورة"
        Me.colDocumentNo.Visible = True
        Me.colDocumentNo.VisibleIndex = 1
        Me.colDocumentNo.Width = 110
        Me.colDocumentNo.MinWidth = 90
        '
        'colScreenTitle
        '
        Me.colScreenTitle.Name = "colScreenTitle"
        Me.colScreenTitle.FieldName = "ScreenTitle"
        Me.colScreenTitle.Caption = "الدفتر"
        Me.colScreenTitle.Visible = True
        Me.colScreenTitle.VisibleIndex = 2
        Me.colScreenTitle.Width = 170
        Me.colScreenTitle.MinWidth = 120
        '
        'colReason
        '
        Me.colReason.Name = "colReason"
        Me.colReason.FieldName = "Reason"
        Me.colReason.Caption = "السبب"
        Me.colReason.Visible = True
        Me.colReason.VisibleIndex = 3
        Me.colReason.Width = 330
        Me.colReason.MinWidth = 200
        '
        'colAlertTime
        '
        Me.colAlertTime.Name = "colAlertTime"
        Me.colAlertTime.FieldName = "AlertTime"
        Me.colAlertTime.Caption = "الوقت"
        Me.colAlertTime.Visible = True
        Me.colAlertTime.VisibleIndex = 4
        Me.colAlertTime.Width = 90
        Me.colAlertTime.MinWidth = 80
        '
        'colFatoraID
        '
        Me.colFatoraID.Name = "colFatoraID"
        Me.colFatoraID.FieldName = "FatoraID"
        Me.colFatoraID.Visible = False
        '
        'colSheet
        '
        Me.colSheet.Name = "colSheet"
        Me.colSheet.FieldName = "Sheet"
        Me.colSheet.Visible = False
        '
        'colBookType
        '
        Me.colBookType.Name = "colBookType"
        Me.colBookType.FieldName = "BookType"
        Me.colBookType.Visible = False
        '
        'colRowKind
        '
        Me.colRowKind.Name = "colRowKind"
        Me.colRowKind.FieldName = "RowKind"
        Me.colRowKind.Visible = False
        '
        'colEntry
        '
        Me.colEntry.Name = "colEntry"
        Me.colEntry.FieldName = "Entry"
        Me.colEntry.Visible = False
        '
        'colLeftover
        '
        Me.colLeftover.Name = "colLeftover"
        Me.colLeftover.FieldName = "Leftover"
        Me.colLeftover.Visible = False
        '
        'View columns layout
        '
        Me.View.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colAlertKind, Me.colDocumentNo, Me.colScreenTitle, Me.colReason, Me.colAlertTime, Me.colFatoraID, Me.colSheet, Me.colBookType, Me.colRowKind, Me.colEntry, Me.colLeftover})
        Me.View.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.View.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.View.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.View.Appearance.Row.Options.UseTextOptions = True
        Me.View.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.View.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAlertKind.AppearanceHeader.Options.UseTextOptions = True
        Me.colAlertKind.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAlertKind.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAlertKind.AppearanceCell.Options.UseTextOptions = True
        Me.colAlertKind.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAlertKind.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentNo.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colScreenTitle.AppearanceHeader.Options.UseTextOptions = True
        Me.colScreenTitle.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colScreenTitle.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colScreenTitle.AppearanceCell.Options.UseTextOptions = True
        Me.colScreenTitle.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colScreenTitle.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colReason.AppearanceHeader.Options.UseTextOptions = True
        Me.colReason.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colReason.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colReason.AppearanceCell.Options.UseTextOptions = True
        Me.colReason.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colReason.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAlertTime.AppearanceHeader.Options.UseTextOptions = True
        Me.colAlertTime.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAlertTime.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAlertTime.AppearanceCell.Options.UseTextOptions = True
        Me.colAlertTime.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAlertTime.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraID.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraID.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSheet.AppearanceHeader.Options.UseTextOptions = True
        Me.colSheet.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSheet.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSheet.AppearanceCell.Options.UseTextOptions = True
        Me.colSheet.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSheet.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colBookType.AppearanceHeader.Options.UseTextOptions = True
        Me.colBookType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookType.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colBookType.AppearanceCell.Options.UseTextOptions = True
        Me.colBookType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colBookType.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colRowKind.AppearanceHeader.Options.UseTextOptions = True
        Me.colRowKind.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colRowKind.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colRowKind.AppearanceCell.Options.UseTextOptions = True
        Me.colRowKind.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colRowKind.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEntry.AppearanceHeader.Options.UseTextOptions = True
        Me.colEntry.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEntry.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colEntry.AppearanceCell.Options.UseTextOptions = True
        Me.colEntry.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colEntry.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colLeftover.AppearanceHeader.Options.UseTextOptions = True
        Me.colLeftover.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLeftover.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colLeftover.AppearanceCell.Options.UseTextOptions = True
        Me.colLeftover.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colLeftover.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New System.Windows.Forms.Padding(4)
        Me.Commands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.Commands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Commands.WrapContents = False
        '
        'BtnOpenInvoice
        '
        Me.BtnOpenInvoice.Name = "BtnOpenInvoice"
        Me.BtnOpenInvoice.AccessibleName = "افتح الفاتورة"
        Me.BtnOpenInvoice.Text = "افتح الفاتورة"
        Me.BtnOpenInvoice.ToolTip = "فتح الفاتورة المحددة كما تفتح من بقية الشاشات"
        Me.BtnOpenInvoice.Size = New System.Drawing.Size(112, 41)
        Me.BtnOpenInvoice.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnOpenInvoice.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnOpenInvoice.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnOpenInvoice.Appearance.Options.UseFont = True
        Me.BtnOpenInvoice.ImageOptions.SvgImage = CType(resources.GetObject("BtnOpenInvoice.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnOpenInvoice.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnOpenInvoice.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnPrintAgain
        '
        Me.BtnPrintAgain.Name = "BtnPrintAgain"
        Me.BtnPrintAgain.AccessibleName = "أعد الطباعة"
        Me.BtnPrintAgain.Text = "أعد الطباعة"
        Me.BtnPrintAgain.ToolTip = "فتح الفاتورة التي تعذرت طباعتها لتطبعها"
        Me.BtnPrintAgain.Size = New System.Drawing.Size(112, 41)
        Me.BtnPrintAgain.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnPrintAgain.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrintAgain.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnPrintAgain.Appearance.Options.UseFont = True
        Me.BtnPrintAgain.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrintAgain.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrintAgain.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnPrintAgain.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnAcknowledge
        '
        Me.BtnAcknowledge.Name = "BtnAcknowledge"
        Me.BtnAcknowledge.AccessibleName = "تم الاطلاع"
        Me.BtnAcknowledge.Text = "تم الاطلاع"
        Me.BtnAcknowledge.ToolTip = "إزالة التنبيه بعد مراجعته؛ الفشل يُراجع قبل الاعتماد التالي"
        Me.BtnAcknowledge.Size = New System.Drawing.Size(112, 41)
        Me.BtnAcknowledge.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnAcknowledge.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAcknowledge.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnAcknowledge.Appearance.Options.UseFont = True
        Me.BtnAcknowledge.ImageOptions.SvgImage = CType(resources.GetObject("BtnAcknowledge.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnAcknowledge.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnAcknowledge.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'Commands buttons
        '
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnOpenInvoice, Me.BtnPrintAgain, Me.BtnAcknowledge})
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "اختر تنبيهًا ثم «افتح الفاتورة»."
        '
        'FrmApprovalAlert
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(860, 380)
        Me.MinimumSize = New System.Drawing.Size(700, 300)
        Me.Controls.Add(Me.Grid)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = Global.TelvaBex.My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmApprovalAlert"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "تنبيهات اعتماد الفواتير"
        Me.TopMost = True
        CType(Me.View, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Grid As GridControl
    Friend WithEvents View As GridView
    Friend WithEvents colAlertKind As GridColumn
    Friend WithEvents colDocumentNo As GridColumn
    Friend WithEvents colScreenTitle As GridColumn
    Friend WithEvents colReason As GridColumn
    Friend WithEvents colAlertTime As GridColumn
    Friend WithEvents colFatoraID As GridColumn
    Friend WithEvents colSheet As GridColumn
    Friend WithEvents colBookType As GridColumn
    Friend WithEvents colRowKind As GridColumn
    Friend WithEvents colEntry As GridColumn
    Friend WithEvents colLeftover As GridColumn
    Friend WithEvents Commands As FlowLayoutPanel
    Friend WithEvents BtnOpenInvoice As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrintAgain As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAcknowledge As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
End Class
