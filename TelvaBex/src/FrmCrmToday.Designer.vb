Partial Class FrmCrmToday
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents Tabs As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents DuePage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents DueGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents DueView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColD_Id As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColD_Name As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColD_PartyName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColD_TypeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColD_DueDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColD_Status As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColD_Priority As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColD_OwnerName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColD_AssignedByName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColD_PartyId As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColD_CardPartyId As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColD_RowVersion As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents OverduePage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents OverdueGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents OverdueView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColO_Id As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColO_Name As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColO_PartyName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColO_TypeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColO_DueDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColO_Status As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColO_Priority As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColO_OwnerName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColO_AssignedByName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColO_PartyId As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColO_CardPartyId As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColO_RowVersion As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents NewPartiesPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents NewPartiesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents NewPartiesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColN_Id As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColN_Name As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColN_Phone As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColN_SourceName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColN_CreatedUtc As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColN_OwnerName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColN_CardPartyId As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents OpenCasesPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents OpenCasesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents OpenCasesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColC_Id As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColC_Name As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColC_PartyName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColC_CategoryName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColC_Priority As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColC_Status As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColC_DueDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColC_OwnerName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColC_PartyId As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColC_CardPartyId As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents NoNextPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents NoNextGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents NoNextView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColX_Id As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColX_Name As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColX_PartyName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColX_StageName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColX_Status As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColX_ResumeDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColX_ExpectedDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColX_OwnerName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColX_PartyId As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColX_CardPartyId As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents AssignedPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents AssignedGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents AssignedView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColA_Id As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColA_OwnerName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColA_PartyName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColA_Name As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColA_DueDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColA_Priority As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColA_Acknowledged As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColA_PartyId As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColA_CardPartyId As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColA_RowVersion As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RoutePage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents RouteBar As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LblRepUser As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RouteUserEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LblRouteDay As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RouteDayEdit As DevExpress.XtraEditors.DateEdit
    Friend WithEvents BtnRouteShow As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents RouteSummary As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RouteGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents RouteView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColR_CheckIn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColR_CheckOut As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColR_Minutes As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColR_PartyName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColR_ActivityName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColR_Distance As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColR_Match As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColR_HasPhoto As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColR_Lat As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColR_Lng As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColR_ActivityId As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColR_CrmPartyId As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents CollectionsPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents CollectionsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents CollectionsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColL_PartyName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColL_OwnerName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColL_CurrName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColL_Balance As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColL_LastInvoice As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColL_CreditDays As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColL_DueDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColL_DaysLate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColL_Promised As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColL_OpenCollection As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColL_CrmPartyId As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColL_CardPartyId As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents TeamPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TeamGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents TeamView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColT_OwnerName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColT_DueToday As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColT_DoneToday As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColT_Overdue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColT_VisitsToday As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColT_OpenCollections As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColT_LastActivity As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColT_UserNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents NoNextHint As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BtnDone As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPostpone As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnWhatsApp As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOpenFile As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAssign As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnMaps As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrintRoute As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnReminder As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDeals As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCases As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSettings As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnExport As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RefreshTimer As System.Windows.Forms.Timer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCrmToday))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.Tabs = New DevExpress.XtraTab.XtraTabControl()
        Me.DuePage = New DevExpress.XtraTab.XtraTabPage()
        Me.DueGrid = New DevExpress.XtraGrid.GridControl()
        Me.DueView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColD_Id = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColD_Name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColD_PartyName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColD_TypeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColD_DueDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColD_Status = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColD_Priority = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColD_OwnerName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColD_AssignedByName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColD_PartyId = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColD_CardPartyId = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColD_RowVersion = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.OverduePage = New DevExpress.XtraTab.XtraTabPage()
        Me.OverdueGrid = New DevExpress.XtraGrid.GridControl()
        Me.OverdueView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColO_Id = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColO_Name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColO_PartyName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColO_TypeName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColO_DueDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColO_Status = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColO_Priority = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColO_OwnerName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColO_AssignedByName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColO_PartyId = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColO_CardPartyId = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColO_RowVersion = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.NewPartiesPage = New DevExpress.XtraTab.XtraTabPage()
        Me.NewPartiesGrid = New DevExpress.XtraGrid.GridControl()
        Me.NewPartiesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColN_Id = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColN_Name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColN_Phone = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColN_SourceName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColN_CreatedUtc = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColN_OwnerName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColN_CardPartyId = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.OpenCasesPage = New DevExpress.XtraTab.XtraTabPage()
        Me.OpenCasesGrid = New DevExpress.XtraGrid.GridControl()
        Me.OpenCasesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColC_Id = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColC_Name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColC_PartyName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColC_CategoryName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColC_Priority = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColC_Status = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColC_DueDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColC_OwnerName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColC_PartyId = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColC_CardPartyId = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.NoNextPage = New DevExpress.XtraTab.XtraTabPage()
        Me.NoNextGrid = New DevExpress.XtraGrid.GridControl()
        Me.NoNextView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColX_Id = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColX_Name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColX_PartyName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColX_StageName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColX_Status = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColX_ResumeDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColX_ExpectedDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColX_OwnerName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColX_PartyId = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColX_CardPartyId = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.AssignedPage = New DevExpress.XtraTab.XtraTabPage()
        Me.AssignedGrid = New DevExpress.XtraGrid.GridControl()
        Me.AssignedView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColA_Id = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColA_OwnerName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColA_PartyName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColA_Name = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColA_DueDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColA_Priority = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColA_Acknowledged = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColA_PartyId = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColA_CardPartyId = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColA_RowVersion = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RoutePage = New DevExpress.XtraTab.XtraTabPage()
        Me.RouteBar = New System.Windows.Forms.TableLayoutPanel()
        Me.LblRepUser = New DevExpress.XtraEditors.LabelControl()
        Me.RouteUserEdit = New DevExpress.XtraEditors.LookUpEdit()
        Me.LblRouteDay = New DevExpress.XtraEditors.LabelControl()
        Me.RouteDayEdit = New DevExpress.XtraEditors.DateEdit()
        Me.BtnRouteShow = New DevExpress.XtraEditors.SimpleButton()
        Me.RouteSummary = New DevExpress.XtraEditors.LabelControl()
        Me.RouteGrid = New DevExpress.XtraGrid.GridControl()
        Me.RouteView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColR_CheckIn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColR_CheckOut = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColR_Minutes = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColR_PartyName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColR_ActivityName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColR_Distance = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColR_Match = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColR_HasPhoto = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColR_Lat = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColR_Lng = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColR_ActivityId = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColR_CrmPartyId = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.CollectionsPage = New DevExpress.XtraTab.XtraTabPage()
        Me.CollectionsGrid = New DevExpress.XtraGrid.GridControl()
        Me.CollectionsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColL_PartyName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColL_OwnerName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColL_CurrName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColL_Balance = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColL_LastInvoice = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColL_CreditDays = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColL_DueDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColL_DaysLate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColL_Promised = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColL_OpenCollection = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColL_CrmPartyId = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColL_CardPartyId = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.TeamPage = New DevExpress.XtraTab.XtraTabPage()
        Me.TeamGrid = New DevExpress.XtraGrid.GridControl()
        Me.TeamView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColT_OwnerName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColT_DueToday = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColT_DoneToday = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColT_Overdue = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColT_VisitsToday = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColT_OpenCollections = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColT_LastActivity = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColT_UserNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.NoNextHint = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.TableLayoutPanel()
        Me.BtnDone = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPostpone = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnWhatsApp = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOpenFile = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAssign = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnMaps = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrintRoute = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnReminder = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDeals = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCases = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSettings = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnExport = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClose = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.RefreshTimer = New System.Windows.Forms.Timer(Me.components)
        CType(Me.Tabs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Tabs.SuspendLayout()
        Me.DuePage.SuspendLayout()
        CType(Me.DueGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DueView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.OverduePage.SuspendLayout()
        CType(Me.OverdueGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OverdueView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.NewPartiesPage.SuspendLayout()
        CType(Me.NewPartiesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NewPartiesView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.OpenCasesPage.SuspendLayout()
        CType(Me.OpenCasesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OpenCasesView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.NoNextPage.SuspendLayout()
        CType(Me.NoNextGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NoNextView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.AssignedPage.SuspendLayout()
        CType(Me.AssignedGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AssignedView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RoutePage.SuspendLayout()
        Me.RouteBar.SuspendLayout()
        CType(Me.RouteUserEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RouteDayEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RouteGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RouteView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CollectionsPage.SuspendLayout()
        CType(Me.CollectionsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CollectionsView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TeamPage.SuspendLayout()
        CType(Me.TeamGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TeamView, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.HeaderLabel.Text = "عملي اليوم"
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
        Me.DescriptionLabel.Text = "خطتك اليومية في علاقات العملاء: ما يستحق اليوم، ما تأخر، عملاء جدد، طلبات خدمة مفتوحة، وفرص تحتاج خطوة قادمة."
        '
        'DuePage
        '
        Me.DuePage.Name = "DuePage"
        Me.DuePage.Text = "متابعات اليوم"
        Me.DuePage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabDueSvg"))))
        Me.DuePage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'DueGrid
        '
        Me.DueGrid.Name = "DueGrid"
        Me.DueGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DueGrid.MainView = Me.DueView
        Me.DueGrid.ViewCollection.Add(Me.DueView)
        '
        'DueView
        '
        Me.DueView.Name = "DueView"
        Me.DueView.GridControl = Me.DueGrid
        Me.DueView.OptionsBehavior.AutoPopulateColumns = False
        Me.DueView.OptionsBehavior.Editable = False
        Me.DueView.OptionsView.ShowGroupPanel = False
        Me.DueView.OptionsView.ShowIndicator = False
        Me.DueView.OptionsView.ColumnAutoWidth = True
        Me.DueView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.DueView.OptionsCustomization.AllowGroup = False
        Me.ColD_Id.Name = "ColD_Id"
        Me.ColD_Id.FieldName = "ID"
        Me.ColD_Id.Visible = False
        Me.ColD_Name.Name = "ColD_Name"
        Me.ColD_Name.FieldName = "Name"
        Me.ColD_Name.Caption = "الموضوع"
        Me.ColD_Name.AppearanceCell.Options.UseTextOptions = True
        Me.ColD_Name.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColD_Name.AppearanceHeader.Options.UseTextOptions = True
        Me.ColD_Name.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColD_Name.Visible = True
        Me.ColD_Name.VisibleIndex = 0
        Me.ColD_Name.Width = 230
        Me.ColD_Name.MinWidth = 140
        Me.ColD_PartyName.Name = "ColD_PartyName"
        Me.ColD_PartyName.FieldName = "PartyName"
        Me.ColD_PartyName.Caption = "العميل"
        Me.ColD_PartyName.AppearanceCell.Options.UseTextOptions = True
        Me.ColD_PartyName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColD_PartyName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColD_PartyName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColD_PartyName.Visible = True
        Me.ColD_PartyName.VisibleIndex = 1
        Me.ColD_PartyName.Width = 190
        Me.ColD_PartyName.MinWidth = 120
        Me.ColD_TypeName.Name = "ColD_TypeName"
        Me.ColD_TypeName.FieldName = "ActivityTypeName"
        Me.ColD_TypeName.Caption = "نوع المتابعة"
        Me.ColD_TypeName.AppearanceCell.Options.UseTextOptions = True
        Me.ColD_TypeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColD_TypeName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColD_TypeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColD_TypeName.Visible = True
        Me.ColD_TypeName.VisibleIndex = 2
        Me.ColD_TypeName.Width = 110
        Me.ColD_TypeName.MinWidth = 90
        Me.ColD_DueDate.Name = "ColD_DueDate"
        Me.ColD_DueDate.FieldName = "DueDate"
        Me.ColD_DueDate.Caption = "الموعد"
        Me.ColD_DueDate.AppearanceCell.Options.UseTextOptions = True
        Me.ColD_DueDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColD_DueDate.AppearanceHeader.Options.UseTextOptions = True
        Me.ColD_DueDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColD_DueDate.Visible = True
        Me.ColD_DueDate.VisibleIndex = 3
        Me.ColD_DueDate.Width = 130
        Me.ColD_DueDate.MinWidth = 110
        Me.ColD_DueDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ColD_DueDate.DisplayFormat.FormatString = "yyyy/MM/dd HH:mm"
        Me.ColD_Status.Name = "ColD_Status"
        Me.ColD_Status.FieldName = "Status"
        Me.ColD_Status.Caption = "الحالة"
        Me.ColD_Status.AppearanceCell.Options.UseTextOptions = True
        Me.ColD_Status.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColD_Status.AppearanceHeader.Options.UseTextOptions = True
        Me.ColD_Status.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColD_Status.Visible = True
        Me.ColD_Status.VisibleIndex = 4
        Me.ColD_Status.Width = 90
        Me.ColD_Status.MinWidth = 80
        Me.ColD_Priority.Name = "ColD_Priority"
        Me.ColD_Priority.FieldName = "Priority"
        Me.ColD_Priority.Caption = "الأولوية"
        Me.ColD_Priority.AppearanceCell.Options.UseTextOptions = True
        Me.ColD_Priority.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColD_Priority.AppearanceHeader.Options.UseTextOptions = True
        Me.ColD_Priority.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColD_Priority.Visible = True
        Me.ColD_Priority.VisibleIndex = 5
        Me.ColD_Priority.Width = 90
        Me.ColD_Priority.MinWidth = 80
        Me.ColD_OwnerName.Name = "ColD_OwnerName"
        Me.ColD_OwnerName.FieldName = "OwnerName"
        Me.ColD_OwnerName.Caption = "المسؤول"
        Me.ColD_OwnerName.AppearanceCell.Options.UseTextOptions = True
        Me.ColD_OwnerName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColD_OwnerName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColD_OwnerName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColD_OwnerName.Visible = True
        Me.ColD_OwnerName.VisibleIndex = 6
        Me.ColD_OwnerName.Width = 120
        Me.ColD_OwnerName.MinWidth = 90
        Me.ColD_AssignedByName.Name = "ColD_AssignedByName"
        Me.ColD_AssignedByName.FieldName = "AssignedByName"
        Me.ColD_AssignedByName.Caption = "كلّف بها"
        Me.ColD_AssignedByName.AppearanceCell.Options.UseTextOptions = True
        Me.ColD_AssignedByName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColD_AssignedByName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColD_AssignedByName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColD_AssignedByName.Visible = True
        Me.ColD_AssignedByName.VisibleIndex = 7
        Me.ColD_AssignedByName.Width = 110
        Me.ColD_AssignedByName.MinWidth = 90
        Me.ColD_PartyId.Name = "ColD_PartyId"
        Me.ColD_PartyId.FieldName = "PartyId"
        Me.ColD_PartyId.Visible = False
        Me.ColD_CardPartyId.Name = "ColD_CardPartyId"
        Me.ColD_CardPartyId.FieldName = "CardPartyId"
        Me.ColD_CardPartyId.Visible = False
        Me.ColD_RowVersion.Name = "ColD_RowVersion"
        Me.ColD_RowVersion.FieldName = "RowVersion"
        Me.ColD_RowVersion.Visible = False
        Me.DueView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColD_Id, Me.ColD_Name, Me.ColD_PartyName, Me.ColD_TypeName, Me.ColD_DueDate, Me.ColD_Status, Me.ColD_Priority, Me.ColD_OwnerName, Me.ColD_AssignedByName, Me.ColD_PartyId, Me.ColD_CardPartyId, Me.ColD_RowVersion})
        Me.DuePage.Controls.Add(Me.DueGrid)
        '
        'OverduePage
        '
        Me.OverduePage.Name = "OverduePage"
        Me.OverduePage.Text = "المتأخر"
        Me.OverduePage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabOverdueSvg"))))
        Me.OverduePage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'OverdueGrid
        '
        Me.OverdueGrid.Name = "OverdueGrid"
        Me.OverdueGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OverdueGrid.MainView = Me.OverdueView
        Me.OverdueGrid.ViewCollection.Add(Me.OverdueView)
        '
        'OverdueView
        '
        Me.OverdueView.Name = "OverdueView"
        Me.OverdueView.GridControl = Me.OverdueGrid
        Me.OverdueView.OptionsBehavior.AutoPopulateColumns = False
        Me.OverdueView.OptionsBehavior.Editable = False
        Me.OverdueView.OptionsView.ShowGroupPanel = False
        Me.OverdueView.OptionsView.ShowIndicator = False
        Me.OverdueView.OptionsView.ColumnAutoWidth = True
        Me.OverdueView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.OverdueView.OptionsCustomization.AllowGroup = False
        Me.ColO_Id.Name = "ColO_Id"
        Me.ColO_Id.FieldName = "ID"
        Me.ColO_Id.Visible = False
        Me.ColO_Name.Name = "ColO_Name"
        Me.ColO_Name.FieldName = "Name"
        Me.ColO_Name.Caption = "الموضوع"
        Me.ColO_Name.AppearanceCell.Options.UseTextOptions = True
        Me.ColO_Name.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColO_Name.AppearanceHeader.Options.UseTextOptions = True
        Me.ColO_Name.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColO_Name.Visible = True
        Me.ColO_Name.VisibleIndex = 0
        Me.ColO_Name.Width = 230
        Me.ColO_Name.MinWidth = 140
        Me.ColO_PartyName.Name = "ColO_PartyName"
        Me.ColO_PartyName.FieldName = "PartyName"
        Me.ColO_PartyName.Caption = "العميل"
        Me.ColO_PartyName.AppearanceCell.Options.UseTextOptions = True
        Me.ColO_PartyName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColO_PartyName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColO_PartyName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColO_PartyName.Visible = True
        Me.ColO_PartyName.VisibleIndex = 1
        Me.ColO_PartyName.Width = 190
        Me.ColO_PartyName.MinWidth = 120
        Me.ColO_TypeName.Name = "ColO_TypeName"
        Me.ColO_TypeName.FieldName = "ActivityTypeName"
        Me.ColO_TypeName.Caption = "نوع المتابعة"
        Me.ColO_TypeName.AppearanceCell.Options.UseTextOptions = True
        Me.ColO_TypeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColO_TypeName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColO_TypeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColO_TypeName.Visible = True
        Me.ColO_TypeName.VisibleIndex = 2
        Me.ColO_TypeName.Width = 110
        Me.ColO_TypeName.MinWidth = 90
        Me.ColO_DueDate.Name = "ColO_DueDate"
        Me.ColO_DueDate.FieldName = "DueDate"
        Me.ColO_DueDate.Caption = "الموعد"
        Me.ColO_DueDate.AppearanceCell.Options.UseTextOptions = True
        Me.ColO_DueDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColO_DueDate.AppearanceHeader.Options.UseTextOptions = True
        Me.ColO_DueDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColO_DueDate.Visible = True
        Me.ColO_DueDate.VisibleIndex = 3
        Me.ColO_DueDate.Width = 130
        Me.ColO_DueDate.MinWidth = 110
        Me.ColO_DueDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ColO_DueDate.DisplayFormat.FormatString = "yyyy/MM/dd HH:mm"
        Me.ColO_Status.Name = "ColO_Status"
        Me.ColO_Status.FieldName = "Status"
        Me.ColO_Status.Caption = "الحالة"
        Me.ColO_Status.AppearanceCell.Options.UseTextOptions = True
        Me.ColO_Status.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColO_Status.AppearanceHeader.Options.UseTextOptions = True
        Me.ColO_Status.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColO_Status.Visible = True
        Me.ColO_Status.VisibleIndex = 4
        Me.ColO_Status.Width = 90
        Me.ColO_Status.MinWidth = 80
        Me.ColO_Priority.Name = "ColO_Priority"
        Me.ColO_Priority.FieldName = "Priority"
        Me.ColO_Priority.Caption = "الأولوية"
        Me.ColO_Priority.AppearanceCell.Options.UseTextOptions = True
        Me.ColO_Priority.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColO_Priority.AppearanceHeader.Options.UseTextOptions = True
        Me.ColO_Priority.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColO_Priority.Visible = True
        Me.ColO_Priority.VisibleIndex = 5
        Me.ColO_Priority.Width = 90
        Me.ColO_Priority.MinWidth = 80
        Me.ColO_OwnerName.Name = "ColO_OwnerName"
        Me.ColO_OwnerName.FieldName = "OwnerName"
        Me.ColO_OwnerName.Caption = "المسؤول"
        Me.ColO_OwnerName.AppearanceCell.Options.UseTextOptions = True
        Me.ColO_OwnerName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColO_OwnerName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColO_OwnerName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColO_OwnerName.Visible = True
        Me.ColO_OwnerName.VisibleIndex = 6
        Me.ColO_OwnerName.Width = 120
        Me.ColO_OwnerName.MinWidth = 90
        Me.ColO_AssignedByName.Name = "ColO_AssignedByName"
        Me.ColO_AssignedByName.FieldName = "AssignedByName"
        Me.ColO_AssignedByName.Caption = "كلّف بها"
        Me.ColO_AssignedByName.AppearanceCell.Options.UseTextOptions = True
        Me.ColO_AssignedByName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColO_AssignedByName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColO_AssignedByName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColO_AssignedByName.Visible = True
        Me.ColO_AssignedByName.VisibleIndex = 7
        Me.ColO_AssignedByName.Width = 110
        Me.ColO_AssignedByName.MinWidth = 90
        Me.ColO_PartyId.Name = "ColO_PartyId"
        Me.ColO_PartyId.FieldName = "PartyId"
        Me.ColO_PartyId.Visible = False
        Me.ColO_CardPartyId.Name = "ColO_CardPartyId"
        Me.ColO_CardPartyId.FieldName = "CardPartyId"
        Me.ColO_CardPartyId.Visible = False
        Me.ColO_RowVersion.Name = "ColO_RowVersion"
        Me.ColO_RowVersion.FieldName = "RowVersion"
        Me.ColO_RowVersion.Visible = False
        Me.OverdueView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColO_Id, Me.ColO_Name, Me.ColO_PartyName, Me.ColO_TypeName, Me.ColO_DueDate, Me.ColO_Status, Me.ColO_Priority, Me.ColO_OwnerName, Me.ColO_AssignedByName, Me.ColO_PartyId, Me.ColO_CardPartyId, Me.ColO_RowVersion})
        Me.OverduePage.Controls.Add(Me.OverdueGrid)
        '
        'NewPartiesPage
        '
        Me.NewPartiesPage.Name = "NewPartiesPage"
        Me.NewPartiesPage.Text = "عملاء جدد"
        Me.NewPartiesPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabNewPartiesSvg"))))
        Me.NewPartiesPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'NewPartiesGrid
        '
        Me.NewPartiesGrid.Name = "NewPartiesGrid"
        Me.NewPartiesGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NewPartiesGrid.MainView = Me.NewPartiesView
        Me.NewPartiesGrid.ViewCollection.Add(Me.NewPartiesView)
        '
        'NewPartiesView
        '
        Me.NewPartiesView.Name = "NewPartiesView"
        Me.NewPartiesView.GridControl = Me.NewPartiesGrid
        Me.NewPartiesView.OptionsBehavior.AutoPopulateColumns = False
        Me.NewPartiesView.OptionsBehavior.Editable = False
        Me.NewPartiesView.OptionsView.ShowGroupPanel = False
        Me.NewPartiesView.OptionsView.ShowIndicator = False
        Me.NewPartiesView.OptionsView.ColumnAutoWidth = True
        Me.NewPartiesView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.NewPartiesView.OptionsCustomization.AllowGroup = False
        Me.ColN_Id.Name = "ColN_Id"
        Me.ColN_Id.FieldName = "ID"
        Me.ColN_Id.Visible = False
        Me.ColN_Name.Name = "ColN_Name"
        Me.ColN_Name.FieldName = "Name"
        Me.ColN_Name.Caption = "الاسم"
        Me.ColN_Name.AppearanceCell.Options.UseTextOptions = True
        Me.ColN_Name.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColN_Name.AppearanceHeader.Options.UseTextOptions = True
        Me.ColN_Name.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColN_Name.Visible = True
        Me.ColN_Name.VisibleIndex = 0
        Me.ColN_Name.Width = 230
        Me.ColN_Name.MinWidth = 140
        Me.ColN_Phone.Name = "ColN_Phone"
        Me.ColN_Phone.FieldName = "Phone"
        Me.ColN_Phone.Caption = "الهاتف"
        Me.ColN_Phone.AppearanceCell.Options.UseTextOptions = True
        Me.ColN_Phone.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColN_Phone.AppearanceHeader.Options.UseTextOptions = True
        Me.ColN_Phone.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColN_Phone.Visible = True
        Me.ColN_Phone.VisibleIndex = 1
        Me.ColN_Phone.Width = 120
        Me.ColN_Phone.MinWidth = 100
        Me.ColN_SourceName.Name = "ColN_SourceName"
        Me.ColN_SourceName.FieldName = "SourceName"
        Me.ColN_SourceName.Caption = "المصدر"
        Me.ColN_SourceName.AppearanceCell.Options.UseTextOptions = True
        Me.ColN_SourceName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColN_SourceName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColN_SourceName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColN_SourceName.Visible = True
        Me.ColN_SourceName.VisibleIndex = 2
        Me.ColN_SourceName.Width = 130
        Me.ColN_SourceName.MinWidth = 90
        Me.ColN_CreatedUtc.Name = "ColN_CreatedUtc"
        Me.ColN_CreatedUtc.FieldName = "CreatedUtc"
        Me.ColN_CreatedUtc.Caption = "تاريخ الإضافة"
        Me.ColN_CreatedUtc.AppearanceCell.Options.UseTextOptions = True
        Me.ColN_CreatedUtc.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColN_CreatedUtc.AppearanceHeader.Options.UseTextOptions = True
        Me.ColN_CreatedUtc.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColN_CreatedUtc.Visible = True
        Me.ColN_CreatedUtc.VisibleIndex = 3
        Me.ColN_CreatedUtc.Width = 130
        Me.ColN_CreatedUtc.MinWidth = 110
        Me.ColN_CreatedUtc.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ColN_CreatedUtc.DisplayFormat.FormatString = "yyyy/MM/dd HH:mm"
        Me.ColN_OwnerName.Name = "ColN_OwnerName"
        Me.ColN_OwnerName.FieldName = "OwnerName"
        Me.ColN_OwnerName.Caption = "المسؤول"
        Me.ColN_OwnerName.AppearanceCell.Options.UseTextOptions = True
        Me.ColN_OwnerName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColN_OwnerName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColN_OwnerName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColN_OwnerName.Visible = True
        Me.ColN_OwnerName.VisibleIndex = 4
        Me.ColN_OwnerName.Width = 120
        Me.ColN_OwnerName.MinWidth = 90
        Me.ColN_CardPartyId.Name = "ColN_CardPartyId"
        Me.ColN_CardPartyId.FieldName = "CardPartyId"
        Me.ColN_CardPartyId.Visible = False
        Me.NewPartiesView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColN_Id, Me.ColN_Name, Me.ColN_Phone, Me.ColN_SourceName, Me.ColN_CreatedUtc, Me.ColN_OwnerName, Me.ColN_CardPartyId})
        Me.NewPartiesPage.Controls.Add(Me.NewPartiesGrid)
        '
        'OpenCasesPage
        '
        Me.OpenCasesPage.Name = "OpenCasesPage"
        Me.OpenCasesPage.Text = "طلبات خدمة مفتوحة"
        Me.OpenCasesPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabOpenCasesSvg"))))
        Me.OpenCasesPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'OpenCasesGrid
        '
        Me.OpenCasesGrid.Name = "OpenCasesGrid"
        Me.OpenCasesGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OpenCasesGrid.MainView = Me.OpenCasesView
        Me.OpenCasesGrid.ViewCollection.Add(Me.OpenCasesView)
        '
        'OpenCasesView
        '
        Me.OpenCasesView.Name = "OpenCasesView"
        Me.OpenCasesView.GridControl = Me.OpenCasesGrid
        Me.OpenCasesView.OptionsBehavior.AutoPopulateColumns = False
        Me.OpenCasesView.OptionsBehavior.Editable = False
        Me.OpenCasesView.OptionsView.ShowGroupPanel = False
        Me.OpenCasesView.OptionsView.ShowIndicator = False
        Me.OpenCasesView.OptionsView.ColumnAutoWidth = True
        Me.OpenCasesView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.OpenCasesView.OptionsCustomization.AllowGroup = False
        Me.ColC_Id.Name = "ColC_Id"
        Me.ColC_Id.FieldName = "ID"
        Me.ColC_Id.Visible = False
        Me.ColC_Name.Name = "ColC_Name"
        Me.ColC_Name.FieldName = "Name"
        Me.ColC_Name.Caption = "الموضوع"
        Me.ColC_Name.AppearanceCell.Options.UseTextOptions = True
        Me.ColC_Name.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColC_Name.AppearanceHeader.Options.UseTextOptions = True
        Me.ColC_Name.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColC_Name.Visible = True
        Me.ColC_Name.VisibleIndex = 0
        Me.ColC_Name.Width = 230
        Me.ColC_Name.MinWidth = 140
        Me.ColC_PartyName.Name = "ColC_PartyName"
        Me.ColC_PartyName.FieldName = "PartyName"
        Me.ColC_PartyName.Caption = "العميل"
        Me.ColC_PartyName.AppearanceCell.Options.UseTextOptions = True
        Me.ColC_PartyName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColC_PartyName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColC_PartyName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColC_PartyName.Visible = True
        Me.ColC_PartyName.VisibleIndex = 1
        Me.ColC_PartyName.Width = 190
        Me.ColC_PartyName.MinWidth = 120
        Me.ColC_CategoryName.Name = "ColC_CategoryName"
        Me.ColC_CategoryName.FieldName = "CategoryName"
        Me.ColC_CategoryName.Caption = "التصنيف"
        Me.ColC_CategoryName.AppearanceCell.Options.UseTextOptions = True
        Me.ColC_CategoryName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColC_CategoryName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColC_CategoryName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColC_CategoryName.Visible = True
        Me.ColC_CategoryName.VisibleIndex = 2
        Me.ColC_CategoryName.Width = 120
        Me.ColC_CategoryName.MinWidth = 90
        Me.ColC_Priority.Name = "ColC_Priority"
        Me.ColC_Priority.FieldName = "Priority"
        Me.ColC_Priority.Caption = "الأولوية"
        Me.ColC_Priority.AppearanceCell.Options.UseTextOptions = True
        Me.ColC_Priority.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColC_Priority.AppearanceHeader.Options.UseTextOptions = True
        Me.ColC_Priority.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColC_Priority.Visible = True
        Me.ColC_Priority.VisibleIndex = 3
        Me.ColC_Priority.Width = 90
        Me.ColC_Priority.MinWidth = 80
        Me.ColC_Status.Name = "ColC_Status"
        Me.ColC_Status.FieldName = "Status"
        Me.ColC_Status.Caption = "الحالة"
        Me.ColC_Status.AppearanceCell.Options.UseTextOptions = True
        Me.ColC_Status.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColC_Status.AppearanceHeader.Options.UseTextOptions = True
        Me.ColC_Status.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColC_Status.Visible = True
        Me.ColC_Status.VisibleIndex = 4
        Me.ColC_Status.Width = 100
        Me.ColC_Status.MinWidth = 80
        Me.ColC_DueDate.Name = "ColC_DueDate"
        Me.ColC_DueDate.FieldName = "DueDate"
        Me.ColC_DueDate.Caption = "الاستحقاق"
        Me.ColC_DueDate.AppearanceCell.Options.UseTextOptions = True
        Me.ColC_DueDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColC_DueDate.AppearanceHeader.Options.UseTextOptions = True
        Me.ColC_DueDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColC_DueDate.Visible = True
        Me.ColC_DueDate.VisibleIndex = 5
        Me.ColC_DueDate.Width = 130
        Me.ColC_DueDate.MinWidth = 110
        Me.ColC_DueDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ColC_DueDate.DisplayFormat.FormatString = "yyyy/MM/dd HH:mm"
        Me.ColC_OwnerName.Name = "ColC_OwnerName"
        Me.ColC_OwnerName.FieldName = "OwnerName"
        Me.ColC_OwnerName.Caption = "المسؤول"
        Me.ColC_OwnerName.AppearanceCell.Options.UseTextOptions = True
        Me.ColC_OwnerName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColC_OwnerName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColC_OwnerName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColC_OwnerName.Visible = True
        Me.ColC_OwnerName.VisibleIndex = 6
        Me.ColC_OwnerName.Width = 120
        Me.ColC_OwnerName.MinWidth = 90
        Me.ColC_PartyId.Name = "ColC_PartyId"
        Me.ColC_PartyId.FieldName = "PartyId"
        Me.ColC_PartyId.Visible = False
        Me.ColC_CardPartyId.Name = "ColC_CardPartyId"
        Me.ColC_CardPartyId.FieldName = "CardPartyId"
        Me.ColC_CardPartyId.Visible = False
        Me.OpenCasesView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColC_Id, Me.ColC_Name, Me.ColC_PartyName, Me.ColC_CategoryName, Me.ColC_Priority, Me.ColC_Status, Me.ColC_DueDate, Me.ColC_OwnerName, Me.ColC_PartyId, Me.ColC_CardPartyId})
        Me.OpenCasesPage.Controls.Add(Me.OpenCasesGrid)
        '
        'NoNextPage
        '
        Me.NoNextPage.Name = "NoNextPage"
        Me.NoNextPage.Text = "فرص تحتاج خطوة قادمة"
        Me.NoNextPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabNoNextSvg"))))
        Me.NoNextPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'NoNextHint
        '
        Me.NoNextHint.Name = "NoNextHint"
        Me.NoNextHint.Dock = System.Windows.Forms.DockStyle.Top
        Me.NoNextHint.Height = 30
        Me.NoNextHint.Padding = New System.Windows.Forms.Padding(10, 4, 10, 2)
        Me.NoNextHint.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.NoNextHint.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.NoNextHint.Appearance.Options.UseTextOptions = True
        Me.NoNextHint.Text = "لكل فرصة مفتوحة متابعة قادمة؛ أسند خطوة أو أجّل الفرصة."
        '
        'NoNextGrid
        '
        Me.NoNextGrid.Name = "NoNextGrid"
        Me.NoNextGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NoNextGrid.MainView = Me.NoNextView
        Me.NoNextGrid.ViewCollection.Add(Me.NoNextView)
        '
        'NoNextView
        '
        Me.NoNextView.Name = "NoNextView"
        Me.NoNextView.GridControl = Me.NoNextGrid
        Me.NoNextView.OptionsBehavior.AutoPopulateColumns = False
        Me.NoNextView.OptionsBehavior.Editable = False
        Me.NoNextView.OptionsView.ShowGroupPanel = False
        Me.NoNextView.OptionsView.ShowIndicator = False
        Me.NoNextView.OptionsView.ColumnAutoWidth = True
        Me.NoNextView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.NoNextView.OptionsCustomization.AllowGroup = False
        Me.ColX_Id.Name = "ColX_Id"
        Me.ColX_Id.FieldName = "ID"
        Me.ColX_Id.Visible = False
        Me.ColX_Name.Name = "ColX_Name"
        Me.ColX_Name.FieldName = "Name"
        Me.ColX_Name.Caption = "الموضوع"
        Me.ColX_Name.AppearanceCell.Options.UseTextOptions = True
        Me.ColX_Name.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColX_Name.AppearanceHeader.Options.UseTextOptions = True
        Me.ColX_Name.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColX_Name.Visible = True
        Me.ColX_Name.VisibleIndex = 0
        Me.ColX_Name.Width = 230
        Me.ColX_Name.MinWidth = 140
        Me.ColX_PartyName.Name = "ColX_PartyName"
        Me.ColX_PartyName.FieldName = "PartyName"
        Me.ColX_PartyName.Caption = "العميل"
        Me.ColX_PartyName.AppearanceCell.Options.UseTextOptions = True
        Me.ColX_PartyName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColX_PartyName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColX_PartyName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColX_PartyName.Visible = True
        Me.ColX_PartyName.VisibleIndex = 1
        Me.ColX_PartyName.Width = 190
        Me.ColX_PartyName.MinWidth = 120
        Me.ColX_StageName.Name = "ColX_StageName"
        Me.ColX_StageName.FieldName = "StageName"
        Me.ColX_StageName.Caption = "المرحلة"
        Me.ColX_StageName.AppearanceCell.Options.UseTextOptions = True
        Me.ColX_StageName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColX_StageName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColX_StageName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColX_StageName.Visible = True
        Me.ColX_StageName.VisibleIndex = 2
        Me.ColX_StageName.Width = 120
        Me.ColX_StageName.MinWidth = 90
        Me.ColX_Status.Name = "ColX_Status"
        Me.ColX_Status.FieldName = "Status"
        Me.ColX_Status.Caption = "الحالة"
        Me.ColX_Status.AppearanceCell.Options.UseTextOptions = True
        Me.ColX_Status.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColX_Status.AppearanceHeader.Options.UseTextOptions = True
        Me.ColX_Status.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColX_Status.Visible = True
        Me.ColX_Status.VisibleIndex = 3
        Me.ColX_Status.Width = 90
        Me.ColX_Status.MinWidth = 80
        Me.ColX_ResumeDate.Name = "ColX_ResumeDate"
        Me.ColX_ResumeDate.FieldName = "ResumeDate"
        Me.ColX_ResumeDate.Caption = "موعد الرجوع"
        Me.ColX_ResumeDate.AppearanceCell.Options.UseTextOptions = True
        Me.ColX_ResumeDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColX_ResumeDate.AppearanceHeader.Options.UseTextOptions = True
        Me.ColX_ResumeDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColX_ResumeDate.Visible = True
        Me.ColX_ResumeDate.VisibleIndex = 4
        Me.ColX_ResumeDate.Width = 130
        Me.ColX_ResumeDate.MinWidth = 110
        Me.ColX_ResumeDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ColX_ResumeDate.DisplayFormat.FormatString = "yyyy/MM/dd HH:mm"
        Me.ColX_ExpectedDate.Name = "ColX_ExpectedDate"
        Me.ColX_ExpectedDate.FieldName = "ExpectedDate"
        Me.ColX_ExpectedDate.Caption = "الموعد المتوقع"
        Me.ColX_ExpectedDate.AppearanceCell.Options.UseTextOptions = True
        Me.ColX_ExpectedDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColX_ExpectedDate.AppearanceHeader.Options.UseTextOptions = True
        Me.ColX_ExpectedDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColX_ExpectedDate.Visible = True
        Me.ColX_ExpectedDate.VisibleIndex = 5
        Me.ColX_ExpectedDate.Width = 130
        Me.ColX_ExpectedDate.MinWidth = 110
        Me.ColX_ExpectedDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ColX_ExpectedDate.DisplayFormat.FormatString = "yyyy/MM/dd HH:mm"
        Me.ColX_OwnerName.Name = "ColX_OwnerName"
        Me.ColX_OwnerName.FieldName = "OwnerName"
        Me.ColX_OwnerName.Caption = "المسؤول"
        Me.ColX_OwnerName.AppearanceCell.Options.UseTextOptions = True
        Me.ColX_OwnerName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColX_OwnerName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColX_OwnerName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColX_OwnerName.Visible = True
        Me.ColX_OwnerName.VisibleIndex = 6
        Me.ColX_OwnerName.Width = 120
        Me.ColX_OwnerName.MinWidth = 90
        Me.ColX_PartyId.Name = "ColX_PartyId"
        Me.ColX_PartyId.FieldName = "PartyId"
        Me.ColX_PartyId.Visible = False
        Me.ColX_CardPartyId.Name = "ColX_CardPartyId"
        Me.ColX_CardPartyId.FieldName = "CardPartyId"
        Me.ColX_CardPartyId.Visible = False
        Me.NoNextView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColX_Id, Me.ColX_Name, Me.ColX_PartyName, Me.ColX_StageName, Me.ColX_Status, Me.ColX_ResumeDate, Me.ColX_ExpectedDate, Me.ColX_OwnerName, Me.ColX_PartyId, Me.ColX_CardPartyId})
        Me.NoNextPage.Controls.Add(Me.NoNextGrid)
        Me.NoNextPage.Controls.Add(Me.NoNextHint)
        '
        'AssignedPage
        '
        Me.AssignedPage.Name = "AssignedPage"
        Me.AssignedPage.Text = "كلفتُ بها"
        Me.AssignedPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabAssignedSvg"))))
        Me.AssignedPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'AssignedGrid
        '
        Me.AssignedGrid.Name = "AssignedGrid"
        Me.AssignedGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AssignedGrid.MainView = Me.AssignedView
        Me.AssignedGrid.ViewCollection.Add(Me.AssignedView)
        '
        'AssignedView
        '
        Me.AssignedView.Name = "AssignedView"
        Me.AssignedView.GridControl = Me.AssignedGrid
        Me.AssignedView.OptionsBehavior.AutoPopulateColumns = False
        Me.AssignedView.OptionsBehavior.Editable = False
        Me.AssignedView.OptionsView.ShowGroupPanel = False
        Me.AssignedView.OptionsView.ShowIndicator = False
        Me.AssignedView.OptionsView.ColumnAutoWidth = True
        Me.AssignedView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.AssignedView.OptionsCustomization.AllowGroup = False
        Me.ColA_Id.Name = "ColA_Id"
        Me.ColA_Id.FieldName = "ID"
        Me.ColA_Id.Visible = False
        Me.ColA_OwnerName.Name = "ColA_OwnerName"
        Me.ColA_OwnerName.FieldName = "OwnerName"
        Me.ColA_OwnerName.Caption = "المندوب"
        Me.ColA_OwnerName.AppearanceCell.Options.UseTextOptions = True
        Me.ColA_OwnerName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColA_OwnerName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColA_OwnerName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColA_OwnerName.Visible = True
        Me.ColA_OwnerName.VisibleIndex = 0
        Me.ColA_OwnerName.Width = 120
        Me.ColA_OwnerName.MinWidth = 90
        Me.ColA_PartyName.Name = "ColA_PartyName"
        Me.ColA_PartyName.FieldName = "PartyName"
        Me.ColA_PartyName.Caption = "العميل"
        Me.ColA_PartyName.AppearanceCell.Options.UseTextOptions = True
        Me.ColA_PartyName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColA_PartyName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColA_PartyName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColA_PartyName.Visible = True
        Me.ColA_PartyName.VisibleIndex = 1
        Me.ColA_PartyName.Width = 190
        Me.ColA_PartyName.MinWidth = 120
        Me.ColA_Name.Name = "ColA_Name"
        Me.ColA_Name.FieldName = "Name"
        Me.ColA_Name.Caption = "الموضوع"
        Me.ColA_Name.AppearanceCell.Options.UseTextOptions = True
        Me.ColA_Name.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColA_Name.AppearanceHeader.Options.UseTextOptions = True
        Me.ColA_Name.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColA_Name.Visible = True
        Me.ColA_Name.VisibleIndex = 2
        Me.ColA_Name.Width = 230
        Me.ColA_Name.MinWidth = 140
        Me.ColA_DueDate.Name = "ColA_DueDate"
        Me.ColA_DueDate.FieldName = "DueDate"
        Me.ColA_DueDate.Caption = "الموعد"
        Me.ColA_DueDate.AppearanceCell.Options.UseTextOptions = True
        Me.ColA_DueDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColA_DueDate.AppearanceHeader.Options.UseTextOptions = True
        Me.ColA_DueDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColA_DueDate.Visible = True
        Me.ColA_DueDate.VisibleIndex = 3
        Me.ColA_DueDate.Width = 130
        Me.ColA_DueDate.MinWidth = 110
        Me.ColA_DueDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ColA_DueDate.DisplayFormat.FormatString = "yyyy/MM/dd HH:mm"
        Me.ColA_Priority.Name = "ColA_Priority"
        Me.ColA_Priority.FieldName = "Priority"
        Me.ColA_Priority.Caption = "الأولوية"
        Me.ColA_Priority.AppearanceCell.Options.UseTextOptions = True
        Me.ColA_Priority.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColA_Priority.AppearanceHeader.Options.UseTextOptions = True
        Me.ColA_Priority.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColA_Priority.Visible = True
        Me.ColA_Priority.VisibleIndex = 4
        Me.ColA_Priority.Width = 90
        Me.ColA_Priority.MinWidth = 80
        Me.ColA_Acknowledged.Name = "ColA_Acknowledged"
        Me.ColA_Acknowledged.FieldName = "Acknowledged"
        Me.ColA_Acknowledged.Caption = "استلمها"
        Me.ColA_Acknowledged.AppearanceCell.Options.UseTextOptions = True
        Me.ColA_Acknowledged.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColA_Acknowledged.AppearanceHeader.Options.UseTextOptions = True
        Me.ColA_Acknowledged.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColA_Acknowledged.Visible = True
        Me.ColA_Acknowledged.VisibleIndex = 5
        Me.ColA_Acknowledged.Width = 80
        Me.ColA_Acknowledged.MinWidth = 70
        Me.ColA_PartyId.Name = "ColA_PartyId"
        Me.ColA_PartyId.FieldName = "PartyId"
        Me.ColA_PartyId.Visible = False
        Me.ColA_CardPartyId.Name = "ColA_CardPartyId"
        Me.ColA_CardPartyId.FieldName = "CardPartyId"
        Me.ColA_CardPartyId.Visible = False
        Me.ColA_RowVersion.Name = "ColA_RowVersion"
        Me.ColA_RowVersion.FieldName = "RowVersion"
        Me.ColA_RowVersion.Visible = False
        Me.AssignedView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColA_Id, Me.ColA_OwnerName, Me.ColA_PartyName, Me.ColA_Name, Me.ColA_DueDate, Me.ColA_Priority, Me.ColA_Acknowledged, Me.ColA_PartyId, Me.ColA_CardPartyId, Me.ColA_RowVersion})
        Me.AssignedPage.Controls.Add(Me.AssignedGrid)
        '
        'RoutePage
        '
        Me.RoutePage.Name = "RoutePage"
        Me.RoutePage.Text = "خط السير"
        Me.RoutePage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabRouteSvg"))))
        Me.RoutePage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'RouteBar
        '
        Me.RouteBar.Name = "RouteBar"
        Me.RouteBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.RouteBar.Height = 42
        Me.RouteBar.Padding = New System.Windows.Forms.Padding(10, 4, 10, 2)
        Me.RouteBar.ColumnCount = 6
        Me.RouteBar.RowCount = 1
        Me.RouteBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.RouteBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 190.0!))
        Me.RouteBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.RouteBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.RouteBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.RouteBar.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.RouteBar.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        '
        'LblRepUser
        '
        Me.LblRepUser.Name = "LblRepUser"
        Me.LblRepUser.Text = "المندوب :"
        Me.LblRepUser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblRepUser.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblRepUser.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblRepUser.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblRepUser.Appearance.Options.UseTextOptions = True
        '
        'RouteUserEdit
        '
        Me.RouteUserEdit.Name = "RouteUserEdit"
        Me.RouteUserEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RouteUserEdit.Properties.NullText = "اختر المندوب"
        Me.RouteUserEdit.Properties.Buttons.Clear()
        Me.RouteUserEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown)})
        '
        'LblRouteDay
        '
        Me.LblRouteDay.Name = "LblRouteDay"
        Me.LblRouteDay.Text = "اليوم :"
        Me.LblRouteDay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblRouteDay.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LblRouteDay.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblRouteDay.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblRouteDay.Appearance.Options.UseTextOptions = True
        '
        'RouteDayEdit
        '
        Me.RouteDayEdit.Name = "RouteDayEdit"
        Me.RouteDayEdit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RouteDayEdit.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.RouteDayEdit.Properties.DisplayFormat.FormatString = "yyyy/MM/dd"
        Me.RouteDayEdit.Properties.EditMask = "yyyy/MM/dd"
        Me.RouteDayEdit.Properties.VistaDisplayMode = DevExpress.Utils.DefaultBoolean.[True]
        Me.RouteDayEdit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RouteDayEdit.Properties.Buttons.Clear()
        Me.RouteDayEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.DropDown)})
        '
        'BtnRouteShow
        '
        Me.BtnRouteShow.Name = "BtnRouteShow"
        Me.BtnRouteShow.AccessibleName = "عرض"
        Me.BtnRouteShow.Text = "عرض"
        Me.BtnRouteShow.ToolTip = "عرض خط سير المندوب في اليوم المحدد"
        Me.BtnRouteShow.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BtnRouteShow.Margin = New System.Windows.Forms.Padding(6, 3, 0, 3)
        Me.BtnRouteShow.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRouteShow.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnRouteShow.Appearance.Options.UseFont = True
        Me.RouteBar.Controls.Add(Me.LblRepUser, 0, 0)
        Me.RouteBar.Controls.Add(Me.RouteUserEdit, 1, 0)
        Me.RouteBar.Controls.Add(Me.LblRouteDay, 2, 0)
        Me.RouteBar.Controls.Add(Me.RouteDayEdit, 3, 0)
        Me.RouteBar.Controls.Add(Me.BtnRouteShow, 4, 0)
        '
        'RouteSummary
        '
        Me.RouteSummary.Name = "RouteSummary"
        Me.RouteSummary.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.RouteSummary.Height = 28
        Me.RouteSummary.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.RouteSummary.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.RouteSummary.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.RouteSummary.Appearance.Options.UseTextOptions = True
        Me.RouteSummary.Text = "—"
        '
        'RouteGrid
        '
        Me.RouteGrid.Name = "RouteGrid"
        Me.RouteGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RouteGrid.MainView = Me.RouteView
        Me.RouteGrid.ViewCollection.Add(Me.RouteView)
        '
        'RouteView
        '
        Me.RouteView.Name = "RouteView"
        Me.RouteView.GridControl = Me.RouteGrid
        Me.RouteView.OptionsBehavior.AutoPopulateColumns = False
        Me.RouteView.OptionsBehavior.Editable = False
        Me.RouteView.OptionsView.ShowGroupPanel = False
        Me.RouteView.OptionsView.ShowIndicator = False
        Me.RouteView.OptionsView.ColumnAutoWidth = True
        Me.RouteView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.RouteView.OptionsCustomization.AllowGroup = False
        Me.ColR_CheckIn.Name = "ColR_CheckIn"
        Me.ColR_CheckIn.FieldName = "CheckInLocal"
        Me.ColR_CheckIn.Caption = "الوصول"
        Me.ColR_CheckIn.AppearanceCell.Options.UseTextOptions = True
        Me.ColR_CheckIn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColR_CheckIn.AppearanceHeader.Options.UseTextOptions = True
        Me.ColR_CheckIn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColR_CheckIn.Visible = True
        Me.ColR_CheckIn.VisibleIndex = 0
        Me.ColR_CheckIn.Width = 90
        Me.ColR_CheckIn.MinWidth = 80
        Me.ColR_CheckIn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ColR_CheckIn.DisplayFormat.FormatString = "HH:mm"
        Me.ColR_CheckOut.Name = "ColR_CheckOut"
        Me.ColR_CheckOut.FieldName = "CheckOutLocal"
        Me.ColR_CheckOut.Caption = "الانصراف"
        Me.ColR_CheckOut.AppearanceCell.Options.UseTextOptions = True
        Me.ColR_CheckOut.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColR_CheckOut.AppearanceHeader.Options.UseTextOptions = True
        Me.ColR_CheckOut.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColR_CheckOut.Visible = True
        Me.ColR_CheckOut.VisibleIndex = 1
        Me.ColR_CheckOut.Width = 90
        Me.ColR_CheckOut.MinWidth = 80
        Me.ColR_CheckOut.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ColR_CheckOut.DisplayFormat.FormatString = "HH:mm"
        Me.ColR_Minutes.Name = "ColR_Minutes"
        Me.ColR_Minutes.FieldName = "Minutes"
        Me.ColR_Minutes.Caption = "المدة (دقيقة)"
        Me.ColR_Minutes.AppearanceCell.Options.UseTextOptions = True
        Me.ColR_Minutes.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColR_Minutes.AppearanceHeader.Options.UseTextOptions = True
        Me.ColR_Minutes.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColR_Minutes.Visible = True
        Me.ColR_Minutes.VisibleIndex = 2
        Me.ColR_Minutes.Width = 90
        Me.ColR_Minutes.MinWidth = 80
        Me.ColR_Minutes.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.ColR_Minutes.DisplayFormat.FormatString = "n0"
        Me.ColR_PartyName.Name = "ColR_PartyName"
        Me.ColR_PartyName.FieldName = "PartyName"
        Me.ColR_PartyName.Caption = "العميل"
        Me.ColR_PartyName.AppearanceCell.Options.UseTextOptions = True
        Me.ColR_PartyName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColR_PartyName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColR_PartyName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColR_PartyName.Visible = True
        Me.ColR_PartyName.VisibleIndex = 3
        Me.ColR_PartyName.Width = 200
        Me.ColR_PartyName.MinWidth = 120
        Me.ColR_ActivityName.Name = "ColR_ActivityName"
        Me.ColR_ActivityName.FieldName = "ActivityName"
        Me.ColR_ActivityName.Caption = "المتابعة"
        Me.ColR_ActivityName.AppearanceCell.Options.UseTextOptions = True
        Me.ColR_ActivityName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColR_ActivityName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColR_ActivityName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColR_ActivityName.Visible = True
        Me.ColR_ActivityName.VisibleIndex = 4
        Me.ColR_ActivityName.Width = 200
        Me.ColR_ActivityName.MinWidth = 120
        Me.ColR_Distance.Name = "ColR_Distance"
        Me.ColR_Distance.FieldName = "DistanceMeters"
        Me.ColR_Distance.Caption = "المسافة"
        Me.ColR_Distance.AppearanceCell.Options.UseTextOptions = True
        Me.ColR_Distance.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColR_Distance.AppearanceHeader.Options.UseTextOptions = True
        Me.ColR_Distance.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColR_Distance.Visible = True
        Me.ColR_Distance.VisibleIndex = 5
        Me.ColR_Distance.Width = 90
        Me.ColR_Distance.MinWidth = 80
        Me.ColR_Distance.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.ColR_Distance.DisplayFormat.FormatString = "n0"
        Me.ColR_Match.Name = "ColR_Match"
        Me.ColR_Match.FieldName = "MatchText"
        Me.ColR_Match.Caption = "المطابقة"
        Me.ColR_Match.AppearanceCell.Options.UseTextOptions = True
        Me.ColR_Match.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColR_Match.AppearanceHeader.Options.UseTextOptions = True
        Me.ColR_Match.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColR_Match.Visible = True
        Me.ColR_Match.VisibleIndex = 6
        Me.ColR_Match.Width = 110
        Me.ColR_Match.MinWidth = 90
        Me.ColR_HasPhoto.Name = "ColR_HasPhoto"
        Me.ColR_HasPhoto.FieldName = "HasPhoto"
        Me.ColR_HasPhoto.Caption = "صورة"
        Me.ColR_HasPhoto.AppearanceCell.Options.UseTextOptions = True
        Me.ColR_HasPhoto.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColR_HasPhoto.AppearanceHeader.Options.UseTextOptions = True
        Me.ColR_HasPhoto.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColR_HasPhoto.Visible = True
        Me.ColR_HasPhoto.VisibleIndex = 7
        Me.ColR_HasPhoto.Width = 70
        Me.ColR_HasPhoto.MinWidth = 60
        Me.ColR_Lat.Name = "ColR_Lat"
        Me.ColR_Lat.FieldName = "Lat"
        Me.ColR_Lat.Visible = False
        Me.ColR_Lng.Name = "ColR_Lng"
        Me.ColR_Lng.FieldName = "Lng"
        Me.ColR_Lng.Visible = False
        Me.ColR_ActivityId.Name = "ColR_ActivityId"
        Me.ColR_ActivityId.FieldName = "ActivityId"
        Me.ColR_ActivityId.Visible = False
        Me.ColR_CrmPartyId.Name = "ColR_CrmPartyId"
        Me.ColR_CrmPartyId.FieldName = "CrmPartyId"
        Me.ColR_CrmPartyId.Visible = False
        Me.RouteView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColR_CheckIn, Me.ColR_CheckOut, Me.ColR_Minutes, Me.ColR_PartyName, Me.ColR_ActivityName, Me.ColR_Distance, Me.ColR_Match, Me.ColR_HasPhoto, Me.ColR_Lat, Me.ColR_Lng, Me.ColR_ActivityId, Me.ColR_CrmPartyId})
        Me.RoutePage.Controls.Add(Me.RouteGrid)
        Me.RoutePage.Controls.Add(Me.RouteSummary)
        Me.RoutePage.Controls.Add(Me.RouteBar)
        '
        'CollectionsPage
        '
        Me.CollectionsPage.Name = "CollectionsPage"
        Me.CollectionsPage.Text = "الاستحقاقات"
        Me.CollectionsPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabCollectionsSvg"))))
        Me.CollectionsPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'CollectionsGrid
        '
        Me.CollectionsGrid.Name = "CollectionsGrid"
        Me.CollectionsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CollectionsGrid.MainView = Me.CollectionsView
        Me.CollectionsGrid.ViewCollection.Add(Me.CollectionsView)
        '
        'CollectionsView
        '
        Me.CollectionsView.Name = "CollectionsView"
        Me.CollectionsView.GridControl = Me.CollectionsGrid
        Me.CollectionsView.OptionsBehavior.AutoPopulateColumns = False
        Me.CollectionsView.OptionsBehavior.Editable = False
        Me.CollectionsView.OptionsView.ShowGroupPanel = False
        Me.CollectionsView.OptionsView.ShowIndicator = False
        Me.CollectionsView.OptionsView.ColumnAutoWidth = True
        Me.CollectionsView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.CollectionsView.OptionsCustomization.AllowGroup = False
        Me.ColL_PartyName.Name = "ColL_PartyName"
        Me.ColL_PartyName.FieldName = "PartyName"
        Me.ColL_PartyName.Caption = "العميل"
        Me.ColL_PartyName.AppearanceCell.Options.UseTextOptions = True
        Me.ColL_PartyName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColL_PartyName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColL_PartyName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColL_PartyName.Visible = True
        Me.ColL_PartyName.VisibleIndex = 0
        Me.ColL_PartyName.Width = 200
        Me.ColL_PartyName.MinWidth = 120
        Me.ColL_OwnerName.Name = "ColL_OwnerName"
        Me.ColL_OwnerName.FieldName = "OwnerName"
        Me.ColL_OwnerName.Caption = "المسؤول"
        Me.ColL_OwnerName.AppearanceCell.Options.UseTextOptions = True
        Me.ColL_OwnerName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColL_OwnerName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColL_OwnerName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColL_OwnerName.Visible = True
        Me.ColL_OwnerName.VisibleIndex = 1
        Me.ColL_OwnerName.Width = 120
        Me.ColL_OwnerName.MinWidth = 90
        Me.ColL_CurrName.Name = "ColL_CurrName"
        Me.ColL_CurrName.FieldName = "CurrName"
        Me.ColL_CurrName.Caption = "العملة"
        Me.ColL_CurrName.AppearanceCell.Options.UseTextOptions = True
        Me.ColL_CurrName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColL_CurrName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColL_CurrName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColL_CurrName.Visible = True
        Me.ColL_CurrName.VisibleIndex = 2
        Me.ColL_CurrName.Width = 80
        Me.ColL_CurrName.MinWidth = 70
        Me.ColL_Balance.Name = "ColL_Balance"
        Me.ColL_Balance.FieldName = "Balance"
        Me.ColL_Balance.Caption = "الرصيد"
        Me.ColL_Balance.AppearanceCell.Options.UseTextOptions = True
        Me.ColL_Balance.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColL_Balance.AppearanceHeader.Options.UseTextOptions = True
        Me.ColL_Balance.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColL_Balance.Visible = True
        Me.ColL_Balance.VisibleIndex = 3
        Me.ColL_Balance.Width = 110
        Me.ColL_Balance.MinWidth = 90
        Me.ColL_Balance.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.ColL_Balance.DisplayFormat.FormatString = "n3"
        Me.ColL_LastInvoice.Name = "ColL_LastInvoice"
        Me.ColL_LastInvoice.FieldName = "LastInvoiceDate"
        Me.ColL_LastInvoice.Caption = "آخر فاتورة"
        Me.ColL_LastInvoice.AppearanceCell.Options.UseTextOptions = True
        Me.ColL_LastInvoice.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColL_LastInvoice.AppearanceHeader.Options.UseTextOptions = True
        Me.ColL_LastInvoice.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColL_LastInvoice.Visible = True
        Me.ColL_LastInvoice.VisibleIndex = 4
        Me.ColL_LastInvoice.Width = 100
        Me.ColL_LastInvoice.MinWidth = 90
        Me.ColL_LastInvoice.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ColL_LastInvoice.DisplayFormat.FormatString = "yyyy/MM/dd"
        Me.ColL_CreditDays.Name = "ColL_CreditDays"
        Me.ColL_CreditDays.FieldName = "CreditDays"
        Me.ColL_CreditDays.Caption = "أيام الائتمان"
        Me.ColL_CreditDays.AppearanceCell.Options.UseTextOptions = True
        Me.ColL_CreditDays.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColL_CreditDays.AppearanceHeader.Options.UseTextOptions = True
        Me.ColL_CreditDays.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColL_CreditDays.Visible = True
        Me.ColL_CreditDays.VisibleIndex = 5
        Me.ColL_CreditDays.Width = 90
        Me.ColL_CreditDays.MinWidth = 80
        Me.ColL_DueDate.Name = "ColL_DueDate"
        Me.ColL_DueDate.FieldName = "DueDate"
        Me.ColL_DueDate.Caption = "الاستحقاق التقديري"
        Me.ColL_DueDate.AppearanceCell.Options.UseTextOptions = True
        Me.ColL_DueDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColL_DueDate.AppearanceHeader.Options.UseTextOptions = True
        Me.ColL_DueDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColL_DueDate.Visible = True
        Me.ColL_DueDate.VisibleIndex = 6
        Me.ColL_DueDate.Width = 110
        Me.ColL_DueDate.MinWidth = 100
        Me.ColL_DueDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ColL_DueDate.DisplayFormat.FormatString = "yyyy/MM/dd"
        Me.ColL_DaysLate.Name = "ColL_DaysLate"
        Me.ColL_DaysLate.FieldName = "DaysLate"
        Me.ColL_DaysLate.Caption = "أيام التأخر"
        Me.ColL_DaysLate.AppearanceCell.Options.UseTextOptions = True
        Me.ColL_DaysLate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColL_DaysLate.AppearanceHeader.Options.UseTextOptions = True
        Me.ColL_DaysLate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColL_DaysLate.Visible = True
        Me.ColL_DaysLate.VisibleIndex = 7
        Me.ColL_DaysLate.Width = 90
        Me.ColL_DaysLate.MinWidth = 80
        Me.ColL_Promised.Name = "ColL_Promised"
        Me.ColL_Promised.FieldName = "PromisedPayDate"
        Me.ColL_Promised.Caption = "وعد السداد"
        Me.ColL_Promised.AppearanceCell.Options.UseTextOptions = True
        Me.ColL_Promised.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColL_Promised.AppearanceHeader.Options.UseTextOptions = True
        Me.ColL_Promised.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColL_Promised.Visible = True
        Me.ColL_Promised.VisibleIndex = 8
        Me.ColL_Promised.Width = 100
        Me.ColL_Promised.MinWidth = 90
        Me.ColL_Promised.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ColL_Promised.DisplayFormat.FormatString = "yyyy/MM/dd"
        Me.ColL_OpenCollection.Name = "ColL_OpenCollection"
        Me.ColL_OpenCollection.FieldName = "OpenCollectionActivity"
        Me.ColL_OpenCollection.Caption = "متابعة التحصيل"
        Me.ColL_OpenCollection.AppearanceCell.Options.UseTextOptions = True
        Me.ColL_OpenCollection.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColL_OpenCollection.AppearanceHeader.Options.UseTextOptions = True
        Me.ColL_OpenCollection.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColL_OpenCollection.Visible = True
        Me.ColL_OpenCollection.VisibleIndex = 9
        Me.ColL_OpenCollection.Width = 190
        Me.ColL_OpenCollection.MinWidth = 120
        Me.ColL_CrmPartyId.Name = "ColL_CrmPartyId"
        Me.ColL_CrmPartyId.FieldName = "CrmPartyId"
        Me.ColL_CrmPartyId.Visible = False
        Me.ColL_CardPartyId.Name = "ColL_CardPartyId"
        Me.ColL_CardPartyId.FieldName = "CardPartyId"
        Me.ColL_CardPartyId.Visible = False
        Me.CollectionsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColL_PartyName, Me.ColL_OwnerName, Me.ColL_CurrName, Me.ColL_Balance, Me.ColL_LastInvoice, Me.ColL_CreditDays, Me.ColL_DueDate, Me.ColL_DaysLate, Me.ColL_Promised, Me.ColL_OpenCollection, Me.ColL_CrmPartyId, Me.ColL_CardPartyId})
        Me.CollectionsPage.Controls.Add(Me.CollectionsGrid)
        '
        'TeamPage
        '
        Me.TeamPage.Name = "TeamPage"
        Me.TeamPage.Text = "الفريق"
        Me.TeamPage.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("TabTeamSvg"))))
        Me.TeamPage.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        '
        'TeamGrid
        '
        Me.TeamGrid.Name = "TeamGrid"
        Me.TeamGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TeamGrid.MainView = Me.TeamView
        Me.TeamGrid.ViewCollection.Add(Me.TeamView)
        '
        'TeamView
        '
        Me.TeamView.Name = "TeamView"
        Me.TeamView.GridControl = Me.TeamGrid
        Me.TeamView.OptionsBehavior.AutoPopulateColumns = False
        Me.TeamView.OptionsBehavior.Editable = False
        Me.TeamView.OptionsView.ShowGroupPanel = False
        Me.TeamView.OptionsView.ShowIndicator = False
        Me.TeamView.OptionsView.ColumnAutoWidth = True
        Me.TeamView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.TeamView.OptionsCustomization.AllowGroup = False
        Me.ColT_OwnerName.Name = "ColT_OwnerName"
        Me.ColT_OwnerName.FieldName = "OwnerName"
        Me.ColT_OwnerName.Caption = "المندوب"
        Me.ColT_OwnerName.AppearanceCell.Options.UseTextOptions = True
        Me.ColT_OwnerName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColT_OwnerName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColT_OwnerName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColT_OwnerName.Visible = True
        Me.ColT_OwnerName.VisibleIndex = 0
        Me.ColT_OwnerName.Width = 170
        Me.ColT_OwnerName.MinWidth = 120
        Me.ColT_DueToday.Name = "ColT_DueToday"
        Me.ColT_DueToday.FieldName = "DueToday"
        Me.ColT_DueToday.Caption = "اليوم"
        Me.ColT_DueToday.AppearanceCell.Options.UseTextOptions = True
        Me.ColT_DueToday.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColT_DueToday.AppearanceHeader.Options.UseTextOptions = True
        Me.ColT_DueToday.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColT_DueToday.Visible = True
        Me.ColT_DueToday.VisibleIndex = 1
        Me.ColT_DueToday.Width = 90
        Me.ColT_DueToday.MinWidth = 80
        Me.ColT_DoneToday.Name = "ColT_DoneToday"
        Me.ColT_DoneToday.FieldName = "DoneToday"
        Me.ColT_DoneToday.Caption = "تم اليوم"
        Me.ColT_DoneToday.AppearanceCell.Options.UseTextOptions = True
        Me.ColT_DoneToday.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColT_DoneToday.AppearanceHeader.Options.UseTextOptions = True
        Me.ColT_DoneToday.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColT_DoneToday.Visible = True
        Me.ColT_DoneToday.VisibleIndex = 2
        Me.ColT_DoneToday.Width = 90
        Me.ColT_DoneToday.MinWidth = 80
        Me.ColT_Overdue.Name = "ColT_Overdue"
        Me.ColT_Overdue.FieldName = "Overdue"
        Me.ColT_Overdue.Caption = "متأخر"
        Me.ColT_Overdue.AppearanceCell.Options.UseTextOptions = True
        Me.ColT_Overdue.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColT_Overdue.AppearanceHeader.Options.UseTextOptions = True
        Me.ColT_Overdue.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColT_Overdue.Visible = True
        Me.ColT_Overdue.VisibleIndex = 3
        Me.ColT_Overdue.Width = 90
        Me.ColT_Overdue.MinWidth = 80
        Me.ColT_VisitsToday.Name = "ColT_VisitsToday"
        Me.ColT_VisitsToday.FieldName = "VisitsToday"
        Me.ColT_VisitsToday.Caption = "زيارات اليوم"
        Me.ColT_VisitsToday.AppearanceCell.Options.UseTextOptions = True
        Me.ColT_VisitsToday.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColT_VisitsToday.AppearanceHeader.Options.UseTextOptions = True
        Me.ColT_VisitsToday.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColT_VisitsToday.Visible = True
        Me.ColT_VisitsToday.VisibleIndex = 4
        Me.ColT_VisitsToday.Width = 100
        Me.ColT_VisitsToday.MinWidth = 90
        Me.ColT_OpenCollections.Name = "ColT_OpenCollections"
        Me.ColT_OpenCollections.FieldName = "OpenCollections"
        Me.ColT_OpenCollections.Caption = "تحصيل مفتوح"
        Me.ColT_OpenCollections.AppearanceCell.Options.UseTextOptions = True
        Me.ColT_OpenCollections.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColT_OpenCollections.AppearanceHeader.Options.UseTextOptions = True
        Me.ColT_OpenCollections.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColT_OpenCollections.Visible = True
        Me.ColT_OpenCollections.VisibleIndex = 5
        Me.ColT_OpenCollections.Width = 100
        Me.ColT_OpenCollections.MinWidth = 90
        Me.ColT_LastActivity.Name = "ColT_LastActivity"
        Me.ColT_LastActivity.FieldName = "LastActivityUtc"
        Me.ColT_LastActivity.Caption = "آخر نشاط"
        Me.ColT_LastActivity.AppearanceCell.Options.UseTextOptions = True
        Me.ColT_LastActivity.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColT_LastActivity.AppearanceHeader.Options.UseTextOptions = True
        Me.ColT_LastActivity.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColT_LastActivity.Visible = True
        Me.ColT_LastActivity.VisibleIndex = 6
        Me.ColT_LastActivity.Width = 130
        Me.ColT_LastActivity.MinWidth = 110
        Me.ColT_UserNo.Name = "ColT_UserNo"
        Me.ColT_UserNo.FieldName = "UserNo"
        Me.ColT_UserNo.Visible = False
        Me.TeamView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColT_OwnerName, Me.ColT_DueToday, Me.ColT_DoneToday, Me.ColT_Overdue, Me.ColT_VisitsToday, Me.ColT_OpenCollections, Me.ColT_LastActivity, Me.ColT_UserNo})
        Me.TeamPage.Controls.Add(Me.TeamGrid)
        '
        'Tabs
        '
        Me.Tabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.DuePage, Me.OverduePage, Me.NewPartiesPage, Me.OpenCasesPage, Me.NoNextPage, Me.AssignedPage, Me.RoutePage, Me.CollectionsPage, Me.TeamPage})
        Me.Tabs.SelectedTabPage = Me.DuePage
        Me.Tabs.Name = "Tabs"
        Me.Tabs.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        Me.Body.Controls.Add(Me.Tabs)
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New System.Windows.Forms.Padding(4)
        Me.Commands.ColumnCount = 16
        Me.Commands.RowCount = 1
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.Commands.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'BtnDone
        '
        Me.BtnDone.Name = "BtnDone"
        Me.BtnDone.AccessibleName = "تم"
        Me.BtnDone.Text = "تم"
        Me.BtnDone.ToolTip = "فتح المتابعة المحددة لتوثيق حالتها ونتيجتها"
        Me.BtnDone.Size = New System.Drawing.Size(102, 41)
        Me.BtnDone.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnDone.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDone.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnDone.Appearance.Options.UseFont = True
        Me.BtnDone.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnDoneSvg"))))
        Me.BtnDone.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnDone.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        '
        'BtnPostpone
        '
        Me.BtnPostpone.Name = "BtnPostpone"
        Me.BtnPostpone.AccessibleName = "تأجيل"
        Me.BtnPostpone.Text = "تأجيل"
        Me.BtnPostpone.ToolTip = "تأجيل المتابعة المحددة إلى موعد جديد مع توثيق السبب"
        Me.BtnPostpone.Size = New System.Drawing.Size(102, 41)
        Me.BtnPostpone.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnPostpone.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPostpone.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnPostpone.Appearance.Options.UseFont = True
        Me.BtnPostpone.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnPostponeSvg"))))
        Me.BtnPostpone.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnPostpone.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        '
        'BtnMaps
        '
        Me.BtnMaps.Name = "BtnMaps"
        Me.BtnMaps.AccessibleName = "فتح في الخرائط"
        Me.BtnMaps.Text = "الخرائط"
        Me.BtnMaps.ToolTip = "فتح موقع زيارة الصف المحدد في خرائط جوجل — في تبويب خط السير فقط"
        Me.BtnMaps.Size = New System.Drawing.Size(102, 41)
        Me.BtnMaps.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnMaps.Visible = False
        Me.BtnMaps.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnMaps.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnMaps.Appearance.Options.UseFont = True
        Me.BtnMaps.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnMapsSvg"))))
        Me.BtnMaps.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnMaps.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        '
        'BtnPrintRoute
        '
        Me.BtnPrintRoute.Name = "BtnPrintRoute"
        Me.BtnPrintRoute.AccessibleName = "طباعة خط السير"
        Me.BtnPrintRoute.Text = "طباعة السير"
        Me.BtnPrintRoute.ToolTip = "طباعة تقرير زيارات المندوب في اليوم المعروض — في تبويب خط السير فقط"
        Me.BtnPrintRoute.Size = New System.Drawing.Size(102, 41)
        Me.BtnPrintRoute.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnPrintRoute.Visible = False
        Me.BtnPrintRoute.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrintRoute.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnPrintRoute.Appearance.Options.UseFont = True
        Me.BtnPrintRoute.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnPrintRouteSvg"))))
        Me.BtnPrintRoute.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnPrintRoute.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        '
        'BtnReminder
        '
        Me.BtnReminder.Name = "BtnReminder"
        Me.BtnReminder.AccessibleName = "تذكير بالسداد"
        Me.BtnReminder.Text = "تذكير بالسداد"
        Me.BtnReminder.ToolTip = "تسجيل وعد السداد المتفق مع العميل وإنشاء متابعة تحصيل لمسؤله — في تبويب الاستحقاقات فقط"
        Me.BtnReminder.Size = New System.Drawing.Size(102, 41)
        Me.BtnReminder.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnReminder.Visible = False
        Me.BtnReminder.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnReminder.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnReminder.Appearance.Options.UseFont = True
        Me.BtnReminder.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnReminderSvg"))))
        Me.BtnReminder.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnReminder.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        '
        'BtnWhatsApp
        '
        Me.BtnWhatsApp.Name = "BtnWhatsApp"
        Me.BtnWhatsApp.AccessibleName = "واتساب"
        Me.BtnWhatsApp.Text = "واتساب"
        Me.BtnWhatsApp.ToolTip = "تحرير رسالة واتساب لعميل السجل المحدد"
        Me.BtnWhatsApp.Size = New System.Drawing.Size(102, 41)
        Me.BtnWhatsApp.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnWhatsApp.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnWhatsApp.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnWhatsApp.Appearance.Options.UseFont = True
        Me.BtnWhatsApp.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnWhatsAppSvg"))))
        Me.BtnWhatsApp.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnWhatsApp.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        '
        'BtnOpenFile
        '
        Me.BtnOpenFile.Name = "BtnOpenFile"
        Me.BtnOpenFile.AccessibleName = "فتح الملف"
        Me.BtnOpenFile.Text = "فتح الملف"
        Me.BtnOpenFile.ToolTip = "فتح ملف العميل الكامل للسجل المحدد"
        Me.BtnOpenFile.Size = New System.Drawing.Size(102, 41)
        Me.BtnOpenFile.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnOpenFile.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnOpenFile.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnOpenFile.Appearance.Options.UseFont = True
        Me.BtnOpenFile.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnOpenFileSvg"))))
        Me.BtnOpenFile.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnOpenFile.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        '
        'BtnNew
        '
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.AccessibleName = "جديد"
        Me.BtnNew.Text = "جديد"
        Me.BtnNew.ToolTip = "إضافة متابعة جديدة"
        Me.BtnNew.Size = New System.Drawing.Size(102, 41)
        Me.BtnNew.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnNew.Appearance.Options.UseFont = True
        Me.BtnNew.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnNewSvg"))))
        Me.BtnNew.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        '
        'BtnAssign
        '
        Me.BtnAssign.Name = "BtnAssign"
        Me.BtnAssign.AccessibleName = "تكليف"
        Me.BtnAssign.Text = "تكليف"
        Me.BtnAssign.ToolTip = "إنشاء متابعة لمندوب على عميل الصف المحدد (أو عملاء تختارهم) ويصله تنبيه فورًا — لمديري علاقات العملاء"
        Me.BtnAssign.Size = New System.Drawing.Size(102, 41)
        Me.BtnAssign.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnAssign.Visible = False
        Me.BtnAssign.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAssign.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnAssign.Appearance.Options.UseFont = True
        Me.BtnAssign.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnAssignSvg"))))
        Me.BtnAssign.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnAssign.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        '
        'BtnDeals
        '
        Me.BtnDeals.Name = "BtnDeals"
        Me.BtnDeals.AccessibleName = "الفرص"
        Me.BtnDeals.Text = "الفرص"
        Me.BtnDeals.ToolTip = "فتح لوحة فرص علاقات العملاء"
        Me.BtnDeals.Size = New System.Drawing.Size(102, 41)
        Me.BtnDeals.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnDeals.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDeals.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnDeals.Appearance.Options.UseFont = True
        Me.BtnDeals.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnDealsSvg"))))
        Me.BtnDeals.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnDeals.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        '
        'BtnCases
        '
        Me.BtnCases.Name = "BtnCases"
        Me.BtnCases.AccessibleName = "خدمة العملاء"
        Me.BtnCases.Text = "الخدمة"
        Me.BtnCases.ToolTip = "فتح شاشة طلبات خدمة العملاء"
        Me.BtnCases.Size = New System.Drawing.Size(102, 41)
        Me.BtnCases.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnCases.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnCases.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnCases.Appearance.Options.UseFont = True
        Me.BtnCases.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnCasesSvg"))))
        Me.BtnCases.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnCases.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        '
        'BtnSettings
        '
        Me.BtnSettings.Name = "BtnSettings"
        Me.BtnSettings.AccessibleName = "إعدادات"
        Me.BtnSettings.Text = "إعدادات"
        Me.BtnSettings.ToolTip = "إعدادات علاقات العملاء وقوالبها — لمديري علاقات العملاء"
        Me.BtnSettings.Size = New System.Drawing.Size(102, 41)
        Me.BtnSettings.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnSettings.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSettings.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnSettings.Appearance.Options.UseFont = True
        Me.BtnSettings.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnSettingsSvg"))))
        Me.BtnSettings.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnSettings.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        '
        'BtnExport
        '
        Me.BtnExport.Name = "BtnExport"
        Me.BtnExport.AccessibleName = "تصدير"
        Me.BtnExport.Text = "تصدير"
        Me.BtnExport.ToolTip = "تصدير القائمة المعروضة إلى Excel — يتطلب صلاحية التصدير"
        Me.BtnExport.Size = New System.Drawing.Size(102, 41)
        Me.BtnExport.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnExport.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnExport.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnExport.Appearance.Options.UseFont = True
        Me.BtnExport.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnExportSvg"))))
        Me.BtnExport.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnExport.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        '
        'BtnRefresh
        '
        Me.BtnRefresh.Name = "BtnRefresh"
        Me.BtnRefresh.AccessibleName = "تحديث"
        Me.BtnRefresh.Text = "تحديث"
        Me.BtnRefresh.ToolTip = "إعادة تحميل قوائم اليوم (F5)"
        Me.BtnRefresh.Size = New System.Drawing.Size(102, 41)
        Me.BtnRefresh.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnRefresh.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRefresh.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnRefresh.Appearance.Options.UseFont = True
        Me.BtnRefresh.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnRefreshSvg"))))
        Me.BtnRefresh.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnRefresh.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        '
        'BtnClose
        '
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.AccessibleName = "إغلاق"
        Me.BtnClose.Text = "إغلاق"
        Me.BtnClose.ToolTip = "إغلاق الشاشة (Esc)"
        Me.BtnClose.Size = New System.Drawing.Size(102, 41)
        Me.BtnClose.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnClose.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnClose.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnClose.Appearance.Options.UseFont = True
        Me.BtnClose.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString("BtnCloseSvg"))))
        Me.BtnClose.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnClose.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        Me.Commands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Commands.Controls.Add(Me.BtnClose, 1, 0)
        Me.Commands.Controls.Add(Me.BtnRefresh, 2, 0)
        Me.Commands.Controls.Add(Me.BtnExport, 3, 0)
        Me.Commands.Controls.Add(Me.BtnSettings, 4, 0)
        Me.Commands.Controls.Add(Me.BtnCases, 5, 0)
        Me.Commands.Controls.Add(Me.BtnDeals, 6, 0)
        Me.Commands.Controls.Add(Me.BtnAssign, 7, 0)
        Me.Commands.Controls.Add(Me.BtnNew, 8, 0)
        Me.Commands.Controls.Add(Me.BtnOpenFile, 9, 0)
        Me.Commands.Controls.Add(Me.BtnWhatsApp, 10, 0)
        Me.Commands.Controls.Add(Me.BtnReminder, 11, 0)
        Me.Commands.Controls.Add(Me.BtnPrintRoute, 12, 0)
        Me.Commands.Controls.Add(Me.BtnMaps, 13, 0)
        Me.Commands.Controls.Add(Me.BtnPostpone, 14, 0)
        Me.Commands.Controls.Add(Me.BtnDone, 15, 0)
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "يُجهّز عملي اليوم..."
        '
        'RefreshTimer
        '
        Me.RefreshTimer.Interval = 60000
        '
        'FrmCrmToday
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1230, 700)
        Me.MinimumSize = New System.Drawing.Size(1200, 620)
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.OS_png
        Me.KeyPreview = True
        Me.Name = "FrmCrmToday"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "علاقات العملاء | عملي اليوم"
        Me.Commands.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        CType(Me.AssignedView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AssignedGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.AssignedPage.ResumeLayout(False)
        CType(Me.TeamView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TeamGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TeamPage.ResumeLayout(False)
        CType(Me.CollectionsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CollectionsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CollectionsPage.ResumeLayout(False)
        CType(Me.RouteView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RouteGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RouteBar.ResumeLayout(False)
        CType(Me.RouteDayEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RouteUserEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RoutePage.ResumeLayout(False)
        CType(Me.NoNextView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NoNextGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.NoNextPage.ResumeLayout(False)
        CType(Me.OpenCasesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OpenCasesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.OpenCasesPage.ResumeLayout(False)
        CType(Me.NewPartiesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NewPartiesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.NewPartiesPage.ResumeLayout(False)
        CType(Me.OverdueView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OverdueGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.OverduePage.ResumeLayout(False)
        CType(Me.DueView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DueGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DuePage.ResumeLayout(False)
        Me.Tabs.ResumeLayout(False)
        CType(Me.Tabs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
