<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmUserGuide
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GuideSplit As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents SearchBox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TopicTree As DevExpress.XtraTreeList.TreeList
    Friend WithEvents colTitle As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents GuideBrowser As System.Windows.Forms.WebBrowser
    Friend WithEvents BtnOpen As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAll As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnTour As DevExpress.XtraEditors.SimpleButton
    Private components As System.ComponentModel.IContainer



    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub


    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(FrmUserGuide))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.GuideSplit = New DevExpress.XtraEditors.SplitContainerControl()
        Me.SearchBox = New DevExpress.XtraEditors.TextEdit()
        Me.TopicTree = New DevExpress.XtraTreeList.TreeList()
        Me.colTitle = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        SilaGridAlignment.CenterColumn(Me.colTitle)
        Me.GuideBrowser = New System.Windows.Forms.WebBrowser()
        Me.BtnOpen = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAll = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnTour = New DevExpress.XtraEditors.SimpleButton()
        Dim CommandsPanel As New System.Windows.Forms.FlowLayoutPanel()
        CType(Me.GuideSplit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GuideSplit.Panel1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GuideSplit.Panel2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SearchBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TopicTree, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = 38
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 4, 10, 4)
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Text = "دليل المستخدم"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Text = "ما تحتاجه في عملك اليومي بالخطوات والصور. اختر موضوعًا من القائمة أو اكتب كلمة في" &
    " البحث."
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(8)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        '
        'GuideSplit
        '
        Me.GuideSplit.Name = "GuideSplit"
        Me.GuideSplit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GuideSplit.FixedPanel = DevExpress.XtraEditors.SplitFixedPanel.Panel1
        Me.GuideSplit.SplitterPosition = 300
        Me.GuideSplit.Panel1.MinSize = 230
        Me.GuideSplit.Panel2.MinSize = 420
        Me.GuideSplit.Panel1.Controls.Add(Me.TopicTree)
        Me.GuideSplit.Panel1.Controls.Add(Me.SearchBox)
        Me.GuideSplit.Panel2.Controls.Add(Me.GuideBrowser)
        Me.GuideSplit.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        '
        'SearchBox
        '
        Me.SearchBox.Name = "SearchBox"
        Me.SearchBox.Dock = System.Windows.Forms.DockStyle.Top
        Me.SearchBox.Properties.AutoHeight = False
        Me.SearchBox.Height = 30
        Me.SearchBox.Properties.NullValuePrompt = "ابحث في الدليل: فاتورة، إيصال، صنف…"
        Me.SearchBox.Properties.NullValuePromptShowForEmptyValue = True
        Me.SearchBox.Properties.ShowNullValuePromptWhenFocused = True
        Me.SearchBox.Margin = New System.Windows.Forms.Padding(0)
        '
        'TopicTree
        '
        Me.TopicTree.Name = "TopicTree"
        Me.TopicTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TopicTree.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {Me.colTitle})
        Me.TopicTree.OptionsView.ShowColumns = False
        Me.TopicTree.OptionsView.ShowIndicator = False
        Me.TopicTree.OptionsView.ShowHorzLines = False
        Me.TopicTree.OptionsView.ShowVertLines = False
        Me.TopicTree.OptionsView.ShowButtons = True
        Me.TopicTree.OptionsBehavior.Editable = False
        Me.TopicTree.OptionsBehavior.AllowExpandOnDblClick = True
        Me.TopicTree.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.TopicTree.RowHeight = 30
        Me.TopicTree.TreeLevelWidth = 18
        Me.TopicTree.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        '
        'colTitle
        '
        Me.colTitle.Name = "colTitle"
        Me.colTitle.FieldName = "Title"
        Me.colTitle.Caption = "الموضوع"
        Me.colTitle.Visible = True
        Me.colTitle.VisibleIndex = 0
        Me.colTitle.UnboundType = DevExpress.XtraTreeList.Data.UnboundColumnType.String
        '
        'GuideBrowser
        '
        Me.GuideBrowser.Name = "GuideBrowser"
        Me.GuideBrowser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GuideBrowser.ScriptErrorsSuppressed = True
        Me.GuideBrowser.AllowWebBrowserDrop = False
        Me.GuideBrowser.IsWebBrowserContextMenuEnabled = False
        Me.GuideBrowser.WebBrowserShortcutsEnabled = True
        Me.GuideBrowser.MinimumSize = New System.Drawing.Size(20, 20)
        '
        'CommandsPanel
        '
        CommandsPanel.Name = "Commands"
        CommandsPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        CommandsPanel.Height = 49
        CommandsPanel.Padding = New System.Windows.Forms.Padding(4)
        CommandsPanel.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        CommandsPanel.RightToLeft = System.Windows.Forms.RightToLeft.No
        CommandsPanel.WrapContents = False
        '
        'BtnTour
        '
        ConfigureCommand(Me.BtnTour, "BtnTour", "جولة في الشاشة", "جولة تمر على كل أجزاء الشاشة وأدواتها وتشرح كل ميزة فيها، خطوة بخطوة", "TourSvg", resources)
        Me.BtnTour.Size = New System.Drawing.Size(140, 41)
        Me.BtnTour.Enabled = False
        '
        'BtnOpen
        '
        ConfigureCommand(Me.BtnOpen, "BtnOpen", "فتح الشاشة", "يفتح الشاشة التي يشرحها هذا الموضوع", "OpenSvg", resources)
        '
        'BtnPrint
        '
        ConfigureCommand(Me.BtnPrint, "BtnPrint", "طباعة", "يطبع الموضوع المعروض", "PrintSvg", resources)
        '
        'BtnAll
        '
        ConfigureCommand(Me.BtnAll, "BtnAll", "كل الموضوعات", "للمدير: يعرض كل المواضيع حتى ما لا يظهر لنشاط الشركة", "ListSvg", resources)
        Me.BtnAll.Visible = False
        '
        'CommandsPanel
        '
        CommandsPanel.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnTour, Me.BtnOpen, Me.BtnPrint, Me.BtnAll})
        '
        'FrmUserGuide
        '
        Me.Controls.Add(Me.GuideSplit)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(CommandsPanel)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.KeyPreview = True
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ClientSize = New System.Drawing.Size(1100, 680)
        Me.MinimumSize = New System.Drawing.Size(820, 520)
        Me.Name = "FrmUserGuide"
        Me.Text = "المساعدة | دليل المستخدم"
        CType(Me.TopicTree, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SearchBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GuideSplit.Panel2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GuideSplit.Panel1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GuideSplit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Private Shared Sub ConfigureCommand(ByVal button As DevExpress.XtraEditors.SimpleButton, ByVal name As String, ByVal caption As String, ByVal hint As String, ByVal iconKey As String, ByVal resources As System.ComponentModel.ComponentResourceManager)
        button.Name = name
        button.Text = caption
        button.ToolTip = hint
        button.AccessibleName = caption
        button.Size = New System.Drawing.Size(120, 41)
        button.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Using stream As New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(iconKey)))
            button.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(stream)
        End Using
    End Sub

End Class
