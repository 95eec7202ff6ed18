' Shows a grid of work-order records with date, state, cost-center, project and branch filters,
' and opens a chosen record on double-click. On load it formats the columns, applies the user's
' cost-center default and permissions, attaches a saved column plan and a report shell, clears the
' selection properties, then runs the search. The column plan and shell are built on first use and
' cached in fields, so EnsureReportShell must run before `_shell` is read. The new button puts the
' filters back to their defaults, and BuildPrintFrame makes the print header from the shell's
' filters.
Imports DevExpress.Spreadsheet
Imports DevExpress.DataAccess.Native
Imports DevExpress.XtraPrinting.Native

Partial Public Class FrmGarmetraAmalHaraka
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Properties"
    ''' <summary>
    ''' Binds a result table inside Begin/EndDataUpdate so the view repaints once. Auto row height
    ''' and best-fit measure every row, so both turn on only when the row count is at or under
    ''' ReportGridAutoLayoutRowLimit. A Nothing table counts as zero rows, which keeps auto layout
    ''' on.
    ''' </summary>
    Private Sub BindReportGrid(ByVal table As DataTable)
        GridView1.BeginDataUpdate()
        Try
            Me.GridControl1.DataSource = table
            Dim reportRows As Integer = If(table Is Nothing, 0, table.Rows.Count)
            Me.GridView1.OptionsView.RowAutoHeight = reportRows <= ReportGridAutoLayoutRowLimit
            If reportRows <= ReportGridAutoLayoutRowLimit Then Me.GridView1.BestFitColumns()
        Finally
            ' Runs in Finally so the view is unlocked even when binding throws; otherwise the grid
            ' would stop repainting.
            GridView1.EndDataUpdate()
        End Try
    End Sub
    ''' <summary>
    ''' Stored as Object with no conversion, so callers get back exactly what they set.
    ''' </summary>
    Private _DocumentTypeNumber As Object
    Public Property DocumentTypeNumber() As Object
        Get
            Return _DocumentTypeNumber
        End Get
        Set(ByVal Value As Object)
            _DocumentTypeNumber = Value
        End Set
    End Property
    Public Property TempGarmetraAmalID() As Long
        Get
            Return _TempGarmetraAmalID
        End Get
        Set(ByVal Value As Long)
            _TempGarmetraAmalID = Value
        End Set
    End Property
    Public Property TempDocumentType() As Long
        Get
            Return _TempDocumentType
        End Get
        Set(ByVal Value As Long)
            _TempDocumentType = Value
        End Set
    End Property
    Public Property TempGarmetraAmalState() As Integer
        Get
            Return _TempGarmetraAmalState
        End Get
        Set(ByVal Value As Integer)
            _TempGarmetraAmalState = Value
        End Set
    End Property
    Public Property TempGarmetraAmalName() As String
        Get
            Return _TempGarmetraAmalName
        End Get
        Set(ByVal Value As String)
            _TempGarmetraAmalName = Value
        End Set
    End Property
    Private _TaslemFatora As Boolean
    Property TaslemFatora() As Boolean
        Get
            Return _TaslemFatora
        End Get
        Set(ByVal value As Boolean)
            _TaslemFatora = value
        End Set
    End Property
    ''' <summary>
    ''' Creates the shell binder only on the first call and commits it to GridControl1. Later calls
    ''' reuse the same instance.
    ''' </summary>
    Private Sub EnsureReportShell()
        If _shell Is Nothing Then
            _shell = New SilaReportShellBinder(Me, ReportFilterRoot, ReportDrawerRoot, ReportAdvancedSummary, ReportFilterDrawer, BtnReportFilters, BtnPinReportFilters, ReportDrawerLayout, ReportFilterLayout, BtnSearch, PanelControl1, Nothing, Nothing, Nothing, Nothing)
            _shell.CommitOnBind(GridControl1)
        End If
    End Sub
    ''' <summary>
    ''' The shell gets the first chance at each command key, and True stops further handling.
    ''' EnsureReportShell runs first so `_shell` is never Nothing here, whatever the order of
    ''' events.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        EnsureReportShell()
        If _shell.HandleCommandKey(keyData, ActiveControl) Then Return True
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
#End Region

#Region "Form"

#Region "Load"

    Private Sub FrmGarmetraAmalHaraka_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.GridView1.OptionsView.RowAutoHeight = True
        ' Each column gets word wrap and its own memo editor, so multi-line text shows fully while
        ' RowAutoHeight is on.
        For Each column As DevExpress.XtraGrid.Columns.GridColumn In GridView1.Columns
            Dim col As DevExpress.XtraGrid.Columns.GridColumn = Me.GridView1.Columns.ColumnByName(column.Name)
            col.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
            Dim memoEdit As New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
            col.ColumnEdit = memoEdit
        Next
        With Me.GridView1.Columns.ColumnByName(colDocumentDate.Name)
            .DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
            .DisplayFormat.FormatString = SysDateFormat
        End With

        ' Forces the grid to initialize so its columns exist before the dimension filters and
        ' column plan below act on them.
        GridControl1.ForceInitialize()
        ' A nonzero TreeCostID on the user pre-fills the cost-center filter, and its name is
        ' looked up from that ID.
        If Not IsNothing(UserDr) AndAlso UserDr("TreeCostID") <> 0 Then
            TreeCostID.Text = UserDr("TreeCostID")
            TreeCostName.Text = OBJ.GetValue("SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=" & UserDr("TreeCostID"), "TreeCostName")
        End If

        ' The filter is locked when the user lacks cost-center screen access or ChangeTreeCost is
        ' 0. With no user row, only FormAccess decides.
        If FormAccess("مراكز التكلفة", False) = False OrElse (Not IsNothing(UserDr) AndAlso UserDr("ChangeTreeCost") = 0) Then
            TreeCostName.Enabled = False
        Else
            TreeCostName.Enabled = True
        End If

        SilaReportDimensions.ApplyCostCenterLayoutFilter(TreeCostID, TreeCostName, ReportLayoutTreeCostName)
        SilaDimensionUi.ApplyProjectLayoutFilter(ProjectID, ProjectName, ReportLayoutProjectName)
        SilaDimensionUi.ApplyBranchLayoutFilter(BranchID, BranchName, ReportLayoutBranchName)
        SilaReportDimensions.ApplyDimensionColumns(GridView1, {colTreeCostName}, {colProjectName}, Nothing, {colBranchName})

        ' The first ColumnPlan call attaches the plan. The rules then re-hide money columns, so a
        ' saved layout cannot bring them back, and only after that is the column order applied.
        ColumnPlan()
        EnforceGarmetraAmalColumnRules()
        ColumnPlan().ApplyOrder()

        EnsureReportShell()

        ' Clears the selection properties before the first search.
        TempGarmetraAmalID = 0
        TempDocumentType = 0
        TempGarmetraAmalState = 0
        TempGarmetraAmalName = ""

        ' Runs the search at once with the default filters, so the grid is filled on open.
        BtnSearch_Click(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Attaches the plan once with ColumnLayoutVersion and callbacks for order, old-layout
    ''' defaults, visibility rules and print weights, then returns the cached plan.
    ''' </summary>
    Private Function ColumnPlan() As VelratoReportColumnPlan
        If _columnPlan Is Nothing Then
            _columnPlan = VelratoReportColumnPlan.Attach(Me, GridView1, ColumnLayoutVersion, AddressOf GarmetraAmalColumnOrder, AddressOf GarmetraAmalDefaultsForOldLayout, AddressOf EnforceGarmetraAmalColumnRules, AddressOf GarmetraAmalPrintWeight)
        End If
        Return _columnPlan
    End Function

    Private Function GarmetraAmalColumnOrder() As DevExpress.XtraGrid.Columns.GridColumn()
        Return {colDocumentDate, colDocumentNo, colGarmetraAmalName, colTreeName, colTreeCostName, colProjectName, colBranchName, colGarmetraAmalStateName, colFatoraAlsafy, colMawadMobashra, colAmalMobasher, colCostEdafy, colAlRebah}
    End Function

    Private Sub EnforceGarmetraAmalColumnRules()
        ' ShowSarPay = 0 hides the four cost and profit columns. Nothing here makes them visible
        ' again, and with no user row nothing is hidden.
        If Not IsNothing(UserDr) AndAlso UserDr("ShowSarPay") = 0 Then
            For Each col As DevExpress.XtraGrid.Columns.GridColumn In {colMawadMobashra, colAmalMobasher, colCostEdafy, colAlRebah}
                col.Visible = False
            Next
        End If
    End Sub

    ''' <summary>
    ''' Hides the ID and description columns and shows the ten core columns. Cost-center, project
    ''' and branch columns are left as they are.
    ''' </summary>
    Private Sub GarmetraAmalDefaultsForOldLayout()
        colGarmetraAmalID.Visible = False
        colAmarAmalWasf.Visible = False
        For Each col As DevExpress.XtraGrid.Columns.GridColumn In {colDocumentDate, colDocumentNo, colGarmetraAmalName, colTreeName, colGarmetraAmalStateName, colFatoraAlsafy, colMawadMobashra, colAmalMobasher, colCostEdafy, colAlRebah}
            col.Visible = True
        Next
    End Sub

    ''' <summary>
    ''' Gives each column a relative print width by field name. For example, DocumentNo gets 80, and
    ''' a field not listed, such as FatoraAlsafy, gets 90.
    ''' </summary>
    Private Shared Function GarmetraAmalPrintWeight(ByVal column As DevExpress.XtraGrid.Columns.GridColumn) As Integer
        Select Case column.FieldName
            Case "GarmetraAmalName", "TreeName" : Return 190
            Case "TreeCostName", "ProjectName", "BranchName" : Return 110
            Case "DocumentDate" : Return 100
            Case "DocumentNo" : Return 80
            Case "GarmetraAmalStateName" : Return 100
            Case Else : Return 90
        End Select
    End Function

    Private Sub FrmFatora_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    End Sub

    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Try
            ' Reads the ID from the focused row's display text. A result of 0 means there is no
            ' usable row or ID, so nothing opens.
            Dim GarmetraAmalID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colGarmetraAmalID), Nothing)
            If GarmetraAmalID = 0 Then Exit Sub
            Dim GarmetraAmal As New FrmGarmetraAmal
            GarmetraAmal.SelectedGarmetraAmal = GarmetraAmalID
            GarmetraAmal.MinimizeBox = False
            ' Opens the record modally, owned by this form.
            GarmetraAmal.ShowDialog(Me)

        Catch ex As Exception
            ' Any failure while opening is shown in the error-details dialog instead of
            ' propagating.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmGarmetraAmalHaraka.GridView1_DoubleClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub
#End Region

    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        ' Selects the fourth state entry as the default.
        GarmetraAmalState.SelectedIndex = 3
        SilaDimensionUi.ClearProject(ProjectID, ProjectName, Nothing)
        SilaDimensionUi.ResetReportBranch(BranchID, BranchName)
        SilaReportDimensions.ResetCostCenterFilter(TreeCostID, TreeCostName)
        ' FromDate uses the year-start date when it holds a valid date, and otherwise January 1 of
        ' the current year. ToDate is always today.
        If ProgDr("YearStartDate") <> Nothing AndAlso IsDate(ProgDr("YearStartDate")) Then
            FromDate.EditValue = CType(ProgDr("YearStartDate"), Date)
        Else
            FromDate.EditValue = CType("01-01-" & Now.Year, Date)
        End If
        ToDate.EditValue = Now.Date
    End Sub
#End Region

#Region "Print"
    Private Function BuildPrintFrame(ByVal company As VelratoReportFrameCompany) As VelratoReportFrameInfo
        EnsureReportShell()
        Dim frame As New VelratoReportFrameInfo With {.Title = "أوامر العمل", .BranchId = BranchID.Text, .PrintedBy = Convert.ToString(UserCaption), .PrintedAt = Now, .Company = company}
        ' Uses the shell's applied filter title when it is not Nothing, and otherwise captures the
        ' live filter values.
        frame.AddFilters(If(_shell.AppliedFilterTitle, _shell.CaptureFilters()))
        Return frame
    End Function
#End Region

End Class
