<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UcMedicalServiceInbox
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As Global.System.ComponentModel.ComponentResourceManager = New Global.System.ComponentModel.ComponentResourceManager(GetType(UcMedicalServiceInbox))
        Me.FilterPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.SearchLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SearchText = New DevExpress.XtraEditors.TextEdit()
        Me.StatusFilterLabel = New DevExpress.XtraEditors.LabelControl()
        Me.StatusFilter = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.FromDateLabel = New DevExpress.XtraEditors.LabelControl()
        Me.FromDate = New DevExpress.XtraEditors.DateEdit()
        Me.ToDateLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ToDate = New DevExpress.XtraEditors.DateEdit()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnOpen = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnMore = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSchemaDetails = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.InboxGrid = New DevExpress.XtraGrid.GridControl()
        Me.InboxView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colService = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colPatient = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colClinic = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDoctor = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SuspendLayout()
        CType(Me.InboxGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InboxView, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'FilterPanel
        '
        Me.FilterPanel.Name = "FilterPanel"
        Me.FilterPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.FilterPanel.Height = 42
        Me.FilterPanel.Padding = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.FilterPanel.ColumnCount = 8
        Me.FilterPanel.RowCount = 1
        ' Labels compact widths; editor columns share remaining space.
        For columnIndex As Integer = 0 To 3
            Me.FilterPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0F))
            Me.FilterPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0F))
        Next
        Me.FilterPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0F))
        ConfigureLabel(Me.SearchLabel, "SearchLabel", "بحث :")
        ConfigureEditor(Me.SearchText, "SearchText")
        Me.SearchText.Properties.MaxLength = 200
        Me.SearchText.Properties.NullValuePrompt = resources.GetString("Search")
        ConfigureLabel(Me.StatusFilterLabel, "StatusFilterLabel", "الحالة :")
        ConfigureEditor(Me.StatusFilter, "StatusFilter")
        Me.StatusFilter.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.StatusFilter.Properties.Items.AddRange(New Object() {resources.GetString("Pending"), resources.GetString("InProgress"), resources.GetString("Completed"), resources.GetString("Cancelled"), resources.GetString("All")})
        Me.StatusFilter.SelectedIndex = 0
        ConfigureLabel(Me.FromDateLabel, "FromDateLabel", "من تاريخ :")
        ConfigureEditor(Me.FromDate, "FromDate")
        Me.FromDate.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.FromDate.Properties.NullValuePrompt = resources.GetString("DateFrom")
        Me.FromDate.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.FromDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.FromDate.Properties.Buttons.Clear()
        Me.FromDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.FromDate.Properties.CalendarTimeProperties.Buttons.Clear()
        Me.FromDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FromDate.EditValue = Nothing
        ConfigureLabel(Me.ToDateLabel, "ToDateLabel", "إلى تاريخ :")
        ConfigureEditor(Me.ToDate, "ToDate")
        Me.ToDate.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.ToDate.Properties.NullValuePrompt = resources.GetString("DateTo")
        Me.ToDate.Properties.Mask.EditMask = "yyyy-MM-dd"
        Me.ToDate.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.ToDate.Properties.Buttons.Clear()
        Me.ToDate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Clear)})
        Me.ToDate.Properties.CalendarTimeProperties.Buttons.Clear()
        Me.ToDate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ToDate.EditValue = Nothing
        Me.FilterPanel.Controls.Add(Me.SearchLabel, 0, 0)
        Me.FilterPanel.Controls.Add(Me.SearchText, 1, 0)
        Me.FilterPanel.Controls.Add(Me.StatusFilterLabel, 2, 0)
        Me.FilterPanel.Controls.Add(Me.StatusFilter, 3, 0)
        Me.FilterPanel.Controls.Add(Me.FromDateLabel, 4, 0)
        Me.FilterPanel.Controls.Add(Me.FromDate, 5, 0)
        Me.FilterPanel.Controls.Add(Me.ToDateLabel, 6, 0)
        Me.FilterPanel.Controls.Add(Me.ToDate, 7, 0)
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.Commands.WrapContents = False
        ConfigureCommand(Me.BtnOpen, "BtnOpen", "فتح", resources.GetString("Open"), "OpenSvg", resources)
        ConfigureCommand(Me.BtnMore, "BtnMore", "الأقدم", resources.GetString("More"), "OlderSvg", resources)
        ConfigureCommand(Me.BtnRefresh, "BtnRefresh", "تحديث", resources.GetString("Refresh"), "RefreshSvg", resources)
        ConfigureCommand(Me.BtnSchemaDetails, "BtnSchemaDetails", "التفاصيل", resources.GetString("SchemaDetails"), "DetailsSvg", resources)
        Me.BtnSchemaDetails.Visible = False
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnOpen, Me.BtnMore, Me.BtnRefresh, Me.BtnSchemaDetails})
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 30
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(8, 2, 8, 2)
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = resources.GetString("NotLoaded")
        '
        'InboxGrid
        '
        Me.InboxGrid.Name = "InboxGrid"
        Me.InboxGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InboxGrid.MainView = Me.InboxView
        Me.InboxGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.InboxView})
        '
        'InboxView
        '
        Me.InboxView.Name = "InboxView"
        Me.InboxView.GridControl = Me.InboxGrid
        Me.InboxView.OptionsBehavior.Editable = False
        Me.InboxView.OptionsView.ShowGroupPanel = False
        Me.InboxView.OptionsView.ShowIndicator = False
        Me.InboxView.OptionsView.ColumnAutoWidth = True
        Me.InboxView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.InboxView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        Me.InboxView.RowHeight = 32
        For Each appearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {Me.InboxView.Appearance.HeaderPanel, Me.InboxView.Appearance.Row}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
        Me.InboxView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colService, Me.colPatient, Me.colClinic, Me.colDoctor, Me.colDate, Me.colStatus})
        ConfigureColumn(Me.colService, "colService", "ItemName", resources.GetString("Service"), 0, 250)
        ConfigureColumn(Me.colPatient, "colPatient", "SickName", resources.GetString("Patient"), 1, 160)
        ConfigureColumn(Me.colClinic, "colClinic", "EiadaName", resources.GetString("Clinic"), 2, 130)
        ConfigureColumn(Me.colDoctor, "colDoctor", "DocName", resources.GetString("Doctor"), 3, 130)
        ConfigureColumn(Me.colDate, "colDate", "RequestedDate", resources.GetString("Date"), 4, 110)
        ConfigureColumn(Me.colStatus, "colStatus", "Status", resources.GetString("Status"), 5, 100)
        Me.colDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colDate.DisplayFormat.FormatString = "yyyy-MM-dd"
        '
        'UcMedicalServiceInbox
        '
        Me.Controls.Add(Me.InboxGrid)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.FilterPanel)
        CType(Me.InboxView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InboxGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Name = "UcMedicalServiceInbox"
        Me.Size = New System.Drawing.Size(980, 640)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents FilterPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SearchLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SearchText As DevExpress.XtraEditors.TextEdit
    Friend WithEvents StatusFilterLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StatusFilter As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents FromDateLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FromDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents ToDateLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ToDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSchemaDetails As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnMore As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOpen As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents InboxGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents InboxView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colService As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colPatient As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colClinic As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDoctor As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colStatus As DevExpress.XtraGrid.Columns.GridColumn

End Class
