<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSlabSelection
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents SlabsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents SlabsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents SelectAvailable As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ClearSelection As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents InsertSelected As DevExpress.XtraEditors.SimpleButton
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(FrmSlabSelection))
        Dim HintLabel As DevExpress.XtraEditors.LabelControl = New DevExpress.XtraEditors.LabelControl()
        Dim ButtonPanel As FlowLayoutPanel = New FlowLayoutPanel()
        SlabsGrid = New DevExpress.XtraGrid.GridControl()
        SlabsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        SelectAvailable = New DevExpress.XtraEditors.SimpleButton()
        ClearSelection = New DevExpress.XtraEditors.SimpleButton()
        InsertSelected = New DevExpress.XtraEditors.SimpleButton()
        CType(SlabsGrid, ComponentModel.ISupportInitialize).BeginInit()
        CType(SlabsView, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        '
        'HintLabel
        '
        HintLabel.Text = "اختر الألواح التي تريد إدراجها — الألواح المباعة تظهر بالأزرق"
        HintLabel.Dock = DockStyle.Top
        HintLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        HintLabel.Height = 44
        HintLabel.Padding = New Padding(12)
        '
        'ButtonPanel
        '
        ButtonPanel.Dock = DockStyle.Bottom
        ButtonPanel.Height = 53
        ButtonPanel.Padding = New Padding(6)
        ButtonPanel.FlowDirection = FlowDirection.RightToLeft
        ButtonPanel.Controls.AddRange(New Control() {InsertSelected, SelectAvailable, ClearSelection})
        '
        'Action buttons
        '
        Dim actionButtons As DevExpress.XtraEditors.SimpleButton() = {InsertSelected, SelectAvailable, ClearSelection}
        Dim actionLabels As String() = {"إدراج المحدد", "تحديد المتاح", "إلغاء التحديد"}
        For i As Integer = 0 To actionButtons.Length - 1
            actionButtons(i).Text = actionLabels(i)
            actionButtons(i).Size = New System.Drawing.Size(155, 41)
            actionButtons(i).ImageOptions.SvgImage = CType(resources.GetObject("Command" & i.ToString()), DevExpress.Utils.Svg.SvgImage)
            actionButtons(i).ImageOptions.SvgImageSize = New Size(20, 20)
        Next
        '
        'SlabsGrid
        '
        SlabsGrid.Dock = DockStyle.Fill
        SlabsGrid.MainView = SlabsView
        SlabsGrid.ViewCollection.Add(SlabsView)
        SlabsView.OptionsBehavior.Editable = False
        SlabsView.OptionsView.ShowGroupPanel = False
        SlabsView.OptionsFind.AlwaysVisible = True
        SlabsView.OptionsFind.FindNullPrompt = "ابحث بكود اللوح أو الحزمة..."
        SlabsView.OptionsFind.ShowFindButton = False
        SlabsView.OptionsSelection.MultiSelect = True
        SlabsView.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CheckBoxRowSelect
        '
        'Columns
        '
        Dim columnFields As String() = {"ItemBarcode", "Alhozma", "Altol", "Alard", "Alertefa", "SlabSaleStatus"}
        Dim columnHeaders As String() = {"كود اللوح", "الحزمة", "الطول", "العرض", "السماكة", "الحالة"}
        For c As Integer = 0 To columnFields.Length - 1
            Dim col As DevExpress.XtraGrid.Columns.GridColumn = SlabsView.Columns.AddVisible(columnFields(c), columnHeaders(c))
            col.MinWidth = If(c < 2, 140, 90)
            col.Width = col.MinWidth
            col.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            col.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            If c = 5 Then col.UnboundDataType = GetType(String)
        Next
        '
        'Code column editor
        '
        Dim slabCodeEdit As New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        slabCodeEdit.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.None
        slabCodeEdit.Appearance.Options.UseTextOptions = True
        SlabsGrid.RepositoryItems.Add(slabCodeEdit)
        SlabsView.Columns("ItemBarcode").ColumnEdit = slabCodeEdit
        '
        'FrmSlabSelection
        '
        AutoScaleDimensions = New SizeF(7.0!, 15.0!)
        AutoScaleMode = AutoScaleMode.Font
        Font = New Font("Segoe UI", 9.0!)
        ClientSize = New Size(1100, 680)
        MinimumSize = New Size(900, 520)
        RightToLeft = RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = FormStartPosition.CenterParent
        Text = "اختيار ألواح الحزمة"

        Controls.Add(SlabsGrid)
        Controls.Add(HintLabel)
        Controls.Add(ButtonPanel)
        CType(SlabsView, ComponentModel.ISupportInitialize).EndInit()
        CType(SlabsGrid, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)

    End Sub

End Class
