' Adds the tree/currency selection and workspace properties to the form, and builds the report
' filter shell once on demand, handing it the form's filter, drawer, search and menu controls plus
' a callback. The callback copies each toolbar button's enabled state onto its matching report
' menu item. Clicks on those menu items go back to the existing button handlers.
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Spreadsheet

Imports DevExpress.XtraBars
Imports DevExpress.Utils

Imports DevExpress.Utils.Menu
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.DataAccess.ConnectionParameters

Imports TelvaBex.Tables
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraGrid.Columns
Imports TelvaBex.Classes

Imports Newtonsoft.Json
Imports DevExpress.XtraEditors
Imports DevExpress.DataProcessing.DuplicatesAnalysisDataSourceProvider


Partial Public Class FrmQaidHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    Public Property SelectedTreeID As Long
    Public Property SelectedCurrID As Long
    Public Property SelectedTreeName As String
    Public Property SelectedCurrName As String
    Public Property WorkspaceSheetIDs As Integer()
    Public Property WorkspaceAllowSheetSelection As Boolean
    Public Property WorkspaceReportTitle As String

    ''' <summary>
    ''' The binder is created only when _shell is still Nothing, so repeated calls reuse the same
    ''' instance and never rewire the controls twice.
    ''' </summary>
    Private Sub EnsureReportShell()
        If _shell Is Nothing Then
            _shell = New SilaReportShellBinder(
                Me,
                ReportFilterRoot,
                ReportDrawerRoot,
                ReportAdvancedSummary,
                ReportFilterDrawer,
                BtnReportFilters,
                BtnPinReportFilters,
                ReportDrawerLayout,
                ReportFilterLayout,
                BtnSearch,
                PanelControl1,
                BtnReportMore,
                ReportCommandsMenu,
                AddressOf SyncReportCommands,
                Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Each menu item takes the Enabled value of its toolbar button, so the menu stays in step only
    ''' when this runs after the button states change.
    ''' </summary>
    Private Sub SyncReportCommands()
        ReportActionBtnGroupPrint.Enabled = BtnGroupPrint.Enabled
        ReportActionBtnSetAsDon.Enabled = BtnSetAsDon.Enabled
        ReportActionBtnSetAsNotDon.Enabled = BtnSetAsNotDon.Enabled
        ReportActionBtnRefreshTreeMelsavel.Enabled = BtnRefreshTreeMelsavel.Enabled
    End Sub

    Private Sub ReportCommand_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles ReportActionBtnGroupPrint.ItemClick, ReportActionBtnSetAsDon.ItemClick, ReportActionBtnSetAsNotDon.ItemClick, ReportActionBtnRefreshTreeMelsavel.ItemClick
        ' Hidden or disabled items are ignored, so a menu click cannot run an action its button
        ' currently refuses.
        If e.Item.Visibility = BarItemVisibility.Never OrElse Not e.Item.Enabled Then Return

        ' Routing relies on the items' Name strings, so renaming an item in the designer quietly
        ' stops its action.
        Select Case e.Item.Name
            Case "ReportActionBtnGroupPrint"
                BtnFinalPrint_Click(BtnGroupPrint, EventArgs.Empty)
            Case "ReportActionBtnSetAsDon"
                BtnSetAsDon_Click(BtnSetAsDon, EventArgs.Empty)
            Case "ReportActionBtnSetAsNotDon"
                ' The not-don action reuses BtnSetAsDon_Click and passes BtnSetAsNotDon as sender,
                ' so that handler must tell the two apart by sender.
                BtnSetAsDon_Click(BtnSetAsNotDon, EventArgs.Empty)
            Case "ReportActionBtnRefreshTreeMelsavel"
                BtnRefreshTreeMelsavel_Click(BtnRefreshTreeMelsavel, EventArgs.Empty)
        End Select
    End Sub
End Class
