Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmCloudAccounts
    Inherits DevExpress.XtraEditors.XtraForm

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCloudAccounts))
        rootLayout = New TableLayoutPanel()
        header = New DevExpress.XtraEditors.LabelControl()
        statusLabel = New DevExpress.XtraEditors.LabelControl()
        codeLabel = New DevExpress.XtraEditors.LabelControl()
        clientsGrid = New DevExpress.XtraGrid.GridControl()
        clientsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        clientColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        stateColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        codeEditor = New DevExpress.XtraEditors.TextEdit()
        openButton = New DevExpress.XtraEditors.SimpleButton()
        addButton = New DevExpress.XtraEditors.SimpleButton()
        removeButton = New DevExpress.XtraEditors.SimpleButton()
        Me.SuspendLayout()
        rootLayout.SuspendLayout()
            CType(clientsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(clientsView, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(codeEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
            ' 
            ' rootLayout
            ' 
            rootLayout.Dock = DockStyle.Fill
            rootLayout.Padding = New Padding(18)
            rootLayout.ColumnCount = 2
            rootLayout.RowCount = 6
            rootLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 60F))
            rootLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 40F))
            rootLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 48F))
            rootLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
            rootLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 52F))
            rootLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 36F))
            rootLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 48F))
            rootLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 64F))
            ' 
            ' header
            ' 
            header.Text = "عملائي — سيلا ERP"
            header.Appearance.Font = New Font("Segoe UI", 16F, FontStyle.Bold)
            codeLabel.Text = "إضافة عميل آخر · رمز الربط الصادر له من سيلا"
            ' 
            ' header
            ' 
            header.Dock = DockStyle.Fill
            header.AutoSizeMode = LabelAutoSizeMode.Horizontal
            header.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
            header.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            header.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
            ' 
            ' codeLabel
            ' 
            codeLabel.Dock = DockStyle.Fill
            codeLabel.AutoSizeMode = LabelAutoSizeMode.Horizontal
            codeLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
            codeLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            codeLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
            ' 
            ' statusLabel
            ' 
            statusLabel.Dock = DockStyle.Fill
            statusLabel.AutoSizeMode = LabelAutoSizeMode.Horizontal
            statusLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
            statusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            statusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
            ' 
            ' clientsGrid
            ' 
            clientsGrid.Dock = DockStyle.Fill
            clientsGrid.MainView = clientsView
            clientsGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {clientsView})
            ' 
            ' clientsView
            ' 
            clientsView.GridControl = clientsGrid
            clientsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {clientColumn, stateColumn})
            clientsView.OptionsBehavior.Editable = False
            clientsView.OptionsView.ShowGroupPanel = False
            clientsView.OptionsView.ShowIndicator = False
            clientsView.OptionsView.ColumnAutoWidth = True
            clientsView.OptionsSelection.EnableAppearanceFocusedCell = False
            clientsView.OptionsFind.AlwaysVisible = True
            clientsView.OptionsFind.ShowFindButton = False
            clientsView.OptionsFind.FindMode = FindMode.Always
            clientsView.Appearance.Row.Font = New Font("Segoe UI", 10F)
            clientsView.Appearance.HeaderPanel.Font = New Font("Segoe UI", 10F)
            clientsView.OptionsFind.FindNullPrompt = "ابحث عن عميل"
            clientsView.RowHeight = 44
            clientColumn.FieldName = "CustomerName"
            clientColumn.Caption = "العميل"
            clientColumn.AppearanceCell.Options.UseTextOptions = True
            clientColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            clientColumn.AppearanceHeader.Options.UseTextOptions = True
            clientColumn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            clientColumn.Visible = True
            clientColumn.VisibleIndex = 0
            clientColumn.Width = 400
            stateColumn.FieldName = "State"
            stateColumn.Caption = "الربط"
            stateColumn.AppearanceCell.Options.UseTextOptions = True
            stateColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            stateColumn.AppearanceHeader.Options.UseTextOptions = True
            stateColumn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            stateColumn.Visible = True
            stateColumn.VisibleIndex = 1
            stateColumn.Width = 100
            clientsView.Appearance.HeaderPanel.Options.UseTextOptions = True
            clientsView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            clientsView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            clientsView.Appearance.Row.Options.UseTextOptions = True
            clientsView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            clientsView.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            clientsView.Appearance.FooterPanel.Options.UseTextOptions = True
            clientsView.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            clientsView.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            clientsView.Appearance.GroupRow.Options.UseTextOptions = True
            clientsView.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            clientsView.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            clientsView.Appearance.GroupFooter.Options.UseTextOptions = True
            clientsView.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            clientsView.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            openButton.Text = "فتح العميل"
            openButton.Dock = DockStyle.Fill
            openButton.Appearance.Font = New Font("Segoe UI", 10F)
            openButton.ImageOptions.SvgImage = CType(resources.GetObject("openButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
            openButton.ImageOptions.SvgImageSize = New Size(20, 20)
            openButton.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
            ' 
            ' removeButton
            ' 
            removeButton.Text = "إزالة من الجهاز"
            removeButton.Dock = DockStyle.Fill
            removeButton.Appearance.Font = New Font("Segoe UI", 10F)
            removeButton.ImageOptions.SvgImage = CType(resources.GetObject("removeButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
            removeButton.ImageOptions.SvgImageSize = New Size(20, 20)
            removeButton.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
            ' 
            ' addButton
            ' 
            addButton.Text = "ربط عميل"
            addButton.Dock = DockStyle.Fill
            addButton.Appearance.Font = New Font("Segoe UI", 10F)
            addButton.ImageOptions.SvgImage = CType(resources.GetObject("addButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
            addButton.ImageOptions.SvgImageSize = New Size(20, 20)
            addButton.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.RightCenter
            ' 
            ' codeEditor
            ' 
            codeEditor.Dock = DockStyle.Fill
            codeEditor.Properties.AutoHeight = False
            codeEditor.Properties.Appearance.Font = New Font("Segoe UI", 11F)
            codeEditor.Properties.MaxLength = 128
            codeEditor.Properties.NullValuePrompt = "رمز ربط العميل"
            codeEditor.RightToLeft = RightToLeft.No
            codeEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
            ' 
            ' rootLayout
            ' 
            rootLayout.Controls.Add(header, 0, 0)
            rootLayout.SetColumnSpan(header, 2)
            rootLayout.Controls.Add(clientsGrid, 0, 1)
            rootLayout.SetColumnSpan(clientsGrid, 2)
            rootLayout.Controls.Add(openButton, 0, 2)
            rootLayout.Controls.Add(removeButton, 1, 2)
            rootLayout.Controls.Add(codeLabel, 0, 3)
            rootLayout.SetColumnSpan(codeLabel, 2)
            rootLayout.Controls.Add(codeEditor, 0, 4)
            rootLayout.Controls.Add(addButton, 1, 4)
            rootLayout.Controls.Add(statusLabel, 0, 5)
            rootLayout.SetColumnSpan(statusLabel, 2)
            ' 
            ' FrmCloudAccounts
            ' 
            Controls.Add(rootLayout)
            Text = "عملائي — سيلا ERP"
            ClientSize = New Size(640, 510)
            MinimumSize = New Size(600, 500)
            Font = New Font("Segoe UI", 10F)
            AutoScaleDimensions = New SizeF(96F, 96F)
            AutoScaleMode = AutoScaleMode.Dpi
            RightToLeft = RightToLeft.Yes
            RightToLeftLayout = True
            StartPosition = FormStartPosition.CenterParent
        IconOptions.Image = My.Resources.Resources.OS_png
            MinimizeBox = False
            MaximizeBox = False
            CType(codeEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
            CType(clientsView, System.ComponentModel.ISupportInitialize).EndInit()
            CType(clientsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        rootLayout.ResumeLayout(False)
            Me.ResumeLayout(False)

    End Sub

    Friend WithEvents rootLayout As TableLayoutPanel
    Friend WithEvents header As DevExpress.XtraEditors.LabelControl
    Friend WithEvents codeLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents statusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents clientsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents clientsView As GridView
    Friend WithEvents clientColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents stateColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents codeEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents openButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents addButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents removeButton As DevExpress.XtraEditors.SimpleButton
End Class
