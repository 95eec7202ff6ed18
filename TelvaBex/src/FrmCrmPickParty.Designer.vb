<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCrmPickParty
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCrmPickParty))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.FilterTable = New System.Windows.Forms.TableLayoutPanel()
        Me.LblSearch = New DevExpress.XtraEditors.LabelControl()
        Me.SearchEdit = New DevExpress.XtraEditors.TextEdit()
        Me.PartyGrid = New DevExpress.XtraGrid.GridControl()
        Me.PartyView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColPartyId = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColPhone = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnOpen = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.FilterTable.SuspendLayout()
        CType(Me.PartyGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PartyView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "اختيار عميل"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "ابحث بالاسم أو الهاتف في البطاقة الموحدة للعميل والمورد، ثم افتح ملف العميل."
        '
        'FilterTable
        '
        Me.FilterTable.ColumnCount = 2
        Me.FilterTable.RowCount = 1
        Me.FilterTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.FilterTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FilterTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FilterTable.Dock = System.Windows.Forms.DockStyle.Top
        Me.FilterTable.Height = 44
        Me.FilterTable.Name = "FilterTable"
        Me.FilterTable.Padding = New System.Windows.Forms.Padding(10, 6, 10, 2)
        '
        'LblSearch
        '
        Me.LblSearch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblSearch.Name = "LblSearch"
        Me.LblSearch.Text = "بحث :"
        Me.LblSearch.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblSearch.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.LblSearch.Appearance.Options.UseFont = True
        Me.LblSearch.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblSearch.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblSearch.Appearance.Options.UseTextOptions = True
        '
        'SearchEdit
        '
        Me.SearchEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchEdit.Name = "SearchEdit"
        Me.SearchEdit.Properties.NullValuePrompt = "اسم العميل أو رقم هاتفه"
        Me.SearchEdit.Properties.NullValuePromptShowForEmptyValue = True
        '
        'FilterTable children
        '
        Me.FilterTable.Controls.Add(Me.LblSearch, 0, 0)
        Me.FilterTable.Controls.Add(Me.SearchEdit, 1, 0)
        '
        'PartyGrid
        '
        Me.PartyGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PartyGrid.MainView = Me.PartyView
        Me.PartyGrid.Name = "PartyGrid"
        Me.PartyGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.PartyView})
        '
        'PartyView
        '
        Me.PartyView.GridControl = Me.PartyGrid
        Me.PartyView.Name = "PartyView"
        Me.PartyView.OptionsBehavior.AutoPopulateColumns = False
        Me.PartyView.OptionsBehavior.Editable = False
        Me.PartyView.OptionsView.ShowGroupPanel = False
        Me.PartyView.OptionsView.ShowIndicator = False
        Me.PartyView.OptionsView.ColumnAutoWidth = True
        Me.PartyView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.PartyView.OptionsCustomization.AllowGroup = False
        '
        'ColPartyId
        '
        Me.ColPartyId.Name = "ColPartyId"
        Me.ColPartyId.FieldName = "PartyID"
        Me.ColPartyId.Visible = False
        '
        'ColName
        '
        Me.ColName.Name = "ColName"
        Me.ColName.FieldName = "PartyName"
        Me.ColName.Caption = "الاسم"
        Me.ColName.AppearanceCell.Options.UseTextOptions = True
        Me.ColName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColName.Visible = True
        Me.ColName.VisibleIndex = 0
        Me.ColName.Width = 300
        Me.ColName.MinWidth = 160
        '
        'ColPhone
        '
        Me.ColPhone.Name = "ColPhone"
        Me.ColPhone.FieldName = "Phone2"
        Me.ColPhone.Caption = "الهاتف"
        Me.ColPhone.AppearanceCell.Options.UseTextOptions = True
        Me.ColPhone.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColPhone.AppearanceHeader.Options.UseTextOptions = True
        Me.ColPhone.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColPhone.Visible = True
        Me.ColPhone.VisibleIndex = 1
        Me.ColPhone.Width = 140
        Me.ColPhone.MinWidth = 100
        '
        'PartyView columns
        '
        Me.PartyView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColPartyId, Me.ColName, Me.ColPhone})
        '
        'Commands
        '
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Name = "Commands"
        Me.Commands.Padding = New System.Windows.Forms.Padding(4)
        Me.Commands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.Commands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Commands.WrapContents = False
        '
        'BtnOpen
        '
        Me.BtnOpen.Name = "BtnOpen"
        Me.BtnOpen.AccessibleName = "فتح"
        Me.BtnOpen.Text = "فتح"
        Me.BtnOpen.ToolTip = "فتح ملف العميل للبطاقة المحددة"
        Me.BtnOpen.Size = New System.Drawing.Size(130, 41)
        Me.BtnOpen.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnOpen.Enabled = False
        Me.BtnOpen.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnOpen.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnOpen.Appearance.Options.UseFont = True
        Me.BtnOpen.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnOpenSvg"))))
        Me.BtnOpen.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnOpen.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnCancel
        '
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.AccessibleName = "إلغاء"
        Me.BtnCancel.Text = "إلغاء"
        Me.BtnCancel.ToolTip = "إلغاء اختيار العميل"
        Me.BtnCancel.Size = New System.Drawing.Size(130, 41)
        Me.BtnCancel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnCancel.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnCancel.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnCancel.Appearance.Options.UseFont = True
        Me.BtnCancel.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnCancelSvg"))))
        Me.BtnCancel.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnCancel.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'Commands children
        '
        Me.Commands.Controls.Add(Me.BtnOpen)
        Me.Commands.Controls.Add(Me.BtnCancel)
        '
        'StatusLabel
        '
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 28
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "..."
        '
        'FrmCrmPickParty
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(560, 520)
        Me.Controls.Add(Me.PartyGrid)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.FilterTable)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(560, 420)
        Me.Name = "FrmCrmPickParty"
        Me.CancelButton = Me.BtnCancel
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "علاقات العملاء | اختيار عميل"
        Me.Commands.ResumeLayout(False)
        CType(Me.PartyView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PartyGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FilterTable.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FilterTable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LblSearch As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SearchEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PartyGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents PartyView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColPartyId As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColPhone As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnOpen As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
End Class
