' Drives a shift-archive report form. The constructor wires the button, grid and load handlers in
' code and builds one report shell around the filter drawer, the command menu and the grid. If the
' shift schema check passes on load, the filters are reset and a search runs right away. Menu
' commands reuse the button handlers, and the shell receives SyncReportCommands.
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmShiftArchive
    Inherits DevExpress.XtraEditors.XtraForm

    Public Sub New()
        InitializeComponent()
        AddHandler BtnCloseShift.Click, AddressOf BtnCloseShift_Click
        AddHandler BtnUnlock.Click, AddressOf BtnUnlock_Click
        AddHandler BtnAnalysis.Click, AddressOf BtnAnalysis_Click
        AddHandler BtnPrint.Click, AddressOf BtnPrint_Click
        AddHandler BtnSearch.Click, AddressOf BtnSearch_Click
        AddHandler BtnNew.Click, AddressOf BtnNew_Click
        AddHandler GridView1.DoubleClick, AddressOf GridView1_DoubleClick
        AddHandler GridControl1.SizeChanged, AddressOf GridControl1_SizeChanged
        AddHandler Me.Load, AddressOf FrmShiftArchive_Load
        ' The Is Nothing guard in EnsureReportShell means the repeat call from ProcessCmdKey never
        ' builds a second shell.
        EnsureReportShell()
    End Sub

    Private Sub EnsureReportShell()
        If _shell Is Nothing Then
            _shell = New SilaReportShellBinder(Me, ReportFilterRoot, ReportDrawerRoot, ReportAdvancedSummary, _
                ReportFilterDrawer, BtnReportFilters, BtnPinReportFilters, ReportDrawerLayout, ReportFilterLayout, BtnSearch, BottomPanel, BtnReportMore, ReportCommandsMenu, AddressOf SyncReportCommands, Nothing)
            _shell.CommitOnBind(GridControl1)
        End If
    End Sub

    Private Sub SyncReportCommands()
        ' Each menu item copies its button's Enabled flag, so disabling a button also disables its
        ' menu twin.
        ReportActionBtnCloseShift.Enabled = BtnCloseShift.Enabled
        ReportActionBtnUnlock.Enabled = BtnUnlock.Enabled
    End Sub

    Private Sub ReportCommand_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles ReportActionBtnCloseShift.ItemClick, ReportActionBtnUnlock.ItemClick
        ' Hidden or disabled items do nothing, and items are matched by their Name string, so
        ' renaming a menu item silently drops its action.
        If e.Item.Visibility = BarItemVisibility.Never OrElse Not e.Item.Enabled Then Exit Sub
        Select Case e.Item.Name
            Case "ReportActionBtnCloseShift"
                BtnCloseShift_Click(BtnCloseShift, EventArgs.Empty)
            Case "ReportActionBtnUnlock"
                BtnUnlock_Click(BtnUnlock, EventArgs.Empty)
        End Select
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        EnsureReportShell()
        ' The shell sees keys first; returning True marks the key as handled and skips the base
        ' form's processing.
        If _shell.HandleCommandKey(keyData, ActiveControl) Then Return True
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub GridControl1_SizeChanged(sender As Object, e As EventArgs)
        ' Widths are applied only once columns exist, so resizes before any data is bound are
        ' skipped.
        If GridView1 IsNot Nothing AndAlso GridView1.Columns.Count <> 0 Then ApplyArchiveGridWidthPolicy()
    End Sub

    Private Sub FrmShiftArchive_Load(sender As Object, e As EventArgs)
        If Not SilaShiftService.EnsureShiftSchemaReady() Then Exit Sub
        ' Filters must be reset before the search reads them.
        BtnNew_Click(Nothing, Nothing)
        BtnSearch_Click(Nothing, Nothing)
    End Sub

    Private Sub BtnNew_Click(sender As Object, e As EventArgs)
        FromDate.EditValue = Now.Date
        ToDate.EditValue = Now.Date

        UserName.Properties.Items.Clear()
        UserName.Properties.Items.Add("جميع المستخدمين")
        Dim DT As DataTable = OBJ.GetDataTable("SELECT UserNo, UserName FROM TblUser ORDER BY UserName")
        If DT IsNot Nothing Then
            For Each R As DataRow In DT.Rows
                UserName.Properties.Items.Add(Convert.ToString(R("UserNo")) & " - " & Convert.ToString(R("UserName")))
            Next
        End If
        ' Index 0 is the all-users entry added before the loop, so the default selection covers
        ' every user; the other entries read like "5 - Name".
        UserName.SelectedIndex = 0

        ShiftStatus.SelectedIndex = 0
        SilaDimensionUi.ApplyBranchLayoutFilter(BranchID, BranchName, ReportLayoutBranchName)
        SilaDimensionUi.ResetReportBranch(BranchID, BranchName)
    End Sub

End Class
