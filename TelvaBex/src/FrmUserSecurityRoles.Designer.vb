<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmUserSecurityRoles
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmUserSecurityRoles))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SplitContainerRoles = New DevExpress.XtraEditors.SplitContainerControl()
        Me.GroupControlRoles = New DevExpress.XtraEditors.GroupControl()
        Me.RolesList = New DevExpress.XtraEditors.CheckedListBoxControl()
        Me.GroupControlOverrides = New DevExpress.XtraEditors.GroupControl()
        Me.OverridesGrid = New DevExpress.XtraGrid.GridControl()
        Me.OverridesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColOverrideApp = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColOverrideCaption = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColOverrideEffect = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryEffect = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.FilterEditors = New System.Windows.Forms.TableLayoutPanel()
        Me.LblOverrideSearch = New DevExpress.XtraEditors.LabelControl()
        Me.OverrideSearch = New DevExpress.XtraEditors.TextEdit()
        Me.ExceptionsOnly = New DevExpress.XtraEditors.CheckEdit()
        Me.LblOverrideSummary = New DevExpress.XtraEditors.LabelControl()
        Me.SaveStatus = New SilaSaveStatusBar()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnSaveAssignments = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnConfirmSelectedEffect = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.SplitContainerRoles, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainerRoles.Panel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerRoles.Panel1.SuspendLayout()
        CType(Me.SplitContainerRoles.Panel2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerRoles.Panel2.SuspendLayout()
        Me.SplitContainerRoles.SuspendLayout()
        CType(Me.GroupControlRoles, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControlRoles.SuspendLayout()
        CType(Me.RolesList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControlOverrides, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControlOverrides.SuspendLayout()
        CType(Me.OverridesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OverridesView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryEffect, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FilterEditors.SuspendLayout()
        CType(Me.OverrideSearch.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ExceptionsOnly.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "أدوار واستثناءات المستخدم"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "الأدوار تمنح الصلاحيات، والاستثناءات المباشرة تعدّلها لهذا المستخدم وحده. المنع يتغلب على جميع الأدوار."
        '
        'SplitContainerRoles
        '
        Me.SplitContainerRoles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerRoles.Name = "SplitContainerRoles"
        Me.SplitContainerRoles.Panel1.Controls.Add(Me.GroupControlRoles)
        Me.SplitContainerRoles.Panel1.Text = "Panel1"
        Me.SplitContainerRoles.Panel2.Controls.Add(Me.GroupControlOverrides)
        Me.SplitContainerRoles.Panel2.Text = "Panel2"
        Me.SplitContainerRoles.SplitterPosition = 280
        Me.SplitContainerRoles.TabIndex = 0
        '
        'GroupControlRoles
        '
        ConfigureGroup(Me.GroupControlRoles, "GroupControlRoles", "الأدوار المسندة")
        Me.GroupControlRoles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControlRoles.Controls.Add(Me.RolesList)
        Me.GroupControlRoles.TabIndex = 0
        '
        'RolesList
        '
        Me.RolesList.CheckOnClick = True
        Me.RolesList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RolesList.Name = "RolesList"
        Me.RolesList.TabIndex = 0
        '
        'GroupControlOverrides
        '
        ConfigureGroup(Me.GroupControlOverrides, "GroupControlOverrides", "الاستثناءات المباشرة")
        Me.GroupControlOverrides.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControlOverrides.Controls.Add(Me.OverridesGrid)
        Me.GroupControlOverrides.Controls.Add(Me.FilterEditors)
        Me.GroupControlOverrides.TabIndex = 0
        '
        'OverridesGrid
        '
        Me.OverridesGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OverridesGrid.MainView = Me.OverridesView
        Me.OverridesGrid.Name = "OverridesGrid"
        Me.OverridesGrid.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryEffect})
        Me.OverridesGrid.TabIndex = 1
        Me.OverridesGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.OverridesView})
        '
        'OverridesView
        '
        Me.OverridesView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColOverrideApp, Me.ColOverrideCaption, Me.ColOverrideEffect})
        Me.OverridesView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.OverridesView.GridControl = Me.OverridesGrid
        Me.OverridesView.Name = "OverridesView"
        Me.OverridesView.OptionsCustomization.AllowGroup = False
        Me.OverridesView.OptionsView.ShowGroupPanel = False
        Me.OverridesView.OptionsView.ShowIndicator = False
        Me.OverridesView.RowHeight = 28
        '
        'ColOverrideApp
        '
        Me.ColOverrideApp.Caption = "التطبيق"
        Me.ColOverrideApp.AppearanceCell.Options.UseTextOptions = True
        Me.ColOverrideApp.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColOverrideApp.AppearanceHeader.Options.UseTextOptions = True
        Me.ColOverrideApp.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColOverrideApp.FieldName = "AppCaption"
        Me.ColOverrideApp.Name = "ColOverrideApp"
        Me.ColOverrideApp.OptionsColumn.AllowEdit = False
        Me.ColOverrideApp.Visible = True
        Me.ColOverrideApp.VisibleIndex = 0
        Me.ColOverrideApp.Width = 140
        Me.ColOverrideApp.MinWidth = 100
        '
        'ColOverrideCaption
        '
        Me.ColOverrideCaption.Caption = "الصلاحية"
        Me.ColOverrideCaption.AppearanceCell.Options.UseTextOptions = True
        Me.ColOverrideCaption.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColOverrideCaption.AppearanceHeader.Options.UseTextOptions = True
        Me.ColOverrideCaption.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColOverrideCaption.FieldName = "Caption"
        Me.ColOverrideCaption.Name = "ColOverrideCaption"
        Me.ColOverrideCaption.OptionsColumn.AllowEdit = False
        Me.ColOverrideCaption.Visible = True
        Me.ColOverrideCaption.VisibleIndex = 1
        Me.ColOverrideCaption.Width = 440
        Me.ColOverrideCaption.MinWidth = 200
        '
        'ColOverrideEffect
        '
        Me.ColOverrideEffect.Caption = "قرار المستخدم"
        Me.ColOverrideEffect.AppearanceCell.Options.UseTextOptions = True
        Me.ColOverrideEffect.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColOverrideEffect.AppearanceHeader.Options.UseTextOptions = True
        Me.ColOverrideEffect.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColOverrideEffect.ColumnEdit = Me.RepositoryEffect
        Me.ColOverrideEffect.FieldName = "Effect"
        Me.ColOverrideEffect.Name = "ColOverrideEffect"
        Me.ColOverrideEffect.Visible = True
        Me.ColOverrideEffect.VisibleIndex = 2
        Me.ColOverrideEffect.Width = 150
        Me.ColOverrideEffect.MinWidth = 130
        '
        'RepositoryEffect
        '
        Me.RepositoryEffect.AutoHeight = False
        Me.RepositoryEffect.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryEffect.Items.AddRange(New Object() {InheritText, AllowText, DenyText})
        Me.RepositoryEffect.Name = "RepositoryEffect"
        Me.RepositoryEffect.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        CenterGridText(Me.OverridesView)
        '
        'FilterEditors
        '
        Me.FilterEditors.Name = "FilterEditors"
        Me.FilterEditors.Dock = System.Windows.Forms.DockStyle.Top
        Me.FilterEditors.Height = 38
        Me.FilterEditors.Padding = New System.Windows.Forms.Padding(8, 2, 8, 2)
        Me.FilterEditors.ColumnCount = 3
        Me.FilterEditors.RowCount = 1
        Me.FilterEditors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.FilterEditors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FilterEditors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.FilterEditors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.FilterEditors.TabIndex = 0
        '
        'LblOverrideSearch
        '
        Me.LblOverrideSearch.Name = "LblOverrideSearch"
        Me.LblOverrideSearch.Text = "بحث :"
        Me.LblOverrideSearch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblOverrideSearch.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblOverrideSearch.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblOverrideSearch.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblOverrideSearch.Appearance.Options.UseTextOptions = True
        Me.LblOverrideSearch.TabIndex = 2
        '
        'OverrideSearch
        '
        Me.OverrideSearch.Name = "OverrideSearch"
        Me.OverrideSearch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OverrideSearch.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.OverrideSearch.Properties.AutoHeight = False
        Me.OverrideSearch.Properties.NullValuePrompt = "ابحث باسم الصلاحية أو التطبيق"
        Me.OverrideSearch.TabIndex = 0
        '
        'ExceptionsOnly
        '
        Me.ExceptionsOnly.Name = "ExceptionsOnly"
        Me.ExceptionsOnly.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ExceptionsOnly.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ExceptionsOnly.Properties.Caption = "الاستثناءات فقط"
        Me.ExceptionsOnly.TabIndex = 1
        Me.FilterEditors.Controls.Add(Me.LblOverrideSearch, 0, 0)
        Me.FilterEditors.Controls.Add(Me.OverrideSearch, 1, 0)
        Me.FilterEditors.Controls.Add(Me.ExceptionsOnly, 2, 0)
        '
        'LblOverrideSummary
        '
        Me.LblOverrideSummary.Name = "LblOverrideSummary"
        Me.LblOverrideSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblOverrideSummary.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LblOverrideSummary.Height = 32
        Me.LblOverrideSummary.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.LblOverrideSummary.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblOverrideSummary.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.LblOverrideSummary.Appearance.Options.UseTextOptions = True
        Me.LblOverrideSummary.TabIndex = 1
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
        'BtnSaveAssignments
        '
        ConfigureCommand(Me.BtnSaveAssignments, "BtnSaveAssignments", "حفظ الأدوار", "حفظ الأدوار والاستثناءات", "SaveSvg", resources, 120)
        Me.BtnSaveAssignments.TabIndex = 0
        '
        'BtnConfirmSelectedEffect
        '
        ConfigureCommand(Me.BtnConfirmSelectedEffect, "BtnConfirmSelectedEffect", "تأكيد القرار", "تأكيد قرار السطر المحدد صراحةً؛ يُحفظ مع الأدوار والاستثناءات عند الضغط على حفظ", "ConfirmSvg", resources, 120)
        Me.BtnConfirmSelectedEffect.TabIndex = 2
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnSaveAssignments, Me.BtnConfirmSelectedEffect})
        '
        'FrmUserSecurityRoles
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1050, 620)
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.TrackedInputControlNames = "OverridesGrid"
        Me.Controls.Add(Me.SplitContainerRoles)
        Me.Controls.Add(Me.LblOverrideSummary)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.MinimumSize = New System.Drawing.Size(900, 560)
        Me.KeyPreview = True
        Me.Name = "FrmUserSecurityRoles"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "الإدارة | أدوار واستثناءات المستخدم"
        CType(Me.SplitContainerRoles.Panel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerRoles.Panel1.ResumeLayout(False)
        CType(Me.SplitContainerRoles.Panel2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerRoles.Panel2.ResumeLayout(False)
        CType(Me.SplitContainerRoles, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerRoles.ResumeLayout(False)
        CType(Me.GroupControlRoles, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControlRoles.ResumeLayout(False)
        CType(Me.RolesList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControlOverrides, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControlOverrides.ResumeLayout(False)
        CType(Me.OverridesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OverridesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryEffect, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FilterEditors.ResumeLayout(False)
        CType(Me.OverrideSearch.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ExceptionsOnly.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SplitContainerRoles As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents GroupControlRoles As DevExpress.XtraEditors.GroupControl
    Friend WithEvents RolesList As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents GroupControlOverrides As DevExpress.XtraEditors.GroupControl
    Friend WithEvents FilterEditors As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LblOverrideSearch As DevExpress.XtraEditors.LabelControl
    Friend WithEvents OverrideSearch As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ExceptionsOnly As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents OverridesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents OverridesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColOverrideApp As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColOverrideCaption As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColOverrideEffect As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryEffect As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents LblOverrideSummary As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnSaveAssignments As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnConfirmSelectedEffect As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SaveStatus As SilaSaveStatusBar
End Class
