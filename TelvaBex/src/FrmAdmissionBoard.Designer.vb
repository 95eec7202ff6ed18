Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTab
Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmAdmissionBoard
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmAdmissionBoard))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.FilterBar = New System.Windows.Forms.FlowLayoutPanel()
        Me.SearchText = New DevExpress.XtraEditors.ButtonEdit()
        Me.SummaryLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DepartmentsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.DepartmentsGrid = New DevExpress.XtraGrid.GridControl()
        Me.DepartmentsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.D_Name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.D_Patients = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Tabs = New DevExpress.XtraTab.XtraTabControl()
        Me.TabAdmissions = New DevExpress.XtraTab.XtraTabPage()
        Me.TabRooms = New DevExpress.XtraTab.XtraTabPage()
        Me.AdmissionsGrid = New DevExpress.XtraGrid.GridControl()
        Me.AdmissionsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.A_Sick = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.A_Barcode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.A_Department = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.A_Doctor = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.A_Room = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.A_Bed = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.A_Enter = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.A_Days = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.A_Overdue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.A_EnterNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RoomsGrid = New DevExpress.XtraGrid.GridControl()
        Me.RoomsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.R_Name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.R_No = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.R_Floor = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.R_Beds = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.R_Occupied = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.R_Free = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.R_Patients = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.PatientsMemo = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnNewAdmission = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOpenFile = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnMoveBed = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDischarge = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNursing = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDoctorFollowUp = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SearchDelay = New System.Windows.Forms.Timer(Me.components)
        CType(Me.SearchText.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DepartmentsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DepartmentsGroup.SuspendLayout()
        CType(Me.DepartmentsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DepartmentsView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Tabs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tabs.SuspendLayout()
        Me.TabAdmissions.SuspendLayout()
        Me.TabRooms.SuspendLayout()
        CType(Me.AdmissionsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AdmissionsView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RoomsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RoomsView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PatientsMemo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.FilterBar.SuspendLayout()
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
        Me.HeaderLabel.Text = "لوحة الإيواء"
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
        Me.DescriptionLabel.Text = "المرضى المقيمون الآن حسب القسم، والغرف وأسرّتها الشاغرة؛ نقرتان على المريض تفتح" & _
    "ان ملف دخوله."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'FilterBar
        '
        Me.FilterBar.Name = "FilterBar"
        Me.FilterBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.FilterBar.Height = 42
        Me.FilterBar.Padding = New System.Windows.Forms.Padding(2, 4, 2, 2)
        Me.FilterBar.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.FilterBar.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FilterBar.WrapContents = False
        '
        'SearchText
        '
        Me.SearchText.Name = "SearchText"
        Me.SearchText.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.SearchText.Size = New System.Drawing.Size(300, 30)
        Me.SearchText.Margin = New System.Windows.Forms.Padding(4, 2, 8, 2)
        Me.SearchText.Properties.AutoHeight = False
        Me.SearchText.Properties.NullValuePrompt = "بحث بالمريض أو رقم الملف أو الغرفة أو السرير"
        Me.SearchText.Properties.Buttons.Clear()
        Me.SearchText.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph))
        Me.SearchText.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete))
        '
        'SummaryLabel
        '
        Me.SummaryLabel.Name = "SummaryLabel"
        Me.SummaryLabel.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.SummaryLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.SummaryLabel.Size = New System.Drawing.Size(520, 30)
        Me.SummaryLabel.Margin = New System.Windows.Forms.Padding(12, 2, 4, 2)
        Me.SummaryLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.SummaryLabel.Appearance.Options.UseFont = True
        Me.SummaryLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.SummaryLabel.Appearance.Options.UseTextOptions = True
        Me.FilterBar.Controls.AddRange(New System.Windows.Forms.Control() {Me.SearchText, Me.SummaryLabel})
        '
        'DepartmentsGroup
        '
        ConfigureGroup(Me.DepartmentsGroup, "DepartmentsGroup", "الأقسام")
        Me.DepartmentsGroup.Dock = System.Windows.Forms.DockStyle.Right
        Me.DepartmentsGroup.Width = 230
        '
        'DepartmentsGrid
        '
        ConfigureGrid(Me.DepartmentsGrid, Me.DepartmentsView, "DepartmentsGrid", "DepartmentsView")
        '
        'DepartmentsView
        '
        'D_Name
        '
        ConfigureColumn(Me.D_Name, "D_Name", "EiadaName", "القسم", 0, 150)
        'D_Patients
        '
        ConfigureColumn(Me.D_Patients, "D_Patients", "Patients", "المقيمون", 1, 60)
        Me.DepartmentsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.D_Name, Me.D_Patients})
        Me.DepartmentsGroup.Controls.Add(Me.DepartmentsGrid)
        '
        'Tabs
        '
        Me.Tabs.Name = "Tabs"
        Me.Tabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Tabs.Margin = New System.Windows.Forms.Padding(0)
        Me.Tabs.AppearancePage.Header.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.Tabs.AppearancePage.Header.Options.UseFont = True
        Me.Tabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.TabAdmissions, Me.TabRooms})
        Me.Tabs.SelectedTabPage = Me.TabAdmissions
        '
        'TabAdmissions
        '
        ConfigureTab(Me.TabAdmissions, "TabAdmissions", "المرضى المقيمون", "TabAdmissionsSvg", resources)
        '
        'TabRooms
        '
        ConfigureTab(Me.TabRooms, "TabRooms", "الغرف والأسرّة", "TabRoomsSvg", resources)
        '
        'AdmissionsGrid
        '
        ConfigureGrid(Me.AdmissionsGrid, Me.AdmissionsView, "AdmissionsGrid", "AdmissionsView")
        '
        'AdmissionsView
        '
        'A_Sick
        '
        ConfigureColumn(Me.A_Sick, "A_Sick", "SickName", "المريض", 0, 200)
        'A_Barcode
        '
        ConfigureColumn(Me.A_Barcode, "A_Barcode", "SickBarcode", "رقم الملف", 1, 85)
        'A_Department
        '
        ConfigureColumn(Me.A_Department, "A_Department", "EiadaName", "القسم", 2, 130)
        'A_Doctor
        '
        ConfigureColumn(Me.A_Doctor, "A_Doctor", "DocName", "الطبيب", 3, 150)
        'A_Room
        '
        ConfigureColumn(Me.A_Room, "A_Room", "RoomName", "الغرفة", 4, 110)
        'A_Bed
        '
        ConfigureColumn(Me.A_Bed, "A_Bed", "BedNo", "السرير", 5, 75)
        'A_Enter
        '
        ConfigureColumn(Me.A_Enter, "A_Enter", "EnterAt", "الدخول", 6, 120)
        Me.A_Enter.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.A_Enter.DisplayFormat.FormatString = "yyyy-MM-dd  HH:mm"
        'A_Days
        '
        ConfigureColumn(Me.A_Days, "A_Days", "StayDays", "الأيام", 7, 55)
        'A_Overdue
        '
        ConfigureColumn(Me.A_Overdue, "A_Overdue", "Overdue", "جرعات متأخرة", 8, 85)
        'A_EnterNo
        '
        ConfigureColumn(Me.A_EnterNo, "A_EnterNo", "EnterNo", "رقم الدخول", 9, 75)
        Me.AdmissionsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.A_Sick, Me.A_Barcode, Me.A_Department, Me.A_Doctor, Me.A_Room, Me.A_Bed, Me.A_Enter, Me.A_Days, Me.A_Overdue, Me.A_EnterNo})
        Me.TabAdmissions.Controls.Add(Me.AdmissionsGrid)
        '
        'RoomsGrid
        '
        ConfigureGrid(Me.RoomsGrid, Me.RoomsView, "RoomsGrid", "RoomsView")
        Me.RoomsGrid.RepositoryItems.Add(Me.PatientsMemo)
        '
        'PatientsMemo
        '
        Me.PatientsMemo.Name = "PatientsMemo"
        '
        'RoomsView
        '
        Me.RoomsView.OptionsView.RowAutoHeight = True
        'R_Name
        '
        ConfigureColumn(Me.R_Name, "R_Name", "RoomName", "الغرفة", 0, 140)
        'R_No
        '
        ConfigureColumn(Me.R_No, "R_No", "RoomNo", "الرقم", 1, 60)
        'R_Floor
        '
        ConfigureColumn(Me.R_Floor, "R_Floor", "RoomFloor", "الطابق", 2, 60)
        'R_Beds
        '
        ConfigureColumn(Me.R_Beds, "R_Beds", "Beds", "الأسرّة", 3, 55)
        'R_Occupied
        '
        ConfigureColumn(Me.R_Occupied, "R_Occupied", "Occupied", "مشغول", 4, 55)
        'R_Free
        '
        ConfigureColumn(Me.R_Free, "R_Free", "FreeBeds", "شاغر", 5, 55)
        'R_Patients
        '
        ConfigureColumn(Me.R_Patients, "R_Patients", "Patients", "المرضى (السرير : المريض)", 6, 320)
        Me.R_Patients.ColumnEdit = Me.PatientsMemo
        Me.R_Patients.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.RoomsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.R_Name, Me.R_No, Me.R_Floor, Me.R_Beds, Me.R_Occupied, Me.R_Free, Me.R_Patients})
        Me.TabRooms.Controls.Add(Me.RoomsGrid)
        Me.Body.Controls.Add(Me.Tabs)
        Me.Body.Controls.Add(Me.DepartmentsGroup)
        Me.Body.Controls.Add(Me.FilterBar)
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
        'BtnNewAdmission
        '
        ConfigureCommand(Me.BtnNewAdmission, "BtnNewAdmission", "دخول جديد", "فتح ملف دخول جديد (F1)", "NewSvg", resources, 125)
        '
        'BtnOpenFile
        '
        ConfigureCommand(Me.BtnOpenFile, "BtnOpenFile", "فتح الملف", "فتح ملف دخول المريض المحدد: الخدمات والعمليات والإيصالات (Enter)", "OpenSvg", resources, 125)
        '
        'BtnDoctorFollowUp
        '
        ConfigureCommand(Me.BtnDoctorFollowUp, "BtnDoctorFollowUp", "متابعة الطبيب", "فتح متابعة المريض المحدد في «عيادتي» للكتابة والوصفة (F9)", "FollowUpSvg", resources, 125)
        '
        'BtnMoveBed
        '
        ConfigureCommand(Me.BtnMoveBed, "BtnMoveBed", "نقل سرير", "نقل المريض المحدد إلى سرير شاغر في غرفة أخرى أو الغرفة نفسها", "MoveSvg", resources, 125)
        '
        'BtnDischarge
        '
        ConfigureCommand(Me.BtnDischarge, "BtnDischarge", "إثبات الخروج", "إثبات خروج المريض المحدد ثم فاتورة الإيواء (F6)", "DischargeSvg", resources, 125)
        '
        'BtnNursing
        '
        ConfigureCommand(Me.BtnNursing, "BtnNursing", "محطة التمريض", "جرعات المريض المحدد وقسمه", "NursingSvg", resources, 125)
        '
        'BtnPrint
        '
        ConfigureCommand(Me.BtnPrint, "BtnPrint", "طباعة", "معاينة وطباعة القائمة المعروضة (F12)", "PrintSvg", resources, 125)
        '
        'BtnRefresh
        '
        ConfigureCommand(Me.BtnRefresh, "BtnRefresh", "تحديث", "تحديث الأقسام والمرضى والغرف (F5)", "RefreshSvg", resources, 125)
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnNewAdmission, Me.BtnOpenFile, Me.BtnDoctorFollowUp, Me.BtnMoveBed, Me.BtnDischarge, Me.BtnNursing, Me.BtnPrint, Me.BtnRefresh})
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 30
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = ""
        '
        'SearchDelay
        '
        Me.SearchDelay.Interval = 350
        '
        'FrmAdmissionBoard
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1280, 700)
        Me.MinimumSize = New System.Drawing.Size(1185, 600)
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmAdmissionBoard"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "المستشفى | لوحة الإيواء"
        CType(Me.PatientsMemo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RoomsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RoomsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AdmissionsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AdmissionsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabRooms.ResumeLayout(False)
        Me.TabAdmissions.ResumeLayout(False)
        CType(Me.Tabs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Tabs.ResumeLayout(False)
        CType(Me.DepartmentsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DepartmentsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DepartmentsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DepartmentsGroup.ResumeLayout(False)
        CType(Me.SearchText.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FilterBar.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#Region "Controls"
    Friend WithEvents HeaderLabel As LabelControl
    Friend WithEvents DescriptionLabel As LabelControl
    Friend WithEvents Body As Panel
    Friend WithEvents FilterBar As FlowLayoutPanel
    Friend WithEvents SearchText As ButtonEdit
    Friend WithEvents SummaryLabel As LabelControl
    Friend WithEvents DepartmentsGroup As GroupControl
    Friend WithEvents DepartmentsGrid As GridControl
    Friend WithEvents DepartmentsView As GridView
    Friend WithEvents D_Name As GridColumn
    Friend WithEvents D_Patients As GridColumn
    Friend WithEvents Tabs As XtraTabControl
    Friend WithEvents TabAdmissions As XtraTabPage
    Friend WithEvents TabRooms As XtraTabPage
    Friend WithEvents AdmissionsGrid As GridControl
    Friend WithEvents AdmissionsView As GridView
    Friend WithEvents A_Sick As GridColumn
    Friend WithEvents A_Barcode As GridColumn
    Friend WithEvents A_Department As GridColumn
    Friend WithEvents A_Doctor As GridColumn
    Friend WithEvents A_Room As GridColumn
    Friend WithEvents A_Bed As GridColumn
    Friend WithEvents A_Enter As GridColumn
    Friend WithEvents A_Days As GridColumn
    Friend WithEvents A_Overdue As GridColumn
    Friend WithEvents A_EnterNo As GridColumn
    Friend WithEvents RoomsGrid As GridControl
    Friend WithEvents RoomsView As GridView
    Friend WithEvents R_Name As GridColumn
    Friend WithEvents R_No As GridColumn
    Friend WithEvents R_Floor As GridColumn
    Friend WithEvents R_Beds As GridColumn
    Friend WithEvents R_Occupied As GridColumn
    Friend WithEvents R_Free As GridColumn
    Friend WithEvents R_Patients As GridColumn
    Friend WithEvents PatientsMemo As RepositoryItemMemoEdit
    Friend WithEvents Commands As FlowLayoutPanel
    Friend WithEvents BtnNewAdmission As SimpleButton
    Friend WithEvents BtnOpenFile As SimpleButton
    Friend WithEvents BtnMoveBed As SimpleButton
    Friend WithEvents BtnDischarge As SimpleButton
    Friend WithEvents BtnNursing As SimpleButton
    Friend WithEvents BtnDoctorFollowUp As SimpleButton
    Friend WithEvents BtnPrint As SimpleButton
    Friend WithEvents BtnRefresh As SimpleButton
    Friend WithEvents StatusLabel As LabelControl
    Friend WithEvents SearchDelay As Timer
#End Region

End Class
