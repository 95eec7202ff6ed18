' Handles the toolbar and grid events of the financial statements form. These cover exporting the
' selected statement tab to an Excel workbook, setting each action's enabled state from the loaded
' package, issue status, branch scope and permissions, and showing a wait form while busy. They
' also print draft or official copies, colour statement and diagnostic rows, and open the setup
' form from notes or diagnostics. The shared state is _currentPackage, the selected tab page and
' the tooltips saved in the Load handler, which UpdateButtons restores after it swaps in the
' branch-only text.
Imports System.Collections.Generic
Imports System.Data
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Partial Public Class FrmFinancialStatements
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Picks the grid and sheet name from the selected tab and writes that grid to an .xlsx file
    ''' the user chooses.
    ''' </summary>
    Private Sub BtnExport_Click(sender As Object, e As EventArgs) Handles BtnExport.Click
        If _currentPackage Is Nothing Then Exit Sub
        ' The position grid and its caption are the defaults, so the position tab and any tab not
        ' matched below both export the position grid.
        Dim exportView As GridView = ViewPosition
        Dim sheetName As String = PagePosition.Text
        If TabStatements.SelectedTabPage Is PagePerformance Then
            exportView = ViewPerformance
            sheetName = PagePerformance.Text
        ElseIf TabStatements.SelectedTabPage Is PageEquity Then
            exportView = ViewEquity
            sheetName = PageEquity.Text
        ElseIf TabStatements.SelectedTabPage Is PageCash Then
            exportView = ViewCash
            sheetName = PageCash.Text
        ElseIf TabStatements.SelectedTabPage Is PageNotes Then
            exportView = ViewNotes
            sheetName = PageNotes.Text
        ElseIf TabStatements.SelectedTabPage Is PageDiagnostics Then
            exportView = ViewDiagnostics
            sheetName = PageDiagnostics.Text
        End If
        ' The suggested file name is the tab caption plus .xlsx, and OverwritePrompt asks before
        ' an existing file is replaced.
        Using dialog As New SaveFileDialog With {
            .Filter = "مصنف إكسل (*.xlsx)|*.xlsx",
            .DefaultExt = "xlsx",
            .FileName = sheetName & ".xlsx",
            .OverwritePrompt = True
        }
            ' A cancelled dialog leaves without writing anything.
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            ' A failed write is reported in a message box with the exception text instead of
            ' escaping the click handler.
            Try
                exportView.ExportToXlsx(dialog.FileName)
            Catch ex As Exception
                XtraMessageBox.Show("تعذر حفظ ملف إكسل: " & ex.Message, "تصدير إكسل", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Recomputes the enabled state and tooltips of every action from the current issue ID, package
    ''' status, branch scope and permissions; it changes only control properties.
    ''' </summary>
    Private Sub UpdateButtons()
        Dim issueID As Long = CurrentIssueID()
        ' With no package loaded the status is taken as Draft, which fails both the Prepared check
        ' for Approve and the Approved/Revised check for official printing.
        Dim status As SilaFinancialIssueStatus = If(_currentPackage Is Nothing, SilaFinancialIssueStatus.Draft, _currentPackage.IssueStatus)
        Dim singleBranch As Boolean = SingleBranchSelected()
        ' Prepare and Import are offered only when the issue ID is 0, while Approve, Revision and
        ' official print need a non-zero ID. Example: company scope, issue 12 in Prepared status
        ' and approve permission enables Approve but disables Prepare and Import.
        BtnPrepare.Enabled = Not singleBranch AndAlso issueID = 0 AndAlso _currentPackage IsNot Nothing AndAlso VelratoFinancialStatementsSchemaService.HasPermission("AllowPrepareFinancialStatements", Nothing)
        BtnApprove.Enabled = Not singleBranch AndAlso issueID <> 0 AndAlso status = SilaFinancialIssueStatus.Prepared AndAlso VelratoFinancialStatementsSchemaService.HasPermission("AllowApproveFinancialStatements", Nothing)
        BtnRevision.Enabled = Not singleBranch AndAlso issueID <> 0 AndAlso VelratoFinancialStatementsSchemaService.HasPermission("AllowPrepareFinancialStatements", Nothing)
        BtnSetup.Enabled = VelratoFinancialStatementsSchemaService.HasPermission("AllowPrepareFinancialStatements", Nothing)
        BtnCashFlowSetup.Enabled = VelratoFinancialStatementsSchemaService.HasPermission("AllowPrepareFinancialStatements", Nothing)
        ' Fiscal-year close is enabled if the user holds any one of the three listed permissions.
        BtnFiscalYearClose.Enabled = VelratoFinancialStatementsSchemaService.HasPermission("AllowFiscalYearRollover", Nothing) OrElse VelratoFinancialStatementsSchemaService.HasPermission("AllowFiscalYearZeroOnly", Nothing) OrElse VelratoFinancialStatementsSchemaService.HasPermission("AllowSameDatabaseClose", Nothing)
        BtnImport.Enabled = Not singleBranch AndAlso issueID = 0 AndAlso VelratoFinancialStatementsSchemaService.HasPermission("AllowPrepareFinancialStatements", Nothing)
        BtnPrintOfficial.Enabled = issueID <> 0 AndAlso (status = SilaFinancialIssueStatus.Approved OrElse status = SilaFinancialIssueStatus.Revised)
        BtnPrintDraft.Enabled = _currentPackage IsNot Nothing AndAlso Not singleBranch
        BtnExport.Enabled = _currentPackage IsNot Nothing
        ' The display scale can be changed only while the issue ID is 0.
        DisplayScaleName.Enabled = issueID = 0
        ' In single-branch scope the company-level actions show a branch-only tooltip and the
        ' issue lookup is disabled; otherwise the tooltips captured on Load are put back.
        If singleBranch Then
            BtnPrepare.ToolTip = CompanyOnlyToolTip
            BtnApprove.ToolTip = CompanyOnlyToolTip
            BtnRevision.ToolTip = CompanyOnlyToolTip
            BtnImport.ToolTip = CompanyOnlyToolTip
            BtnPrintDraft.ToolTip = PrintCompanyOnlyToolTip
            IssueLookup.Enabled = False
            IssueLookup.ToolTip = CompanyOnlyToolTip
        Else
            BtnPrepare.ToolTip = _prepareToolTip
            BtnApprove.ToolTip = _approveToolTip
            BtnRevision.ToolTip = _revisionToolTip
            BtnImport.ToolTip = _importToolTip
            BtnPrintDraft.ToolTip = _printDraftToolTip
            IssueLookup.Enabled = True
            IssueLookup.ToolTip = _issueToolTip
        End If
        ' The scope label is shown only for a single branch, with that branch's name appended.
        ScopeLabel.Visible = singleBranch
        If singleBranch Then
            ScopeLabel.Text = "القوائم لفرع: " & CurrentBranchName()
        End If
    End Sub

    ''' <summary>
    ''' Sets _loading and disables the action panel and both report layouts, then shows or closes
    ''' the default wait form. Exceptions from the splash manager are swallowed so a wait-form
    ''' problem does not stop the work. Each SetBusy(True) needs a matching SetBusy(False) to enable
    ''' the controls again.
    ''' </summary>
    Private Sub SetBusy(busy As Boolean)
        _loading = busy
        PanelActions.Enabled = Not busy
        ReportFilterLayout.Enabled = Not busy
        ReportDrawerLayout.Enabled = Not busy
        If busy Then
            Try
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm("القوائم المالية", "جار تجهيز البيانات...")
            Catch
            End Try
        Else
            Try
                DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm()
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Builds a three-column table from the diagnostics whose CanOverride is true, copying
    ''' DiagnosticCode into ItemName and Message into Details under one fixed status text.
    ''' </summary>
    Private Shared Function BuildAccountingOverrideRows(diagnostics As DataTable) As DataTable
        Dim table As New DataTable("FinancialAccountingOverrides")
        table.Columns.Add("ItemName", GetType(String))
        table.Columns.Add("StatusText", GetType(String))
        table.Columns.Add("Details", GetType(String))
        ' A null input returns the empty table with its columns already defined, so a caller can
        ' bind it in either case.
        If diagnostics Is Nothing Then Return table
        For Each row As DataRow In diagnostics.Rows
            If Convert.ToBoolean(row("CanOverride")) Then
                table.Rows.Add(Convert.ToString(row("DiagnosticCode")), "ملاحظة محاسبية قابلة للتجاوز", Convert.ToString(row("Message")))
            End If
        Next
        Return table
    End Function

    Private Sub BtnInfo_Click(sender As Object, e As EventArgs) Handles BtnInfo.Click
        Using form As New FrmFinancialStatementsHelp With {
            .InitialSection = CurrentHelpSection()
        }
            form.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Maps the selected tab to the section key given to the help form as InitialSection; any page
    ''' not listed falls back to OVERVIEW.
    ''' </summary>
    Private Function CurrentHelpSection() As String
        If TabStatements.SelectedTabPage Is PagePosition Then Return "POSITION"
        If TabStatements.SelectedTabPage Is PagePerformance Then Return "PERFORMANCE"
        If TabStatements.SelectedTabPage Is PageEquity Then Return "EQUITY"
        If TabStatements.SelectedTabPage Is PageCash Then Return "CASHFLOW"
        If TabStatements.SelectedTabPage Is PageNotes Then Return "NOTES"
        If TabStatements.SelectedTabPage Is PageDiagnostics Then Return "DIAGNOSTICS"
        Return "OVERVIEW"
    End Function

    ''' <summary>
    ''' Both print handlers call ShowPackage with the current period row. The Boolean is True for
    ''' the draft print.
    ''' </summary>
    Private Sub BtnPrintDraft_Click(sender As Object, e As EventArgs) Handles BtnPrintDraft.Click
        If _currentPackage IsNot Nothing Then SilaFinancialStatementsPrintService.ShowPackage(_currentPackage, CurrentPeriodRow(), True, Me)
    End Sub

    ''' <summary>
    ''' The official print passes False and also requires a non-zero issue ID, as UpdateButtons
    ''' does.
    ''' </summary>
    Private Sub BtnPrintOfficial_Click(sender As Object, e As EventArgs) Handles BtnPrintOfficial.Click
        If _currentPackage IsNot Nothing AndAlso CurrentIssueID() <> 0 Then SilaFinancialStatementsPrintService.ShowPackage(_currentPackage, CurrentPeriodRow(), False, Me)
    End Sub

    ''' <summary>
    ''' Shared by the four statement grids and driven by each row's RowKind cell. Header rows are
    ''' bold on their own back colour, and the subtotal, total, grand total and summary kinds are
    ''' bold on another. Warning rows are bold maroon on misty rose, and any other kind keeps the
    ''' default. Each styled case passes the appearance to ApplySemanticAppearance after setting it.
    ''' </summary>
    Private Sub StatementView_RowStyle(sender As Object, e As RowStyleEventArgs) Handles ViewPosition.RowStyle, ViewPerformance.RowStyle, ViewEquity.RowStyle, ViewCash.RowStyle
        ' Negative handles are not data rows and are left unstyled.
        If e.RowHandle < 0 Then Exit Sub
        Dim view As GridView = TryCast(sender, GridView)
        Dim rowKind As String = Convert.ToString(view.GetRowCellValue(e.RowHandle, "RowKind"))
        If rowKind = "Header" Then
            e.Appearance.Font = New System.Drawing.Font(e.Appearance.Font, System.Drawing.FontStyle.Bold)
            e.Appearance.BackColor = System.Drawing.Color.FromArgb(235, 242, 248)
            VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
        ElseIf rowKind = "Subtotal" OrElse rowKind = "Total" OrElse rowKind = "GrandTotal" OrElse rowKind = "Summary" Then
            e.Appearance.Font = New System.Drawing.Font(e.Appearance.Font, System.Drawing.FontStyle.Bold)
            e.Appearance.BackColor = System.Drawing.Color.FromArgb(224, 239, 224)
            VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
        ElseIf rowKind = "Warning" Then
            e.Appearance.Font = New System.Drawing.Font(e.Appearance.Font, System.Drawing.FontStyle.Bold)
            e.Appearance.ForeColor = System.Drawing.Color.Maroon
            e.Appearance.BackColor = System.Drawing.Color.MistyRose
            VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
        End If
    End Sub

    ''' <summary>
    ''' In the cash grid the line column is shown through PlainCaption, and both amount columns are
    ''' blanked on Header rows so section titles carry no figures.
    ''' </summary>
    Private Sub ViewCash_CustomColumnDisplayText(sender As Object, e As CustomColumnDisplayTextEventArgs) Handles ViewCash.CustomColumnDisplayText
        ' This event supplies a list-source index rather than a row handle, so RowKind is read by
        ' that index and negative indexes are skipped.
        If e.ListSourceRowIndex < 0 Then Exit Sub
        If e.Column Is CashLine Then
            e.DisplayText = SilaFinancialStatementsPrintService.PlainCaption(Convert.ToString(e.Value))
        ElseIf (e.Column Is CashCurrent OrElse e.Column Is CashComparative) AndAlso Convert.ToString(ViewCash.GetListSourceRowCellValue(e.ListSourceRowIndex, "RowKind")) = "Header" Then
            e.DisplayText = ""
        End If
    End Sub

    ''' <summary>
    ''' Colours only rows whose Severity equals Error, ignoring case. Overridable errors get dark
    ''' orange on lemon chiffon, other errors get maroon on misty rose, and all other severities
    ''' keep the default look.
    ''' </summary>
    Private Sub ViewDiagnostics_RowStyle(sender As Object, e As RowStyleEventArgs) Handles ViewDiagnostics.RowStyle
        If e.RowHandle < 0 Then Exit Sub
        Dim severity As String = Convert.ToString(ViewDiagnostics.GetRowCellValue(e.RowHandle, "Severity"))
        If severity.Equals("Error", StringComparison.OrdinalIgnoreCase) Then
            If Convert.ToBoolean(ViewDiagnostics.GetRowCellValue(e.RowHandle, "CanOverride")) Then
                e.Appearance.ForeColor = System.Drawing.Color.DarkOrange
                e.Appearance.BackColor = System.Drawing.Color.LemonChiffon
                VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
            Else
                e.Appearance.ForeColor = System.Drawing.Color.Maroon
                e.Appearance.BackColor = System.Drawing.Color.MistyRose
                VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the setup form for the current period at the focused row's NoteCode. The dialog is
    ''' modal, so this form waits until it closes.
    ''' </summary>
    Private Sub ViewNotes_DoubleClick(sender As Object, e As EventArgs) Handles ViewNotes.DoubleClick
        If ViewNotes.FocusedRowHandle < 0 Then Exit Sub
        Dim noteCode As String = Convert.ToString(ViewNotes.GetRowCellValue(ViewNotes.FocusedRowHandle, "NoteCode"))
        Using form As New FrmFinancialStatementSetup With {
            .InitialPeriodID = CurrentPeriodID(),
            .InitialNoteCode = noteCode
        }
            form.ShowDialog(Me)
        End Using
    End Sub

    Private Sub ViewDiagnostics_DoubleClick(sender As Object, e As EventArgs) Handles ViewDiagnostics.DoubleClick
        If ViewDiagnostics.FocusedRowHandle < 0 Then Exit Sub
        ' The hit test at the mouse position drops double-clicks that land outside a data row,
        ' even when a row is focused.
        Dim hit As GridHitInfo = ViewDiagnostics.CalcHitInfo(ViewDiagnostics.GridControl.PointToClient(Control.MousePosition))
        If hit Is Nothing OrElse Not hit.InRow Then Exit Sub
        Dim code As String = Convert.ToString(ViewDiagnostics.GetRowCellValue(ViewDiagnostics.FocusedRowHandle, "DiagnosticCode"))
        ' A TreeID of 0 here means the tree branch below opens nothing.
        Dim treeID As Long = Convert.ToInt64(TelvaBexModule.OBJ.ToDec(ViewDiagnostics.GetRowCellValue(ViewDiagnostics.FocusedRowHandle, "TreeID"), Nothing))
        ' For these two codes the note comes from the first run of digits in the message,
        ' left-padded to two digits: a message containing 7 opens note 07 and one containing 12
        ' opens 12. A message with no digits opens nothing. These codes never reach the tree
        ' branch, even when a TreeID is present.
        If code = "NOTES_INCOMPLETE" OrElse code = "NOTE_NA_REASON" Then
            Dim match As Match = Regex.Match(Convert.ToString(ViewDiagnostics.GetRowCellValue(ViewDiagnostics.FocusedRowHandle, "Message")), "\d+")
            If match.Success Then
                Using form As New FrmFinancialStatementSetup With {
                    .InitialPeriodID = CurrentPeriodID(),
                    .InitialNoteCode = match.Value.PadLeft(2, "0"c)
                }
                    form.ShowDialog(Me)
                End Using
            End If
        ElseIf treeID <> 0 Then
            Using form As New FrmFinancialStatementSetup With {
                .InitialPeriodID = CurrentPeriodID(),
                .InitialTreeID = treeID
            }
                form.ShowDialog(Me)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' The designer tooltips are copied first so UpdateButtons can restore them after showing
    ''' branch-only text. Then the report shell, the two scale choices with the first selected,
    ''' column plans, lookups and the branch picker are set up. The awaited period reload comes
    ''' last, and because this is an Async Sub the load event returns while it runs.
    ''' </summary>
    Private Async Sub FrmFinancialStatements_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        _prepareToolTip = BtnPrepare.ToolTip
        _approveToolTip = BtnApprove.ToolTip
        _revisionToolTip = BtnRevision.ToolTip
        _issueToolTip = IssueLookup.ToolTip
        _importToolTip = BtnImport.ToolTip
        _printDraftToolTip = BtnPrintDraft.ToolTip
        EnsureReportShell()
        DisplayScaleName.Properties.Items.Clear()
        DisplayScaleName.Properties.Items.AddRange(New Object() {"بالوحدات", "بالآلاف"})
        DisplayScaleName.SelectedIndex = 0
        AttachColumnPlans()
        ConfigureLookupColumns()
        LoadBranchPicker()
        Await ReloadPeriodsAsync(0)
    End Sub

End Class
