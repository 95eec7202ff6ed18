' Drives the final-accounts form once its statements have been calculated.
' DisplayFinalAccountStatements pushes one result into five statement side controls and stores the
' filter context and amount format. Print, export and design then rebuild a report from the rows
' the chosen side currently shows, using that same context and format.
' DisplayFinalAccountStatements must run before any drilldown or output, because those paths read
' the stored context and format. On load, the form picks which tabs are visible from program
' settings, pre-fills and locks the cost-center filter, and binds the filter shell once.
Imports DevExpress.XtraEditors
Imports System.Data.SqlClient
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Globalization

Partial Public Class FrmFinalReport
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Thin UI helpers"

    ' FrmFinalReport holds only UI orchestration: it decides when a calculated
    ' statement is displayed, asks the user-control to render it, routes opening,
    ' printing, exporting and designer actions.
    ' The grid/account rendering lives in UcSilaFinalAccountSides; report-filter shell
    ' bootstrapping lives in SilaReportShellBinder.

    ' The values needed to describe the final-account reports after the reports
    ' are actually calculated.  The form stores only the result facts it exports,
    ' prints, or designs.
    Private Sub DisplayFinalAccountStatements(
        result As SilaFinalAccountsResult,
        context As SilaFinalAccountsOutputContext,
        resultNumberSnapshot As VelratoNumberFormat.Snapshot)

        ' Keep the context so that account drilldowns and later exports reuse the filters that
        ' produced this result, even if the user edits the filters afterwards.
        _statementContext = context
        ' The resolved format string goes to every side here and is reused by
        ' CreateStatementOutput, so printed and exported amounts are formatted like the screen.
        _statementAmountFormat = resultNumberSnapshot.ResolveFormat(VelratoNumberKind.Amount, "n3")

        TradingSides.Display(result, SilaFinalAccountsStatement.Trading, _statementAmountFormat)
        IncomeSides.Display(result, SilaFinalAccountsStatement.ProfitAndLoss, _statementAmountFormat)
        BalanceSides.Display(result, SilaFinalAccountsStatement.BalanceSheet, _statementAmountFormat)
        OperatingSides.Display(result, SilaFinalAccountsStatement.Operating, _statementAmountFormat)
        SummarySides.Display(result, SilaFinalAccountsStatement.IncomeSummary, _statementAmountFormat)

        ' This flag gates CurrentStatementSides. Until a result has been displayed, printing finds
        ' no sides and TryPrintFinalAccountStatement returns False.
        _hasStatementResults = True
        BtnPrint.Enabled = True
        For Each sides In {TradingSides, IncomeSides, BalanceSides, OperatingSides, SummarySides}
            sides.Commands.Enabled = True
            ' Raises each side above its sibling controls on the same tab page so the filled
            ' statement is what appears there.
            sides.BringToFront()
        Next
    End Sub


    Private Sub OpenStatementAccount(sender As Object, accountId As Long) Handles TradingSides.AccountRequested,
                                                                                   IncomeSides.AccountRequested,
                                                                                   BalanceSides.AccountRequested,
                                                                                   OperatingSides.AccountRequested,
                                                                                   SummarySides.AccountRequested
        ' Builds a six-part pipe-joined key from the account and the stored filters. For example,
        ' account 1050 with no dates, cost center 3, project 7 and branch 2 gives "1050|||3|7|2".
        ' Empty dates still leave their separators, so the parts stay in position.
        Dim targetKey = String.Join("|",
                                    accountId.ToString(CultureInfo.InvariantCulture),
                                    DateKey(_statementContext.FromDate),
                                    DateKey(_statementContext.ToDate),
                                    _statementContext.CostCenterId.ToString(CultureInfo.InvariantCulture),
                                    _statementContext.ProjectId.ToString(CultureInfo.InvariantCulture),
                                    _statementContext.BranchId.ToString(CultureInfo.InvariantCulture))

        ' Inject this caller's effective statement context, not the UI state now.
        ' The absolute drilldown contract identifies the same request if the user
        ' re-opens this report with the same filters while the child stays open.
        Dim existingMovement =
            Application.OpenForms.OfType(Of FrmTreeHaraka)().
            FirstOrDefault(Function(form) form.FinalAccountDrilldownKey = targetKey)
        ' A movement window that already has the same key is restored and focused instead of
        ' opening a duplicate, then the method stops.
        If existingMovement IsNot Nothing Then
            If existingMovement.WindowState = FormWindowState.Minimized Then
                existingMovement.WindowState = FormWindowState.Normal
            End If
            existingMovement.Activate()
            Return
        End If

        ' The new window takes its initial filters from the stored context and carries the key, so
        ' a later request with identical filters finds it again.
        Dim frm As New FrmTreeHaraka With {
            .SelectedTreeID = accountId,
            .InitialReportFromDate = _statementContext.FromDate,
            .InitialReportToDate = _statementContext.ToDate,
            .InitialReportCostCenter = _statementContext.CostCenterId,
            .InitialReportProject = _statementContext.ProjectId,
            .InitialReportBranch = _statementContext.BranchId,
            .FinalAccountDrilldownKey = targetKey
        }
        VelratoFormPlacement.CenterOnOwner(frm, Me, False)
        ' Shown non-modally with this form as owner, so the user can open several drilldowns side
        ' by side.
        frm.Show(Me)
    End Sub

    ''' <summary>
    ''' The trading and balance-sheet sides both open the same inventory balance window.
    ''' </summary>
    Private Sub OpenStatementInventory(sender As Object, e As EventArgs) Handles TradingSides.InventoryRequested,
                                                                                  BalanceSides.InventoryRequested
        ShowFinalInventoryBalance()
    End Sub

    Private Sub ShowFinalInventoryBalance()
        ' Creates a fresh instance on each request; unlike account drilldowns, there is no lookup
        ' for an open copy.
        Dim frm As Form = New FrmMakhzonMelsavel With {.MinimizeBox = False}
        VelratoFormPlacement.CenterOnOwner(frm, Me, False)
        frm.Show(Me)
    End Sub

#End Region

#Region "Final account output"

    ' The visible statement tab owns every output command.  Calculation only
    ' fills the displayed tabs; print/export/design read back through that same
    ' visible user-control after it creates the report from its presentation model.
    Private Function CurrentStatementSides() As UcSilaFinalAccountSides
        ' Output follows whichever tab is selected, not the tab that raised an event.
        Dim page = XtraTabControl1.SelectedTabPage
        If Not _hasStatementResults OrElse page Is Nothing Then Return Nothing
        ' Returns Nothing when the selected page hosts no statement side control.
        Return page.Controls.OfType(Of UcSilaFinalAccountSides)().FirstOrDefault()
    End Function

    ''' <summary>
    ''' Returns False only when there is nothing to print. A failure while building or previewing is
    ''' shown to the user and still counts as handled, so the method returns True.
    ''' </summary>
    Private Function TryPrintFinalAccountStatement() As Boolean
        Dim sides = CurrentStatementSides()
        If sides Is Nothing Then Return False

        Try
            ' The report and the print tool are both disposed once the modal preview closes.
            Using report = CreateStatementOutput(sides)
                Using printTool As New DevExpress.XtraReports.UI.ReportPrintTool(report, False)
                    printTool.ShowRibbonPreviewDialog()
                End Using
            End Using
        Catch ex As Exception
            ShowStatementOutputFailure(ex)
        End Try
        Return True
    End Function

    ' Each visible statement side raises the same commands with itself as sender;
    ' that sender is the single owner of the visible statement content.
    Private Sub ExportStatement(sender As Object, e As EventArgs) _
        Handles TradingSides.ExportRequested, IncomeSides.ExportRequested,
                BalanceSides.ExportRequested, OperatingSides.ExportRequested,
                SummarySides.ExportRequested

        ' These handlers are attached only to the five side controls, so the sender is always one
        ' of them.
        Dim sides = DirectCast(sender, UcSilaFinalAccountSides)
        Using dlg As New SaveFileDialog With {
                .Filter = "ملف إكسل (*.xlsx)|*.xlsx",
                .DefaultExt = "xlsx",
                .AddExtension = True,
                .FileName = SilaFinalAccountsOutputService.StatementTitle(sides.Statement)
            }
            ' If the dialog is cancelled, the method returns before any report is built.
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Return

            Try
                Using report = CreateStatementOutput(sides)
                    Dim options = New DevExpress.XtraPrinting.XlsxExportOptions() With {
                        .TextExportMode = DevExpress.XtraPrinting.TextExportMode.Value
                    }
                    report.ExportToXlsx(dlg.FileName, options)
                End Using
            Catch ex As Exception
                ShowStatementOutputFailure(ex)
            End Try
        End Using
    End Sub

    Private Sub DesignStatement(sender As Object, e As EventArgs) _
        Handles TradingSides.DesignRequested, IncomeSides.DesignRequested,
                BalanceSides.DesignRequested, OperatingSides.DesignRequested,
                SummarySides.DesignRequested

        ' The designer opens only when this user value converts to zero; any other value makes the
        ' command do nothing.
        If CLng(OBJ.ToDec(User, Nothing)) <> 0 Then Return

        Dim sides = DirectCast(sender, UcSilaFinalAccountSides)
        Try
            Using report = CreateStatementOutput(sides)
                ' The designer receives a fixed report name and user name, with the statement as
                ' document type, and runs modally before the report is disposed.
                Using rptDragDrop As New FrmReportsDesigner With {.Rpt = report, .RptName = "RptFinalAccountsStatement", .DocumentType = sides.Statement, .UserName = "0"}
                    rptDragDrop.ShowDialog(Me)
                End Using
            End Using
        Catch ex As Exception
            ShowStatementOutputFailure(ex)
        End Try
    End Sub

    Private Function CreateStatementOutput(sides As UcSilaFinalAccountSides) As RptFinalAccountsStatement
        ' Reads the debit and credit rows the side is currently displaying, so output mirrors the
        ' screen rather than the raw calculation result. The captions and amount format come from
        ' the same display pass.
        Return SilaFinalAccountsOutputService.CreateReport(
            SilaFinalAccountsOutputService.RowsForOutput(
                sides.DisplayedRows(SilaFinalAccountsSide.Debit),
                sides.DisplayedRows(SilaFinalAccountsSide.Credit)),
            sides.Statement,
            _statementContext,
            sides.DebitCaption,
            sides.CreditCaption,
            _statementAmountFormat)
    End Function

    ''' <summary>
    ''' Every output path reports failures through this one method, with a warning icon and a shared
    ''' source tag.
    ''' </summary>
    Private Sub ShowStatementOutputFailure(ex As Exception)
        FrmVelratoErrorDetails.ShowFailureWithSeverity(
            "تعذّر إعداد التقرير.",
            ex,
            "FrmFinalReport.StatementOutput",
            Me,
            "تعذّر إعداد التقرير.",
            MessageBoxIcon.Warning,
            "")
    End Sub
    Private Shared Function DateKey(value As Date?) As String
        ' A missing date becomes an empty segment rather than throwing, so reports without a date
        ' range still produce a stable key.
        Return If(value.HasValue, value.Value.ToString("yyyyMMdd", CultureInfo.InvariantCulture), String.Empty)
    End Function


#End Region

    Public Property mezania_type As String

    Private Sub Frm_mezania_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The button is shown only when CanOpenFiscalClosingWizard allows it.
        BtnTarhel.Visible = CanOpenFiscalClosingWizard()
        Dim ProgramType = OBJ.ToDec(ProgDr("TreeType"), Nothing)
        Dim SystemType = OBJ.ToDec(ProgDr("SystemType"), Nothing)
        ' The two program settings decide which statement tabs are visible and which one starts
        ' selected. In the ProgramType 1 branch with SystemType other than 1, no tab is selected
        ' here. A SystemType outside 0 to 4 with another ProgramType leaves the tabs as designed.
        If ProgramType = 1 Then
            If SystemType = 1 Then
                PageMolakhesAldakhl.PageVisible = True
                PageMezania.PageVisible = False
                XtraTabControl1.SelectedTabPage = PageMolakhesAldakhl
            Else
                PageMotajara.PageVisible = True
                PageArbah.PageVisible = True
                PageMezania.PageVisible = False
            End If
        Else
            If SystemType = 0 Then
                PageMotajara.PageVisible = True
                PageArbah.PageVisible = True
                XtraTabControl1.SelectedTabPage = PageMotajara
            ElseIf SystemType = 1 Then
                PageMolakhesAldakhl.PageVisible = True
                XtraTabControl1.SelectedTabPage = PageMolakhesAldakhl
            ElseIf SystemType = 2 Then
                PageTashgeel.PageVisible = True
                PageMolakhesAldakhl.PageVisible = True
                XtraTabControl1.SelectedTabPage = PageTashgeel
            ElseIf SystemType = 3 Then
                PageTashgeel.PageVisible = True
                PageMolakhesAldakhl.PageVisible = True
                PageMotajara.PageVisible = True
                PageArbah.PageVisible = True
                XtraTabControl1.SelectedTabPage = PageTashgeel
            ElseIf SystemType = 4 Then
                PageMolakhesAldakhl.PageVisible = True
                XtraTabControl1.SelectedTabPage = PageMolakhesAldakhl
            End If
        End If
        If Not IsNothing(UserDr) Then
            ' A non-zero cost center on the user record pre-fills both the ID and the name looked
            ' up from TblTreeCost.
            If UserDr("TreeCostID") <> 0 Then
                TreeCostID.Text = UserDr("TreeCostID")
                TreeCostName.Text = OBJ.GetValue("SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=" & CLng(UserDr("TreeCostID")), "TreeCostName")
            End If
        End If
        ' The cost-center picker is locked when the form-access check fails or when the user
        ' record's ChangeTreeCost is 0. Without a user record, only the access check applies.
        If Not GlobalVariables.FormAccess("مراكز التكلفة", False) OrElse (Not IsNothing(UserDr) AndAlso UserDr("ChangeTreeCost") = 0) Then
            TreeCostName.Enabled = False
        Else
            TreeCostName.Enabled = True
        End If
        ' The cost-center, project and branch layout filters are applied after the pre-fill above,
        ' so they see the user's default values.
        SilaReportDimensions.ApplyCostCenterLayoutFilter(TreeCostID, TreeCostName, ReportLayoutTreeCostName)
        SilaDimensionUi.ApplyProjectLayoutFilter(ProjectID, ProjectName, ReportLayoutProjectName)
        SilaDimensionUi.ApplyBranchLayoutFilter(BranchID, BranchName, ReportLayoutBranchName)
        ' The shell is built last, after tab visibility and filter controls are set.
        EnsureReportShell()
    End Sub

    Private Sub EnsureReportShell()
        ' This guard makes repeated calls no-ops, so the shell and its grid binding are created
        ' only once per form.
        If _shell IsNot Nothing Then Return
        _shell = New SilaReportShellBinder(Me, ReportFilterRoot, ReportDrawerRoot, ReportAdvancedSummary,
                                           ReportFilterDrawer, BtnReportFilters, BtnPinReportFilters,
                                           ReportDrawerLayout, ReportFilterLayout, BtnSearch, PanelControl1,
                                           Nothing, Nothing, Nothing, Nothing)
        ' Binds the grid through the shell immediately after construction.
        _shell.CommitOnBind(GridControl1)
    End Sub

End Class
