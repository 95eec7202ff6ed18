<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmFinancialValidationOverride
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmAledafat))
        Me.SidePanelTop = New DevExpress.XtraEditors.SidePanel()
        Me.GroupHeader = New DevExpress.XtraEditors.GroupControl()
        Me.ExplanationLabel = New DevExpress.XtraEditors.LabelControl()
        Me.GridDiagnostics = New DevExpress.XtraGrid.GridControl()
        Me.ViewDiagnostics = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColDetails = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepoDiagnosticDetails = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        Me.GroupReason = New DevExpress.XtraEditors.GroupControl()
        Me.ReasonTable = New DevExpress.Utils.Layout.TablePanel()
        Me.MemoReason = New DevExpress.XtraEditors.MemoEdit()
        Me.LabelReason = New DevExpress.XtraEditors.LabelControl()
        Me.CheckAcknowledgement = New DevExpress.XtraEditors.CheckEdit()
        Me.PanelActions = New DevExpress.XtraEditors.PanelControl()
        Me.BtnConfirm = New DevExpress.XtraEditors.SimpleButton()
        Me.SidePanelTop.SuspendLayout()
        CType(Me.GroupHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupHeader.SuspendLayout()
        CType(Me.GridDiagnostics, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ViewDiagnostics, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepoDiagnosticDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupReason, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupReason.SuspendLayout()
        CType(Me.ReasonTable, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReasonTable.SuspendLayout()
        CType(Me.MemoReason.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckAcknowledgement.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelActions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelActions.SuspendLayout()
        Me.SuspendLayout()
        '
        'SidePanelTop
        '
        Me.SidePanelTop.Controls.Add(Me.GroupHeader)
        Me.SidePanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.SidePanelTop.Location = New System.Drawing.Point(0, 0)
        Me.SidePanelTop.Name = "SidePanelTop"
        Me.SidePanelTop.Size = New System.Drawing.Size(820, 92)
        Me.SidePanelTop.TabIndex = 0
        '
        'GroupHeader
        '
        Me.GroupHeader.Controls.Add(Me.ExplanationLabel)
        Me.GroupHeader.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupHeader.Location = New System.Drawing.Point(0, 0)
        Me.GroupHeader.Name = "GroupHeader"
        Me.GroupHeader.Size = New System.Drawing.Size(820, 91)
        Me.GroupHeader.TabIndex = 0
        Me.GroupHeader.Text = "الملاحظات التي قرر المحاسب تجاوزها"
        '
        'ExplanationLabel
        '
        Me.ExplanationLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ExplanationLabel.Appearance.Options.UseFont = True
        Me.ExplanationLabel.Appearance.Options.UseTextOptions = True
        Me.ExplanationLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ExplanationLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ExplanationLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.ExplanationLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.ExplanationLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExplanationLabel.Location = New System.Drawing.Point(2, 23)
        Me.ExplanationLabel.Name = "ExplanationLabel"
        Me.ExplanationLabel.Padding = New System.Windows.Forms.Padding(14, 5, 14, 5)
        Me.ExplanationLabel.Size = New System.Drawing.Size(816, 66)
        Me.ExplanationLabel.TabIndex = 0
        '
        'GridDiagnostics
        '
        Me.GridDiagnostics.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridDiagnostics.MainView = Me.ViewDiagnostics
        Me.GridDiagnostics.Name = "GridDiagnostics"
        Me.GridDiagnostics.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepoDiagnosticDetails})
        Me.GridDiagnostics.Location = New System.Drawing.Point(0, 92)
        Me.GridDiagnostics.Size = New System.Drawing.Size(820, 193)
        Me.GridDiagnostics.TabIndex = 1
        Me.GridDiagnostics.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ViewDiagnostics})
        '
        'ViewDiagnostics
        '
        Me.ViewDiagnostics.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.ViewDiagnostics.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ViewDiagnostics.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ViewDiagnostics.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.ViewDiagnostics.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ViewDiagnostics.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ViewDiagnostics.Appearance.GroupRow.Options.UseTextOptions = True
        Me.ViewDiagnostics.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ViewDiagnostics.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ViewDiagnostics.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.ViewDiagnostics.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ViewDiagnostics.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ViewDiagnostics.Appearance.Row.Options.UseTextOptions = True
        Me.ViewDiagnostics.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ViewDiagnostics.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ViewDiagnostics.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColItemName, Me.ColStatus, Me.ColDetails})
        Me.ViewDiagnostics.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.ViewDiagnostics.GridControl = Me.GridDiagnostics
        Me.ViewDiagnostics.Name = "ViewDiagnostics"
        Me.ViewDiagnostics.OptionsBehavior.Editable = False
        Me.ViewDiagnostics.OptionsBehavior.ReadOnly = True
        Me.ViewDiagnostics.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.ViewDiagnostics.OptionsView.ColumnAutoWidth = True
        Me.ViewDiagnostics.OptionsView.RowAutoHeight = True
        Me.ViewDiagnostics.OptionsView.ShowGroupPanel = False
        '
        'ColItemName
        '
        ConfigureGridColumn(Me.ColItemName, "البند", "ItemName", 190, 150)
        Me.ColItemName.AppearanceCell.Options.UseTextOptions = True
        Me.ColItemName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColItemName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColItemName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColItemName.Visible = True
        Me.ColItemName.VisibleIndex = 0
        '
        'ColStatus
        '
        ConfigureGridColumn(Me.ColStatus, "الحكم", "StatusText", 140, 110)
        Me.ColStatus.AppearanceCell.Options.UseTextOptions = True
        Me.ColStatus.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColStatus.AppearanceHeader.Options.UseTextOptions = True
        Me.ColStatus.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColStatus.Visible = True
        Me.ColStatus.VisibleIndex = 1
        '
        'ColDetails
        '
        ConfigureGridColumn(Me.ColDetails, "التفاصيل والأثر", "Details", 650, 420)
        Me.ColDetails.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.ColDetails.ColumnEdit = Me.RepoDiagnosticDetails
        Me.ColDetails.AppearanceCell.Options.UseTextOptions = True
        Me.ColDetails.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColDetails.AppearanceHeader.Options.UseTextOptions = True
        Me.ColDetails.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColDetails.Visible = True
        Me.ColDetails.VisibleIndex = 2
        '
        'RepoDiagnosticDetails
        '
        Me.RepoDiagnosticDetails.Appearance.Options.UseTextOptions = True
        Me.RepoDiagnosticDetails.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.RepoDiagnosticDetails.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.RepoDiagnosticDetails.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.RepoDiagnosticDetails.Name = "RepoDiagnosticDetails"
        Me.RepoDiagnosticDetails.ReadOnly = True
        Me.RepoDiagnosticDetails.ScrollBars = System.Windows.Forms.ScrollBars.None
        '
        'GroupReason
        '
        Me.GroupReason.Controls.Add(Me.ReasonTable)
        Me.GroupReason.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.GroupReason.Location = New System.Drawing.Point(0, 285)
        Me.GroupReason.Name = "GroupReason"
        Me.GroupReason.Size = New System.Drawing.Size(820, 150)
        Me.GroupReason.TabIndex = 2
        Me.GroupReason.Text = "قرار المحاسب"
        '
        'ReasonTable
        '
        Me.ReasonTable.Columns.AddRange(New DevExpress.Utils.Layout.TablePanelColumn() {New DevExpress.Utils.Layout.TablePanelColumn(DevExpress.Utils.Layout.TablePanelEntityStyle.Relative, 100.0!), New DevExpress.Utils.Layout.TablePanelColumn(DevExpress.Utils.Layout.TablePanelEntityStyle.Absolute, 135.0!)})
        Me.ReasonTable.Controls.Add(Me.MemoReason)
        Me.ReasonTable.Controls.Add(Me.LabelReason)
        Me.ReasonTable.Controls.Add(Me.CheckAcknowledgement)
        Me.ReasonTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReasonTable.Name = "ReasonTable"
        Me.ReasonTable.Padding = New System.Windows.Forms.Padding(12, 6, 12, 6)
        Me.ReasonTable.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ReasonTable.Rows.AddRange(New DevExpress.Utils.Layout.TablePanelRow() {New DevExpress.Utils.Layout.TablePanelRow(DevExpress.Utils.Layout.TablePanelEntityStyle.Relative, 100.0!), New DevExpress.Utils.Layout.TablePanelRow(DevExpress.Utils.Layout.TablePanelEntityStyle.Absolute, 38.0!)})
        Me.ReasonTable.SetColumn(Me.MemoReason, 0)
        Me.ReasonTable.SetRow(Me.MemoReason, 0)
        Me.ReasonTable.SetColumn(Me.LabelReason, 1)
        Me.ReasonTable.SetRow(Me.LabelReason, 0)
        Me.ReasonTable.SetColumn(Me.CheckAcknowledgement, 0)
        Me.ReasonTable.SetRow(Me.CheckAcknowledgement, 1)
        Me.ReasonTable.TabIndex = 0
        '
        'MemoReason
        '
        Me.MemoReason.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MemoReason.Margin = New System.Windows.Forms.Padding(4)
        Me.MemoReason.Name = "MemoReason"
        Me.MemoReason.Properties.Appearance.Options.UseTextOptions = True
        Me.MemoReason.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.MemoReason.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.MemoReason.Properties.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.MemoReason.TabIndex = 1
        Me.MemoReason.ToolTip = "اكتب سبب قرار الاستمرار رغم الملاحظات الظاهرة"
        '
        'LabelReason
        '
        Me.LabelReason.Appearance.Options.UseTextOptions = True
        Me.LabelReason.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LabelReason.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LabelReason.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelReason.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelReason.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelReason.Margin = New System.Windows.Forms.Padding(4)
        Me.LabelReason.Name = "LabelReason"
        Me.LabelReason.Text = "سبب قرار الاستمرار :"
        '
        'CheckAcknowledgement
        '
        Me.CheckAcknowledgement.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CheckAcknowledgement.Margin = New System.Windows.Forms.Padding(4)
        Me.CheckAcknowledgement.Name = "CheckAcknowledgement"
        Me.CheckAcknowledgement.Properties.Appearance.Options.UseTextOptions = True
        Me.CheckAcknowledgement.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.CheckAcknowledgement.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.CheckAcknowledgement.Properties.Caption = "راجعت الملاحظات وأتحمل مسؤولية تنفيذ القرار المحاسبي"
        Me.CheckAcknowledgement.TabIndex = 2
        '
        'PanelActions
        '
        Me.PanelActions.Controls.Add(Me.BtnConfirm)
        Me.PanelActions.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelActions.Location = New System.Drawing.Point(0, 435)
        Me.PanelActions.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelActions.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelActions.Name = "PanelActions"
        Me.PanelActions.Size = New System.Drawing.Size(820, 45)
        Me.PanelActions.TabIndex = 3
        '
        'BtnConfirm
        '
        ConfigureActionButton(Me.BtnConfirm, System.Windows.Forms.DockStyle.Right, "تأكيد القرار وتنفيذ العملية", CType(resources.GetObject("BtnOk.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage))
        Me.BtnConfirm.Name = "BtnConfirm"
        Me.BtnConfirm.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
        Me.BtnConfirm.Size = New System.Drawing.Size(125, 41)
        Me.BtnConfirm.TabIndex = 0
        Me.BtnConfirm.Text = "متابعة التنفيذ"
        '
        'FrmFinancialValidationOverride
        '
        Me.Appearance.Options.UseFont = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(820, 480)
        Me.Controls.Add(Me.GridDiagnostics)
        Me.Controls.Add(Me.GroupReason)
        Me.Controls.Add(Me.PanelActions)
        Me.Controls.Add(Me.SidePanelTop)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.0!)
        Me.IconOptions.Image = My.Resources.OS_png
        Me.MinimumSize = New System.Drawing.Size(760, 450)
        Me.KeyPreview = True
        Me.Name = "FrmFinancialValidationOverride"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "قرار المحاسب بشأن ملاحظات الإقفال"
        Me.SidePanelTop.ResumeLayout(False)
        CType(Me.GroupHeader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupHeader.ResumeLayout(False)
        CType(Me.GridDiagnostics, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ViewDiagnostics, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepoDiagnosticDetails, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupReason, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupReason.ResumeLayout(False)
        CType(Me.ReasonTable, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ReasonTable.ResumeLayout(False)
        CType(Me.MemoReason.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckAcknowledgement.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelActions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelActions.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents SidePanelTop As DevExpress.XtraEditors.SidePanel
    Friend WithEvents GroupHeader As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ExplanationLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GridDiagnostics As DevExpress.XtraGrid.GridControl
    Friend WithEvents ViewDiagnostics As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDetails As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepoDiagnosticDetails As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
    Friend WithEvents GroupReason As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ReasonTable As DevExpress.Utils.Layout.TablePanel
    Friend WithEvents MemoReason As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelReason As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CheckAcknowledgement As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents PanelActions As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnConfirm As DevExpress.XtraEditors.SimpleButton

End Class
