<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSubLedgerParties
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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

    Friend WithEvents GroupByPartyEditor As DevExpress.XtraEditors.CheckEdit

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSubLedgerParties))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.FilterGroup = New DevExpress.XtraEditors.GroupControl()
        Me.TypeEditor = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ControlEditor = New DevExpress.XtraEditors.LookUpEdit()
        Me.ShowZeroEditor = New DevExpress.XtraEditors.CheckEdit()
        Me.GroupByPartyEditor = New DevExpress.XtraEditors.CheckEdit()
        Me.SummaryLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Grid = New DevExpress.XtraGrid.GridControl()
        Me.View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnNewParty = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOpenCard = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnStatement = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnParty = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Dim FilterTable As System.Windows.Forms.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Dim ControlLabel As DevExpress.XtraEditors.LabelControl = New DevExpress.XtraEditors.LabelControl()
        Dim TypeLabel As DevExpress.XtraEditors.LabelControl = New DevExpress.XtraEditors.LabelControl()
        CType(Me.FilterGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FilterGroup.SuspendLayout()
        CType(Me.TypeEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ControlEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ShowZeroEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.View, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "الحسابات التحليلية — الأستاذ المساعد"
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
        Me.DescriptionLabel.Text = "اختر النوع أو الحساب الإجمالي لعرض حساباته التحليلية وأرصدتها؛ الحساب التحليلي ا" &
    "لجديد يُفتح ببطاقته تحت الحساب الإجمالي برقم تلقائي، دون المرور بشاشة الدليل."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'FilterGroup
        '
        ConfigureGroup(Me.FilterGroup, "FilterGroup", "الحساب الإجمالي")
        Me.FilterGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.FilterGroup.Height = 70
        '
        'FilterTable
        '
        FilterTable.Name = "FilterTable"
        FilterTable.Dock = System.Windows.Forms.DockStyle.Fill
        FilterTable.Padding = New System.Windows.Forms.Padding(8, 4, 8, 2)
        FilterTable.ColumnCount = 7
        FilterTable.RowCount = 2
        FilterTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        FilterTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        FilterTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        FilterTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 340.0!))
        FilterTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 190.0!))
        FilterTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        FilterTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        FilterTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        FilterTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'TypeLabel
        '
        TypeLabel.Text = "النوع :"
        TypeLabel.Anchor = System.Windows.Forms.AnchorStyles.Right
        '
        'TypeEditor
        '
        Me.TypeEditor.Name = "TypeEditor"
        Me.TypeEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TypeEditor.Properties.AutoHeight = False
        Me.TypeEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TypeEditor.Properties.Buttons.Clear()
        Me.TypeEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.TypeEditor.Properties.Items.AddRange(New Object() {"الكل"})
        Me.TypeEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TypeEditor.Properties.Appearance.Options.UseTextOptions = True
        Me.TypeEditor.ToolTip = "تصفية الحسابات الإجمالية بنوع حساباتها التحليلية؛ «الكل» = كل الأنواع المسموحة."
        '
        'ControlLabel
        '
        ControlLabel.Text = "الحساب الإجمالي :"
        ControlLabel.Anchor = System.Windows.Forms.AnchorStyles.Right
        '
        'ControlEditor
        '
        Me.ControlEditor.Name = "ControlEditor"
        Me.ControlEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ControlEditor.Properties.AutoHeight = False
        Me.ControlEditor.Properties.NullText = "كل الحسابات الإجمالية المسموحة"
        Me.ControlEditor.Properties.DisplayMember = "DisplayName"
        Me.ControlEditor.Properties.ValueMember = "TreeID"
        Me.ControlEditor.Properties.ShowHeader = False
        Me.ControlEditor.Properties.ShowFooter = False
        Me.ControlEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ControlEditor.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("DisplayName", "الحساب الإجمالي"))
        Me.ControlEditor.Properties.Buttons.Clear()
        Me.ControlEditor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.ControlEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ControlEditor.Properties.Appearance.Options.UseTextOptions = True
        Me.ControlEditor.ToolTip = "اتركه فارغًا لعرض الحسابات التحليلية لكل الحسابات الإجمالية المسموح لك بنوعها."
        '
        'ShowZeroEditor
        '
        Me.ShowZeroEditor.Name = "ShowZeroEditor"
        Me.ShowZeroEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ShowZeroEditor.Properties.Caption = "إظهار الحسابات بلا رصيد"
        Me.ShowZeroEditor.Checked = True
        '
        'GroupByPartyEditor
        '
        Me.GroupByPartyEditor.Name = "GroupByPartyEditor"
        Me.GroupByPartyEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupByPartyEditor.Properties.Caption = "حسب البطاقة"
        Me.GroupByPartyEditor.Visible = False
        '
        'SummaryLabel
        '
        Me.SummaryLabel.Name = "SummaryLabel"
        Me.SummaryLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SummaryLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.SummaryLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SummaryLabel.Appearance.Options.UseTextOptions = True
        Me.SummaryLabel.Text = ""
        '
        'FilterTable controls
        '
        FilterTable.Controls.Add(TypeLabel, 0, 0)
        FilterTable.Controls.Add(Me.TypeEditor, 1, 0)
        FilterTable.Controls.Add(ControlLabel, 2, 0)
        FilterTable.Controls.Add(Me.ControlEditor, 3, 0)
        FilterTable.Controls.Add(Me.ShowZeroEditor, 4, 0)
        FilterTable.Controls.Add(Me.GroupByPartyEditor, 5, 0)
        FilterTable.Controls.Add(Me.SummaryLabel, 6, 0)
        Me.FilterGroup.Controls.Add(FilterTable)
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
        Me.View.OptionsCustomization.AllowGroup = False
        Me.View.OptionsFind.AlwaysVisible = True
        Me.View.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        Me.View.OptionsFind.FindNullPrompt = "ابحث بالاسم أو الرقم أو الهاتف أو المدينة..."
        Me.View.OptionsFind.ShowClearButton = True
        Me.View.OptionsFind.ShowFindButton = False
        Me.View.OptionsFind.FindFilterColumns = "TreeNum;TreeName;MobileNo;TreeCity;TreeGroup"
        Me.View.RowHeight = 28
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colTreeID", .FieldName = "TreeID", .Visible = False})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colTreeNum", .FieldName = "TreeNum", .Caption = "الرقم", .Visible = True, .VisibleIndex = 0, .Width = 110, .MinWidth = 90})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colTreeName", .FieldName = "TreeName", .Caption = "الحساب التحليلي", .Visible = True, .VisibleIndex = 1, .Width = 260, .MinWidth = 180})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colMobileNo", .FieldName = "MobileNo", .Caption = "الهاتف", .Visible = True, .VisibleIndex = 2, .Width = 120, .MinWidth = 100})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colTreeCity", .FieldName = "TreeCity", .Caption = "المدينة", .Visible = True, .VisibleIndex = 3, .Width = 110, .MinWidth = 90})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colTreeGroup", .FieldName = "TreeGroup", .Caption = "المجموعة", .Visible = True, .VisibleIndex = 4, .Width = 110, .MinWidth = 90})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colBalance", .FieldName = "Balance", .Caption = "الرصيد", .Visible = True, .VisibleIndex = 5, .Width = 120, .MinWidth = 100})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colLastMove", .FieldName = "LastMove", .Caption = "آخر حركة", .Visible = True, .VisibleIndex = 6, .Width = 110, .MinWidth = 100})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colControlName", .FieldName = "ControlName", .Caption = "الحساب الإجمالي", .Visible = True, .VisibleIndex = 7, .Width = 200, .MinWidth = 150})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colPartyName", .FieldName = "PartyName", .Caption = "بطاقة الأستاذ المساعد", .Visible = False, .Width = 200, .MinWidth = 150})
        Me.View.GroupSummary.Add(New DevExpress.XtraGrid.GridGroupSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Balance", Nothing, "{0:n3}"))
        Me.View.Columns.ColumnByFieldName("Balance").DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.View.Columns.ColumnByFieldName("Balance").DisplayFormat.FormatString = "n3"
        Me.View.Columns.ColumnByFieldName("LastMove").DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.View.Columns.ColumnByFieldName("LastMove").DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.View.Columns.ColumnByFieldName("TreeName").Summary.Add(DevExpress.Data.SummaryItemType.Count, "TreeName", "العدد: {0:n0}")
        Me.View.Columns.ColumnByFieldName("Balance").Summary.Add(DevExpress.Data.SummaryItemType.Sum, "Balance", "{0:n3}")
        For Each GridAppearance As DevExpress.Utils.AppearanceObject In {Me.View.Appearance.HeaderPanel, Me.View.Appearance.Row, Me.View.Appearance.FooterPanel}
            GridAppearance.Options.UseTextOptions = True
            GridAppearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            GridAppearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
        For Each GridColumn As DevExpress.XtraGrid.Columns.GridColumn In Me.View.Columns
            For Each ColumnAppearance As DevExpress.Utils.AppearanceObject In {GridColumn.AppearanceHeader, GridColumn.AppearanceCell}
                ColumnAppearance.Options.UseTextOptions = True
                ColumnAppearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                ColumnAppearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            Next
        Next
        '
        'Body controls
        '
        Me.Body.Controls.Add(Me.Grid)
        Me.Body.Controls.Add(Me.FilterGroup)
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
        ConfigureCommand(Me.BtnNewParty, "BtnNewParty", "حساب جديد", "فتح بطاقة حساب تحليلي جديد تحت الحساب الإجمالي المختار برقم تلقائي", "NewPartySvg", resources, 115)
        ConfigureCommand(Me.BtnOpenCard, "BtnOpenCard", "فتح البطاقة", "فتح بطاقة الحساب المختار للتعديل", "EditSvg", resources, 115)
        ConfigureCommand(Me.BtnStatement, "BtnStatement", "كشف حساب", "كشف الحساب المختار", "StatementSvg", resources, 110)
        ConfigureCommand(Me.BtnParty, "BtnParty", "بطاقة الأستاذ المساعد", "بطاقة الأستاذ المساعد للحساب المختار: تفتحها إن وُجدت أو تنشئها مربوطة به", "PartySvg", resources, 135)
        ConfigureCommand(Me.BtnRefresh, "BtnRefresh", "تحديث", "إعادة تحميل الحسابات والأرصدة", "RefreshSvg", resources, 90)
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnNewParty, Me.BtnOpenCard, Me.BtnStatement, Me.BtnParty, Me.BtnRefresh})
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
        Me.StatusLabel.Text = "اختر النوع أو الحساب الإجمالي، أو اتركهما لعرض كل الحسابات التحليلية المسموحة."
        '
        'FrmSubLedgerParties
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1060, 640)
        Me.MinimumSize = New System.Drawing.Size(900, 520)
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = Global.TelvaBex.My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmSubLedgerParties"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "بطاقات الحسابات | الحسابات التحليلية"
        CType(Me.View, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ShowZeroEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ControlEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TypeEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FilterGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FilterGroup.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Private Shared Sub ConfigureGroup(group As DevExpress.XtraEditors.GroupControl, name As String, caption As String)
        group.Name = name
        group.Text = caption
        group.Padding = New System.Windows.Forms.Padding(2)
        group.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    Private Shared Sub ConfigureCommand(button As DevExpress.XtraEditors.SimpleButton, name As String, caption As String, hint As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager, width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New System.Drawing.Size(width, 41)
        button.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(iconKey))))
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents FilterGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TypeEditor As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ControlEditor As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents ShowZeroEditor As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents SummaryLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Grid As DevExpress.XtraGrid.GridControl
    Friend WithEvents View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnNewParty As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnParty As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOpenCard As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnStatement As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
End Class
