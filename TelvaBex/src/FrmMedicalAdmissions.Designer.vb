<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmMedicalAdmissions
    Inherits DevExpress.XtraEditors.XtraForm

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(FrmMedicalAdmissions))
        HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Filters = New System.Windows.Forms.TableLayoutPanel()
        SearchLabel = New DevExpress.XtraEditors.LabelControl()
        SearchText = New DevExpress.XtraEditors.TextEdit()
        Commands = New System.Windows.Forms.TableLayoutPanel()
        StatusLabel = New DevExpress.XtraEditors.LabelControl()
        BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        BtnFirst = New DevExpress.XtraEditors.SimpleButton()
        BtnOlder = New DevExpress.XtraEditors.SimpleButton()
        BtnOpen = New DevExpress.XtraEditors.SimpleButton()
        AdmissionsGrid = New DevExpress.XtraGrid.GridControl()
        AdmissionsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        colAdmissionsIDNumber = New DevExpress.XtraGrid.Columns.GridColumn()
        colAdmissionsDate = New DevExpress.XtraGrid.Columns.GridColumn()
        colAdmissionsPatient = New DevExpress.XtraGrid.Columns.GridColumn()
        colAdmissionsTitle = New DevExpress.XtraGrid.Columns.GridColumn()
        colAdmissionsRoomNo = New DevExpress.XtraGrid.Columns.GridColumn()
        colAdmissionsBedNo = New DevExpress.XtraGrid.Columns.GridColumn()
        colAdmissionsClinic = New DevExpress.XtraGrid.Columns.GridColumn()
        colAdmissionsDoctor = New DevExpress.XtraGrid.Columns.GridColumn()
        SuspendLayout()
        Filters.SuspendLayout()
        Commands.SuspendLayout()
        CType(SearchText.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(AdmissionsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(AdmissionsView, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'HeaderLabel
        '
        HeaderLabel.Name = "HeaderLabel"
        HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        HeaderLabel.Height = 34
        HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        HeaderLabel.Appearance.Options.UseFont = True
        HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        HeaderLabel.Appearance.Options.UseTextOptions = True
        HeaderLabel.Text = "ملفات الدخول المفتوحة"
        '
        'DescriptionLabel
        '
        DescriptionLabel.Name = "DescriptionLabel"
        DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        DescriptionLabel.Height = 26
        DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        DescriptionLabel.Appearance.Options.UseTextOptions = True
        DescriptionLabel.Text = "اختر ملف الدخول ثم «فتح» أو Enter؛ الأحدث أولًا."
        '
        'Filters
        '
        Filters.Name = "Filters"
        Filters.Dock = System.Windows.Forms.DockStyle.Top
        Filters.Height = 42
        Filters.Padding = New System.Windows.Forms.Padding(8, 4, 8, 4)
        Filters.ColumnCount = 2
        Filters.RowCount = 1
        Filters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Filters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Filters.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'SearchLabel
        '
        SearchLabel.Name = "SearchLabel"
        SearchLabel.Dock = System.Windows.Forms.DockStyle.Fill
        SearchLabel.Margin = New System.Windows.Forms.Padding(3)
        SearchLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        SearchLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        SearchLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        SearchLabel.Appearance.Options.UseTextOptions = True
        SearchLabel.Text = "بحث :"
        '
        'SearchText
        '
        SearchText.Name = "SearchText"
        SearchText.Dock = System.Windows.Forms.DockStyle.Fill
        SearchText.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        SearchText.Properties.AutoHeight = False
        SearchText.Properties.MaxLength = 200
        SearchText.Properties.NullValuePrompt = "المريض أو الغرفة أو القسم أو رقم الدخول"
        SearchText.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        SearchText.Properties.Appearance.Options.UseTextOptions = True
        SearchText.TabIndex = 0
        Filters.Controls.Add(SearchLabel, 0, 0)
        Filters.Controls.Add(SearchText, 1, 0)
        '
        'AdmissionsGrid
        '
        AdmissionsGrid.Name = "AdmissionsGrid"
        AdmissionsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        AdmissionsGrid.MainView = AdmissionsView
        AdmissionsGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {AdmissionsView})
        '
        'AdmissionsView
        '
        AdmissionsView.Name = "AdmissionsView"
        AdmissionsView.GridControl = AdmissionsGrid
        AdmissionsView.OptionsBehavior.Editable = False
        AdmissionsView.OptionsBehavior.ReadOnly = True
        AdmissionsView.OptionsBehavior.AutoPopulateColumns = False
        AdmissionsView.OptionsView.ShowGroupPanel = False
        AdmissionsView.OptionsView.ShowIndicator = False
        AdmissionsView.OptionsView.ColumnAutoWidth = True
        AdmissionsView.OptionsSelection.EnableAppearanceFocusedCell = False
        AdmissionsView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        AdmissionsView.RowHeight = 30
        For Each appearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {AdmissionsView.Appearance.HeaderPanel, AdmissionsView.Appearance.Row}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
        AdmissionsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {colAdmissionsIDNumber, colAdmissionsDate, colAdmissionsPatient, colAdmissionsTitle, colAdmissionsRoomNo, colAdmissionsBedNo, colAdmissionsClinic, colAdmissionsDoctor})
        ConfigureColumn(colAdmissionsIDNumber, "colAdmissionsIDNumber", "IDNumber", "رقم الدخول", 0, 90)
        ConfigureColumn(colAdmissionsDate, "colAdmissionsDate", "Date", "الدخول", 1, 100)
        colAdmissionsDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        colAdmissionsDate.DisplayFormat.FormatString = "yyyy-MM-dd"
        ConfigureColumn(colAdmissionsPatient, "colAdmissionsPatient", "Patient", "المريض", 2, 190)
        ConfigureColumn(colAdmissionsTitle, "colAdmissionsTitle", "Title", "الغرفة", 3, 150)
        ConfigureColumn(colAdmissionsRoomNo, "colAdmissionsRoomNo", "RoomNo", "رقم الغرفة", 4, 90)
        ConfigureColumn(colAdmissionsBedNo, "colAdmissionsBedNo", "BedNo", "السرير", 5, 80)
        ConfigureColumn(colAdmissionsClinic, "colAdmissionsClinic", "Clinic", "القسم", 6, 130)
        ConfigureColumn(colAdmissionsDoctor, "colAdmissionsDoctor", "Doctor", "الطبيب", 7, 150)
        '
        'StatusLabel
        '
        StatusLabel.Name = "StatusLabel"
        StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        StatusLabel.Height = 32
        StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        StatusLabel.Appearance.Options.UseTextOptions = True
        StatusLabel.Text = "جارٍ التحميل..."
        '
        'Buttons
        '
        ConfigureCommand(BtnOpen, "BtnOpen", "فتح", "فتح ملف الدخول المحدد (Enter)", "OpenSvg", resources)
        BtnOpen.Enabled = False
        ConfigureCommand(BtnFirst, "BtnFirst", "الأحدث", "الرجوع إلى أحدث ملفات الدخول", "FirstSvg", resources)
        ConfigureCommand(BtnOlder, "BtnOlder", "الأقدم", "ملفات الدخول الأقدم", "OlderSvg", resources)
        BtnOlder.Enabled = False
        ConfigureCommand(BtnRefresh, "BtnRefresh", "تحديث", "تحديث القائمة", "RefreshSvg", resources)
        '
        'Commands
        '
        Commands.Name = "Commands"
        Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Commands.Height = 49
        Commands.Padding = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Commands.ColumnCount = 5
        Commands.RowCount = 1
        For i As Integer = 0 To 3
            Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Next
        Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Commands.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Commands.Controls.Add(BtnOpen, 0, 0)
        Commands.Controls.Add(BtnFirst, 1, 0)
        Commands.Controls.Add(BtnOlder, 2, 0)
        Commands.Controls.Add(BtnRefresh, 3, 0)
        '
        'FrmMedicalAdmissions
        '
        Controls.Add(AdmissionsGrid)
        Controls.Add(StatusLabel)
        Controls.Add(Commands)
        Controls.Add(Filters)
        Controls.Add(DescriptionLabel)
        Controls.Add(HeaderLabel)
        Font = New System.Drawing.Font("Segoe UI", 9.0!)
        AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        ClientSize = New System.Drawing.Size(1100, 650)
        MinimumSize = New System.Drawing.Size(760, 440)
        Icon = My.Resources.OS_ico
        Name = "FrmMedicalAdmissions"
        RightToLeft = System.Windows.Forms.RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        ShowInTaskbar = False
        Text = "المستشفى | ملفات الدخول المفتوحة"
        CType(AdmissionsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(AdmissionsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(SearchText.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Filters.ResumeLayout(False)
        Commands.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Filters As TableLayoutPanel
    Friend WithEvents SearchLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SearchText As DevExpress.XtraEditors.TextEdit
    Friend WithEvents Commands As TableLayoutPanel
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnFirst As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOlder As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOpen As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents AdmissionsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents AdmissionsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colAdmissionsIDNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAdmissionsDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAdmissionsPatient As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAdmissionsTitle As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAdmissionsRoomNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAdmissionsBedNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAdmissionsClinic As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAdmissionsDoctor As DevExpress.XtraGrid.Columns.GridColumn
End Class
