<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmPatientPicker
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPatientPicker))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.SearchBar = New System.Windows.Forms.TableLayoutPanel()
        Me.SearchLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SearchText = New DevExpress.XtraEditors.ButtonEdit()
        Me.SearchScope = New DevExpress.XtraEditors.RadioGroup()
        Me.Grid = New DevExpress.XtraGrid.GridControl()
        Me.View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colSickNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSickName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colAge = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSex = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colMobile = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSickPlace = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colNatID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colComName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSickBarcode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnPick = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNewCard = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SearchDelay = New System.Windows.Forms.Timer(Me.components)
        CType(Me.SearchText.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SearchScope.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.View, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SearchBar.SuspendLayout()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Appearance.Font = New Drawing.Font("Segoe UI", 11.0!, Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "اختيار مريض"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "اكتب جزءًا من الاسم أو رقم الملف أو الهاتف أو الرقم الوطني؛ Enter يختار، والسهم ↓ ينتقل إلى النتائج."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'SearchBar
        '
        Me.SearchBar.Name = "SearchBar"
        Me.SearchBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.SearchBar.Height = 40
        Me.SearchBar.Padding = New System.Windows.Forms.Padding(2, 2, 2, 4)
        Me.SearchBar.ColumnCount = 3
        Me.SearchBar.RowCount = 1
        Me.SearchBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.SearchBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SearchBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 440.0!))
        Me.SearchBar.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'SearchLabel
        '
        Me.SearchLabel.Name = "SearchLabel"
        Me.SearchLabel.Text = "بحث :"
        Me.SearchLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.SearchLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.SearchLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SearchLabel.Appearance.Options.UseTextOptions = True
        '
        'SearchText
        '
        Me.SearchText.Name = "SearchText"
        Me.SearchText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchText.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SearchText.Properties.AutoHeight = False
        Me.SearchText.Properties.MaxLength = 100
        Me.SearchText.Properties.NullValuePrompt = "مثل: محمد علي، أو 0912345678، أو رقم الملف"
        Me.SearchText.Properties.Buttons.Clear()
        Me.SearchText.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Redo))
        Me.SearchText.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right))
        Me.SearchText.ToolTip = "الأرقام تُبحث في رقم الملف والرقم الوظيفي والهاتف والرقم الوطني، والنص في الاسم (أي ترتيب للكلمات) والباركود"
        '
        'SearchScope
        '
        Me.SearchScope.Name = "SearchScope"
        Me.SearchScope.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchScope.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SearchScope.Properties.Columns = 5
        Me.SearchScope.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(0, "الكل"), New DevExpress.XtraEditors.Controls.RadioGroupItem(1, "الاسم"), New DevExpress.XtraEditors.Controls.RadioGroupItem(2, "الهاتف"), New DevExpress.XtraEditors.Controls.RadioGroupItem(3, "رقم الملف"), New DevExpress.XtraEditors.Controls.RadioGroupItem(4, "الرقم الوطني")})
        Me.SearchScope.EditValue = 0
        Me.SearchScope.TabStop = False
        Me.SearchScope.ToolTip = "«الكل» يتعرف على نوع ما تكتبه؛ اختر نطاقًا لتضييق البحث"
        '
        'SearchBar
        '
        Me.SearchBar.Controls.Add(Me.SearchLabel, 0, 0)
        Me.SearchBar.Controls.Add(Me.SearchText, 1, 0)
        Me.SearchBar.Controls.Add(Me.SearchScope, 2, 0)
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
        Me.View.OptionsView.ShowFooter = True
        Me.View.OptionsView.ColumnAutoWidth = True
        Me.View.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.View.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.View.OptionsCustomization.AllowGroup = False
        Me.View.RowHeight = 28
        '
        'colSickNo
        '
        Me.colSickNo.Name = "colSickNo"
        Me.colSickNo.FieldName = "SickNo"
        Me.colSickNo.Caption = "رقم الملف"
        Me.colSickNo.Visible = True
        Me.colSickNo.VisibleIndex = 0
        Me.colSickNo.Width = 80
        Me.colSickNo.MinWidth = 70
        '
        'colSickName
        '
        Me.colSickName.Name = "colSickName"
        Me.colSickName.FieldName = "SickName"
        Me.colSickName.Caption = "اسم المريض"
        Me.colSickName.Visible = True
        Me.colSickName.VisibleIndex = 1
        Me.colSickName.Width = 260
        Me.colSickName.MinWidth = 180
        '
        'colAge
        '
        Me.colAge.Name = "colAge"
        Me.colAge.FieldName = "Age"
        Me.colAge.Caption = "العمر"
        Me.colAge.Visible = True
        Me.colAge.VisibleIndex = 2
        Me.colAge.Width = 55
        Me.colAge.MinWidth = 50
        '
        'colSex
        '
        Me.colSex.Name = "colSex"
        Me.colSex.FieldName = "Sex"
        Me.colSex.Caption = "الجنس"
        Me.colSex.Visible = True
        Me.colSex.VisibleIndex = 3
        Me.colSex.Width = 60
        Me.colSex.MinWidth = 55
        '
        'colMobile
        '
        Me.colMobile.Name = "colMobile"
        Me.colMobile.FieldName = "Mobile"
        Me.colMobile.Caption = "الهاتف"
        Me.colMobile.Visible = True
        Me.colMobile.VisibleIndex = 4
        Me.colMobile.Width = 110
        Me.colMobile.MinWidth = 95
        '
        'colSickPlace
        '
        Me.colSickPlace.Name = "colSickPlace"
        Me.colSickPlace.FieldName = "SickPlace"
        Me.colSickPlace.Caption = "الإقامة"
        Me.colSickPlace.Visible = True
        Me.colSickPlace.VisibleIndex = 5
        Me.colSickPlace.Width = 100
        Me.colSickPlace.MinWidth = 80
        '
        'colNatID
        '
        Me.colNatID.Name = "colNatID"
        Me.colNatID.FieldName = "NatID"
        Me.colNatID.Caption = "الرقم الوطني"
        Me.colNatID.Visible = True
        Me.colNatID.VisibleIndex = 6
        Me.colNatID.Width = 115
        Me.colNatID.MinWidth = 100
        '
        'colComName
        '
        Me.colComName.Name = "colComName"
        Me.colComName.FieldName = "ComName"
        Me.colComName.Caption = "الشركة"
        Me.colComName.Visible = True
        Me.colComName.VisibleIndex = 7
        Me.colComName.Width = 120
        Me.colComName.MinWidth = 90
        '
        'colSickBarcode
        '
        Me.colSickBarcode.Name = "colSickBarcode"
        Me.colSickBarcode.FieldName = "SickBarcode"
        Me.colSickBarcode.Visible = False
        '
        'View columns
        '
        Me.View.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colSickNo, Me.colSickName, Me.colAge, Me.colSex, Me.colMobile, Me.colSickPlace, Me.colNatID, Me.colComName, Me.colSickBarcode})
        Me.colSickName.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Count, "SickName", "النتائج: {0:n0}")})
        Me.colSickNo.OptionsColumn.AllowEdit = False
        Me.colSickNo.OptionsColumn.ShowInCustomizationForm = True
        Me.colSickNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colSickNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSickNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSickNo.AppearanceCell.Options.UseTextOptions = True
        Me.colSickNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSickNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSickName.OptionsColumn.AllowEdit = False
        Me.colSickName.OptionsColumn.ShowInCustomizationForm = True
        Me.colSickName.AppearanceHeader.Options.UseTextOptions = True
        Me.colSickName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSickName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSickName.AppearanceCell.Options.UseTextOptions = True
        Me.colSickName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSickName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAge.OptionsColumn.AllowEdit = False
        Me.colAge.OptionsColumn.ShowInCustomizationForm = True
        Me.colAge.AppearanceHeader.Options.UseTextOptions = True
        Me.colAge.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAge.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colAge.AppearanceCell.Options.UseTextOptions = True
        Me.colAge.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colAge.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSex.OptionsColumn.AllowEdit = False
        Me.colSex.OptionsColumn.ShowInCustomizationForm = True
        Me.colSex.AppearanceHeader.Options.UseTextOptions = True
        Me.colSex.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSex.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSex.AppearanceCell.Options.UseTextOptions = True
        Me.colSex.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSex.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMobile.OptionsColumn.AllowEdit = False
        Me.colMobile.OptionsColumn.ShowInCustomizationForm = True
        Me.colMobile.AppearanceHeader.Options.UseTextOptions = True
        Me.colMobile.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMobile.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMobile.AppearanceCell.Options.UseTextOptions = True
        Me.colMobile.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMobile.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSickPlace.OptionsColumn.AllowEdit = False
        Me.colSickPlace.OptionsColumn.ShowInCustomizationForm = True
        Me.colSickPlace.AppearanceHeader.Options.UseTextOptions = True
        Me.colSickPlace.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSickPlace.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSickPlace.AppearanceCell.Options.UseTextOptions = True
        Me.colSickPlace.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSickPlace.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colNatID.OptionsColumn.AllowEdit = False
        Me.colNatID.OptionsColumn.ShowInCustomizationForm = True
        Me.colNatID.AppearanceHeader.Options.UseTextOptions = True
        Me.colNatID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colNatID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colNatID.AppearanceCell.Options.UseTextOptions = True
        Me.colNatID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colNatID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colComName.OptionsColumn.AllowEdit = False
        Me.colComName.OptionsColumn.ShowInCustomizationForm = True
        Me.colComName.AppearanceHeader.Options.UseTextOptions = True
        Me.colComName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colComName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colComName.AppearanceCell.Options.UseTextOptions = True
        Me.colComName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colComName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSickBarcode.OptionsColumn.AllowEdit = False
        Me.colSickBarcode.OptionsColumn.ShowInCustomizationForm = False
        Me.colSickBarcode.AppearanceHeader.Options.UseTextOptions = True
        Me.colSickBarcode.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSickBarcode.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSickBarcode.AppearanceCell.Options.UseTextOptions = True
        Me.colSickBarcode.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSickBarcode.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.View.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.View.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.View.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.View.Appearance.Row.Options.UseTextOptions = True
        Me.View.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.View.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.View.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.View.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.View.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'Body
        '
        Me.Body.Controls.Add(Me.Grid)
        Me.Body.Controls.Add(Me.SearchBar)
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
        'BtnPick
        '
        Me.BtnPick.Name = "BtnPick"
        Me.BtnPick.AccessibleName = "اختيار"
        Me.BtnPick.Text = "اختيار"
        Me.BtnPick.ToolTip = "اختيار المريض المحدد (Enter أو F10)"
        Me.BtnPick.Size = New Drawing.Size(110, 41)
        Me.BtnPick.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnPick.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPick.Appearance.Font = New Drawing.Font("Segoe UI", 9.5!)
        Me.BtnPick.Appearance.Options.UseFont = True
        Me.BtnPick.ImageOptions.SvgImage = CType(resources.GetObject("BtnPick.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPick.ImageOptions.SvgImageSize = New Drawing.Size(20, 20)
        Me.BtnPick.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        '
        'BtnNewCard
        '
        Me.BtnNewCard.Name = "BtnNewCard"
        Me.BtnNewCard.AccessibleName = "بطاقة جديدة"
        Me.BtnNewCard.Text = "بطاقة جديدة"
        Me.BtnNewCard.ToolTip = "فتح بطاقة حالة جديدة ثم اختيار المريض بعد حفظه (F1)"
        Me.BtnNewCard.Size = New Drawing.Size(130, 41)
        Me.BtnNewCard.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnNewCard.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNewCard.Appearance.Font = New Drawing.Font("Segoe UI", 9.5!)
        Me.BtnNewCard.Appearance.Options.UseFont = True
        Me.BtnNewCard.ImageOptions.SvgImage = CType(resources.GetObject("BtnNewCard.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNewCard.ImageOptions.SvgImageSize = New Drawing.Size(20, 20)
        Me.BtnNewCard.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        '
        'Commands
        '
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnPick, Me.BtnNewCard})
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = ""
        '
        'SearchDelay
        '
        Me.SearchDelay.Interval = 300
        '
        'FrmPatientPicker
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1000, 600)
        Me.MinimumSize = New System.Drawing.Size(880, 480)
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmPatientPicker"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "المستشفى | اختيار مريض"
        CType(Me.View, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SearchScope.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SearchText.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SearchBar.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents SearchBar As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SearchLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SearchText As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents SearchScope As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents Grid As DevExpress.XtraGrid.GridControl
    Friend WithEvents View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colSickNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSickName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAge As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSex As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colMobile As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSickPlace As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colNatID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colComName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSickBarcode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnPick As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNewCard As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SearchDelay As System.Windows.Forms.Timer
End Class
