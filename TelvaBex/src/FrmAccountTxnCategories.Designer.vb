Imports ZaldaTor.UI

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmAccountTxnCategories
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmAccountTxnCategories))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Grid = New DevExpress.XtraGrid.GridControl()
        Me.SaveStatus = New SilaSaveStatusBar()
        Me.View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.RepoName = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.RepoAccount = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.View, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepoName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepoAccount, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New Padding(10, 6, 10, 0)
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "تصنيفات معاملات الحساب"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New Padding(10, 0, 10, 4)
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "كل تصنيف (مثل كهرباء أو رواتب) يشير إلى حساب مقابل، فيختاره المستخدم في السطر دون" & _
    " أن يعرف الحساب."
        '
        'RepoName
        '
        Me.RepoName.Name = "RepoName"
        Me.RepoName.AutoHeight = False
        Me.RepoName.MaxLength = 100
        '
        'RepoAccount
        '
        Me.RepoAccount.Name = "RepoAccount"
        Me.RepoAccount.AutoHeight = False
        Me.RepoAccount.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.RepoAccount.Buttons.Clear()
        Me.RepoAccount.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() { _
            New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Search), _
            New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        '
        'Grid
        '
        Me.Grid.Name = "Grid"
        Me.Grid.Dock = DockStyle.Fill
        Me.Grid.MainView = Me.View
        Me.Grid.ViewCollection.Add(Me.View)
        Me.Grid.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepoName, Me.RepoAccount})
        '
        'View
        '
        Me.View.Name = "View"
        Me.View.GridControl = Me.Grid
        Me.View.OptionsBehavior.Editable = True
        Me.View.OptionsNavigation.EnterMoveNextColumn = True
        Me.View.OptionsView.ShowGroupPanel = False
        Me.View.OptionsView.ShowIndicator = False
        Me.View.OptionsView.ColumnAutoWidth = True
        Me.View.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.View.OptionsCustomization.AllowGroup = False
        Me.View.RowHeight = 28
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colCategoryName", .FieldName = "CategoryName", .Caption = "التصنيف", .Visible = True, .VisibleIndex = 0, .Width = 200, .MinWidth = 140, .ColumnEdit = Me.RepoName})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colTreeName", .FieldName = "TreeName", .Caption = "الحساب المقابل", .Visible = True, .VisibleIndex = 1, .Width = 280, .MinWidth = 180, .ColumnEdit = Me.RepoAccount})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colCategoryID", .FieldName = "CategoryID", .Visible = False})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colTreeID", .FieldName = "TreeID", .Visible = False})
        Me.View.Columns.Add(New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "colSortOrder", .FieldName = "SortOrder", .Visible = False})
        For Each appearance As DevExpress.Utils.AppearanceObject In {Me.View.Appearance.HeaderPanel, Me.View.Appearance.Row}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
        For Each column As DevExpress.XtraGrid.Columns.GridColumn In Me.View.Columns
            For Each appearance As DevExpress.Utils.AppearanceObject In {column.AppearanceHeader, column.AppearanceCell}
                appearance.Options.UseTextOptions = True
                appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            Next
        Next
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New Padding(4)
        Me.Commands.FlowDirection = FlowDirection.RightToLeft
        Me.Commands.RightToLeft = RightToLeft.No
        Me.Commands.WrapContents = False
        ConfigureCommand(Me.BtnNew, "BtnNew", "تصنيف جديد", "إضافة تصنيف جديد في آخر القائمة", "NewSvg", resources, 112)
        ConfigureCommand(Me.BtnSave, "BtnSave", "حفظ", "حفظ التصنيفات الجديدة والمعدلة", "SaveSvg", resources, 112)
        ConfigureCommand(Me.BtnDelete, "BtnDelete", "حذف", "حذف التصنيف المحدد؛ السطور المؤكَّدة به من قبل لا تتغير", "DeleteSvg", resources, 112)
        Me.Commands.Controls.AddRange(New Control() {Me.BtnNew, Me.BtnSave, _
            Me.BtnDelete})
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "اكتب اسم التصنيف واختر حسابه المقابل ثم «حفظ»."
        '
        'SaveStatus
        '
        Me.SaveStatus.Name = "SaveStatus"
        Me.SaveStatus.Dock = DockStyle.Bottom
        Me.SaveStatus.Height = 28
        Me.SaveStatus.TrackedInputControlNames = "Grid"
        '
        'FrmAccountTxnCategories
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(680, 440)
        Me.MinimumSize = New System.Drawing.Size(560, 360)
        Me.Controls.Add(Me.Grid)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.SaveStatus)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmAccountTxnCategories"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "الحسابات | تصنيفات معاملات الحساب"
        CType(Me.RepoAccount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepoName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.View, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Private Shared Sub ConfigureCommand(ByVal button As DevExpress.XtraEditors.SimpleButton, _
                                        ByVal name As String, ByVal caption As String, _
                                        ByVal hint As String, ByVal iconKey As String, _
                                        ByVal resources As System.ComponentModel.ComponentResourceManager, _
                                        ByVal width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New Size(width, 41)
        button.Margin = New Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(iconKey))))
        button.ImageOptions.SvgImageSize = New Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Grid As DevExpress.XtraGrid.GridControl
    Friend WithEvents View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents RepoName As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents RepoAccount As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents Commands As FlowLayoutPanel
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveStatus As SilaSaveStatusBar
End Class
