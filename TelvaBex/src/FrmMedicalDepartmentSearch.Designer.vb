<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMedicalDepartmentSearch
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMedicalDepartmentSearch))
        Dim resources2 As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMain))
        Me.components = New System.ComponentModel.Container()
        Me.NodeImages = New DevExpress.Utils.SvgImageCollection(Me.components)
        Me.SearchPanel = New System.Windows.Forms.Panel()
        Me.SearchText = New DevExpress.XtraEditors.SearchControl()
        Me.DepartmentTree = New DevExpress.XtraTreeList.TreeList()
        Me.colDepartmentName = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.Footer = New System.Windows.Forms.TableLayoutPanel()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.BtnSelect = New DevExpress.XtraEditors.SimpleButton()
        Me.SearchPanel.SuspendLayout()
        CType(Me.NodeImages, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SearchText.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DepartmentTree, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Footer.SuspendLayout()
        Me.SuspendLayout()
        '
        'SearchPanel
        '
        Me.SearchPanel.Name = "SearchPanel"
        Me.SearchPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.SearchPanel.Height = 54
        Me.SearchPanel.Padding = New System.Windows.Forms.Padding(8)
        Me.SearchPanel.Controls.Add(Me.SearchText)
        '
        'SearchText
        '
        Me.SearchText.Name = "SearchText"
        Me.SearchText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchText.Properties.AutoHeight = False
        Me.SearchText.Properties.MaxLength = 200
        Me.SearchText.Properties.NullValuePrompt = resources.GetString("SearchPrompt")
        Me.SearchText.Properties.ShowClearButton = True
        Me.SearchText.TabIndex = 0
        '
        'DepartmentTree
        '
        Me.DepartmentTree.Name = "DepartmentTree"
        Me.NodeImages.ImageSize = New System.Drawing.Size(16, 16)
        Me.NodeImages.Add("departmentTypes", DevExpress.Images.ImageResourceCache.Default.GetSvgImage("svgimages/icon%20builder/actions_folderclose.svg"))
        Me.NodeImages.Add("departments", CType(resources2.GetObject("BarHospitalEiada.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage))
        Me.DepartmentTree.StateImageList = Me.NodeImages
        Me.DepartmentTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DepartmentTree.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {Me.colDepartmentName})
        Me.DepartmentTree.OptionsBehavior.Editable = False
        Me.DepartmentTree.OptionsBehavior.ReadOnly = True
        Me.DepartmentTree.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.DepartmentTree.OptionsView.AutoWidth = True
        Me.DepartmentTree.OptionsView.ShowColumns = False
        Me.DepartmentTree.OptionsView.ShowIndicator = False
        Me.DepartmentTree.OptionsView.ShowHorzLines = False
        Me.DepartmentTree.OptionsView.ShowVertLines = False
        Me.DepartmentTree.RowHeight = 32
        Me.DepartmentTree.TabIndex = 1
        '
        'colDepartmentName
        '
        Me.colDepartmentName.Name = "colDepartmentName"
        Me.colDepartmentName.FieldName = "DisplayName"
        Me.colDepartmentName.Caption = resources.GetString("DepartmentName")
        Me.colDepartmentName.AppearanceCell.Options.UseTextOptions = True
        Me.colDepartmentName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDepartmentName.AppearanceHeader.Options.UseTextOptions = True
        Me.colDepartmentName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDepartmentName.OptionsColumn.AllowEdit = False
        Me.colDepartmentName.OptionsColumn.ShowInCustomizationForm = False
        Me.colDepartmentName.Visible = True
        Me.colDepartmentName.VisibleIndex = 0
        '
        'Footer
        '
        Me.Footer.Name = "Footer"
        Me.Footer.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Footer.Height = 53
        Me.Footer.Padding = New System.Windows.Forms.Padding(6)
        Me.Footer.ColumnCount = 2
        Me.Footer.RowCount = 1
        Me.Footer.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Footer.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 57.0!))
        Me.Footer.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Footer.Controls.Add(Me.StatusLabel, 0, 0)
        Me.Footer.Controls.Add(Me.BtnSelect, 1, 0)
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'BtnSelect
        '
        Me.BtnSelect.Name = "BtnSelect"
        Me.BtnSelect.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.BtnSelect.Size = New System.Drawing.Size(51, 41)
        Me.BtnSelect.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.BtnSelect.Text = ""
        Me.BtnSelect.Enabled = False
        Me.BtnSelect.ToolTip = resources.GetString("SelectDepartment")
        Me.BtnSelect.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("SelectSvg"))))
        Me.BtnSelect.ImageOptions.SvgImageSize = New System.Drawing.Size(22, 22)
        Me.BtnSelect.ImageOptions.Location = CType(2, DevExpress.XtraEditors.ImageLocation)
        Me.BtnSelect.TabIndex = 0
        '
        'FrmMedicalDepartmentSearch
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(620, 560)
        Me.MinimumSize = New System.Drawing.Size(440, 360)
        Me.Controls.Add(Me.DepartmentTree)
        Me.Controls.Add(Me.SearchPanel)
        Me.Controls.Add(Me.Footer)
        Me.KeyPreview = True
        Me.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.Icon = My.Resources.Resources.OS_ico
        Me.Name = "FrmMedicalDepartmentSearch"
        Me.Text = resources.GetString("Title")
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ShowInTaskbar = False
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.SearchPanel.ResumeLayout(False)
        CType(Me.NodeImages, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SearchText.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DepartmentTree, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Footer.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents SearchPanel As Panel
    Friend WithEvents NodeImages As DevExpress.Utils.SvgImageCollection
    Friend WithEvents SearchText As DevExpress.XtraEditors.SearchControl
    Friend WithEvents DepartmentTree As DevExpress.XtraTreeList.TreeList
    Friend WithEvents colDepartmentName As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents Footer As TableLayoutPanel
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnSelect As DevExpress.XtraEditors.SimpleButton
End Class
