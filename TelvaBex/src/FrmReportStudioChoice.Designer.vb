<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmReportStudioChoice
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmReportStudioChoice))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ChoiceGrid = New DevExpress.XtraGrid.GridControl()
        Me.ChoiceView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ShareChoices = New DevExpress.XtraEditors.CheckedListBoxControl()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ApplyButton = New DevExpress.XtraEditors.SimpleButton()
        Me.CancelChoiceButton = New DevExpress.XtraEditors.SimpleButton()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.SearchPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.SearchTextBox = New DevExpress.XtraEditors.TextEdit()
        Me.SearchButton = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.ChoiceGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChoiceView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ShareChoices, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SearchTextBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        '
        'ChoiceGrid
        '
        Me.ChoiceGrid.Name = "ChoiceGrid"
        '
        'ChoiceView
        '
        Me.ChoiceView.Name = "ChoiceView"
        '
        'ShareChoices
        '
        Me.ShareChoices.Name = "ShareChoices"
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        '
        'ApplyButton
        '
        Me.ApplyButton.Name = "ApplyButton"
        '
        'CancelChoiceButton
        '
        Me.CancelChoiceButton.Name = "CancelChoiceButton"
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Text = "حدد الاختيار المناسب"
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Text = "اختر الاسم المطلوب لإكمال التقرير."
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Height = 36
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        '
        'ChoiceGrid
        '
        Me.ChoiceGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChoiceGrid.MainView = Me.ChoiceView
        Me.ChoiceGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ChoiceView})
        '
        'ChoiceView
        '
        Me.ChoiceView.GridControl = Me.ChoiceGrid
        Me.ChoiceView.OptionsView.ShowGroupPanel = False
        Me.ChoiceView.OptionsView.ShowIndicator = False
        Me.ChoiceView.OptionsView.RowAutoHeight = True
        Me.ChoiceView.RowHeight = 30
        Me.ChoiceView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.ChoiceView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ChoiceView.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.ChoiceView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ChoiceView.Appearance.Row.Options.UseTextOptions = True
        Me.ChoiceView.OptionsBehavior.Editable = False
        Me.ChoiceView.OptionsFind.AlwaysVisible = True
        Me.ChoiceView.OptionsFind.FindNullPrompt = "ابحث داخل النتائج…"
        Me.ChoiceView.OptionsFind.ShowFindButton = False
        Me.ChoiceView.OptionsFind.FindMode = DevExpress.XtraEditors.FindMode.Always
        '
        'ShareChoices
        '
        Me.ShareChoices.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ShareChoices.CheckOnClick = True
        Me.ShareChoices.ItemHeight = 32
        Me.ShareChoices.Visible = False
        '
        'StatusLabel
        '
        Me.StatusLabel.Text = ""
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        '
        'ApplyButton
        '
        Me.ApplyButton.Text = "اعتماد الاختيار"
        Me.ApplyButton.ToolTip = "اعتماد الاختيار"
        Me.ApplyButton.AccessibleName = "اعتماد الاختيار"
        Me.ApplyButton.Size = New System.Drawing.Size(152, 41)
        Me.ApplyButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.ApplyButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.ApplyButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.ApplyButton.Appearance.Options.UseFont = True
        Me.ApplyButton.ImageOptions.SvgImage = CType(resources.GetObject("ApplyButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ApplyButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.ApplyButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'CancelChoiceButton
        '
        Me.CancelChoiceButton.Text = "رجوع"
        Me.CancelChoiceButton.ToolTip = "رجوع"
        Me.CancelChoiceButton.AccessibleName = "رجوع"
        Me.CancelChoiceButton.Size = New System.Drawing.Size(152, 41)
        Me.CancelChoiceButton.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.CancelChoiceButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.CancelChoiceButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.CancelChoiceButton.Appearance.Options.UseFont = True
        Me.CancelChoiceButton.ImageOptions.SvgImage = CType(resources.GetObject("CancelChoiceButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.CancelChoiceButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.CancelChoiceButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.CancelChoiceButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'Commands
        '
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New System.Windows.Forms.Padding(4)
        Me.Commands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.Commands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Commands.WrapContents = False
        Me.Commands.AutoScroll = True
        Me.Commands.Controls.Add(Me.ApplyButton)
        Me.Commands.Controls.Add(Me.CancelChoiceButton)
        '
        'Controls
        '
        Me.Controls.Add(Me.ChoiceGrid)
        Me.Controls.Add(Me.ShareChoices)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        '
        'SearchPanel
        '
        Me.SearchPanel.Name = "SearchPanel"
        Me.SearchPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.SearchPanel.Height = 42
        Me.SearchPanel.Visible = False
        Me.SearchPanel.ColumnCount = 2
        Me.SearchPanel.RowCount = 1
        Me.SearchPanel.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.SearchPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SearchPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 124.0!))
        Me.SearchPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 38.0!))
        '
        'SearchTextBox
        '
        Me.SearchTextBox.Name = "SearchTextBox"
        Me.SearchTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchTextBox.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SearchTextBox.Properties.AutoHeight = False
        Me.SearchTextBox.Properties.MaxLength = 120
        Me.SearchTextBox.Properties.NullValuePrompt = "اكتب الاسم أو الرقم الظاهر في الدليل"
        '
        'SearchButton
        '
        Me.SearchButton.Name = "SearchButton"
        Me.SearchButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchButton.Text = "بحث"
        Me.SearchButton.ToolTip = "البحث بالاسم أو الرقم الظاهر في الدليل"
        Me.SearchButton.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.SearchButton.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.SearchButton.Appearance.Options.UseFont = True
        Me.SearchButton.ImageOptions.SvgImage = CType(resources.GetObject("SearchButton.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.SearchButton.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.SearchButton.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'SearchPanel rows
        '
        Me.SearchPanel.Controls.Add(Me.SearchTextBox, 0, 0)
        Me.SearchPanel.Controls.Add(Me.SearchButton, 1, 0)
        Me.Controls.Add(Me.SearchPanel)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.Text = "التقارير | تحديد الاختيارات"
        Me.AcceptButton = Me.ApplyButton
        Me.CancelButton = Me.CancelChoiceButton
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.ClientSize = New System.Drawing.Size(760, 560)
        Me.MinimumSize = New System.Drawing.Size(760, 560)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "FrmReportStudioChoice"
        CType(Me.SearchTextBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ShareChoices, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChoiceView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChoiceGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ChoiceGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents ChoiceView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ShareChoices As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ApplyButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CancelChoiceButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Commands As FlowLayoutPanel
    Friend WithEvents SearchPanel As TableLayoutPanel
    Friend WithEvents SearchTextBox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SearchButton As DevExpress.XtraEditors.SimpleButton
End Class
