' Runs the account-balance search for the form, then adds counter-party balance markers to the
' rows it bound. SearchAccountBalancesAsync reads the date, currency, branch, cost-centre and
' project filters, awaits the scoped report, and applies it only if the form is still alive and
' neither _balanceSearchVersion nor BalanceFilterKey() changed during the wait. Setting
' GridControl1.DataSource raises DataSourceChanged, which starts FillOtherBalancesAfterBind on
' that same table. Both methods share _balanceReport, _balanceSearchVersion and the filter
' controls, and both stop when a newer search has started.
Imports DevExpress.XtraBars
Imports DevExpress.XtraCharts
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraPrinting
Imports ZaldaTor.Core
Imports DevExpress.XtraSplashScreen
Imports System.Drawing.Text
Imports DevExpress.XtraGrid.Views.Grid
Imports Newtonsoft.Json.Linq
Imports TwainDotNet.Win32
Imports DevExpress.Utils.Helpers
Imports System.Text.RegularExpressions
Imports DevExpress.XtraEditors.Filtering.Templates
Imports DevExpress.Utils.Filtering
Imports TelvaBex.FrmShowImg
Imports System.Windows.Forms.LinkLabel

Partial Public Class FrmTreeMelsavel
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Search, Print and New are disabled while the report loads. Finally turns Search and New back
    ''' on, but Print comes back only when a bound result reports Ready.
    ''' </summary>
    Private Async Function SearchAccountBalancesAsync() As Task
        ClearBalanceReport()
        ' The version and filter key are captured before the await and checked again after it, so
        ' a search overtaken by a newer one or by a filter edit is dropped instead of painted.
        Dim startedVersion As Long = _balanceSearchVersion
        Dim startedFilterKey As String = BalanceFilterKey()
        BtnSearch.Enabled = False
        BtnPrint.Enabled = False
        BtnNew.Enabled = False
        Try
            ' Aging mode means DayNumber is not blank. It needs a balance date, so with no ToDate
            ' it sets a prompt caption and exits, and Finally still re-enables the buttons.
            Dim aging As Boolean = DayNumber.Text.Trim <> ""
            If aging AndAlso ToDate.EditValue Is Nothing Then
                GridView1.ViewCaption = "حدد تاريخ الرصيد أولاً"
                Exit Function
            End If

            Dim rangeStart As DateTime? = Nothing
            Dim rangeEnd As DateTime? = Nothing
            If Not FromDate.EditValue Is Nothing Then rangeStart = CDate(FromDate.DateTime).Date
            ' The end bound is exclusive: a ToDate on the 31st becomes midnight on the 1st of the
            ' next month, so movements during the last chosen day are included.
            If Not ToDate.EditValue Is Nothing Then rangeEnd = CDate(ToDate.DateTime).Date.AddDays(1)

            ' A missing or non-positive currency id falls back to SysCurrID, and a blank currency
            ' name falls back to a default caption.
            Dim currencyId As Long = OBJ.ToDec(CurrID.Text)
            If currencyId <= 0 Then currencyId = SysCurrID
            Dim currencyText As String = CurrName.Text.Trim
            If currencyText = "" Then currencyText = "العملة الأساسية"

            ' ShowHideTree counts as on when UserDr is Nothing. The balance date is ToDate, or
            ' today if it is empty. An unselected HesabType (index -1) is clamped to 0.
            Dim selection = New SilaAccountBalanceReportSelection(OBJ.ToDec(TreeID.Text), OBJ.ToDec(TreeParentLevel.Text), OBJ.ToDec(TreeLevel.Text), CLng(OBJ.ToDec(SelectedTreeID)) <> 0, UserDr Is Nothing OrElse OBJ.ToDec(UserDr("ShowHideTree")) <> 0, TreeGroup.Text.Trim, currencyText, aging, If(Not ToDate.EditValue Is Nothing, CDate(ToDate.DateTime).Date, Date.Today), Date.Today, Math.Max(0, HesabType.SelectedIndex), ShowZeroMelsavel.Checked)
            Dim costFilter As Long? = Nothing
            Dim projectFilter As Long? = Nothing
            ' Zero or negative ids mean no filter and are passed as Nothing.
            If OBJ.ToDec(TreeCostID.Text) > 0 Then costFilter = OBJ.ToDec(TreeCostID.Text)
            If OBJ.ToDec(ProjectID.Text) > 0 Then projectFilter = OBJ.ToDec(ProjectID.Text)
            Dim result = Await SilaScopedAccountBalance.ReadAccountReportAsync(OBJ.SQLconn.ConnectionString, selection, currencyId, SysCurrID, OBJ.ToDec(BranchID.Text), rangeStart, rangeEnd, costFilter, projectFilter)
            ' Nothing is assigned if the form closed, a newer search raised the version, the
            ' filters changed during the await, or the report is not locally current.
            If IsDisposed OrElse Disposing OrElse startedVersion <> _balanceSearchVersion OrElse startedFilterKey <> BalanceFilterKey() OrElse Not SilaScopedAccountBalance.IsAccountReportLocallyCurrent(result) Then Exit Function
            _balanceReport = result
            _balanceFilterKey = startedFilterKey
            _balanceAging = aging
            ' Two scope descriptions are built: a one-line caption joined with dashes and a list
            ' of labelled lines for printing.
            Dim scopeParts As New List(Of String)
            Dim branchName As String = SilaScopedAccountBalance.PrintBranchName(result)
            If branchName <> "" Then scopeParts.Add(branchName)
            If costFilter.HasValue Then scopeParts.Add("مركز التكلفة: " & TreeCostName.Text)
            If projectFilter.HasValue Then scopeParts.Add("المشروع: " & ProjectName.Text)
            scopeParts.Add(currencyText)
            If Not aging AndAlso (rangeStart.HasValue OrElse rangeEnd.HasValue) Then scopeParts.Add("حركات الفترة المحددة")
            _balanceScopeCaption = String.Join(" — ", scopeParts)
            _balanceScopeLines.Clear()
            ' A leading four-character branch prefix is stripped before the label is added, so the
            ' word is not doubled.
            If branchName <> "" Then _balanceScopeLines.Add("الفرع: " & If(branchName.StartsWith("فرع ", StringComparison.Ordinal), branchName.Substring(4), branchName))
            If costFilter.HasValue Then _balanceScopeLines.Add("مركز التكلفة: " & TreeCostName.Text)
            If projectFilter.HasValue Then _balanceScopeLines.Add("المشروع: " & ProjectName.Text)
            _balanceScopeLines.Add("العملة: " & currencyText)
            If Not aging AndAlso (rangeStart.HasValue OrElse rangeEnd.HasValue) Then
                _balanceScopeLines.Add("النطاق: حركات الفترة المحددة")
                If rangeStart.HasValue Then _balanceScopeLines.Add("من تاريخ: " & rangeStart.Value.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture))
                ' Subtracting the day turns the exclusive bound back into the inclusive ToDate the
                ' user chose.
                If rangeEnd.HasValue Then _balanceScopeLines.Add("إلى تاريخ: " & rangeEnd.Value.AddDays(-1).ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture))
            ElseIf aging AndAlso rangeEnd.HasValue Then
                _balanceScopeLines.Add("الرصيد بتاريخ: " & rangeEnd.Value.AddDays(-1).ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture))
            End If
            ' The MelsavelMa and MelsavelDa columns are shown only in aging mode.
            GridView1.Columns("MelsavelMa").Visible = aging
            GridView1.Columns("MelsavelDa").Visible = aging

            ' Totals must not be computed while one or more branch queries are partial: otherwise a
            ' partial report could still display a misleading net total for the rows it has.
            For Each summaryColumnName In {"TreeMelsavel", "HarakaMa", "HarakaDa", "MelsavelMa", "MelsavelDa"}
                Dim summaryColumn = GridView1.Columns(summaryColumnName)
                summaryColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                summaryColumn.DisplayFormat.FormatString = "n3"
                summaryColumn.Summary.Clear()
                If result.AllComplete Then
                    summaryColumn.Summary.Add(DevExpress.Data.SummaryItemType.Sum, summaryColumnName, "{0:N3}")
                End If
            Next
            ' The form-level sums are recomputed only for complete reports and are not touched
            ' here for partial ones.
            If result.AllComplete Then
                SumTreeMelsavel = result.Rows.AsEnumerable().Sum(Function(row) CDec(row("TreeMelsavel")))
                SumMelsavelMa = result.Rows.AsEnumerable().Sum(Function(row) CDec(row("MelsavelMa")))
                SumMelsavelDa = result.Rows.AsEnumerable().Sum(Function(row) CDec(row("MelsavelDa")))
            End If
            GridView1.ViewCaption = _balanceScopeCaption & If(result.AllComplete, "", " — بعض الأرصدة غير متاحة؛ لم يُحسب الإجمالي")
            ' Binding raises DataSourceChanged, which starts FillOtherBalancesAfterBind for this
            ' table.
            GridControl1.DataSource = result.Rows
            GridView1.BestFitColumns()
            BtnPrint.Enabled = result.Ready
            SetUserHistory(0, 0, "عرض تقرير", "عرض [ " & Me.Text & " ] ضمن [ " & _balanceScopeCaption & " ]")
        Catch ex As Exception
            ' Any failure clears the report so no half-bound data stays visible, logs the
            ' exception, and asks for a retry.
            ClearBalanceReport()
            VelratoFailureDiagnostics.Capture(ex, "FrmTreeMelsavel.ScopedSearch", "", Nothing)
            GridView1.ViewCaption = "تعذر قراءة الأرصدة. أعد البحث."
        Finally
            ' Skipped if the form was disposed during the await.
            If Not IsDisposed Then
                BtnSearch.Enabled = True
                BtnNew.Enabled = True
            End If
        End Try
    End Function

    ' Counter-party balances are read in chunks of at most 500 TreeIDs and attached inside
    ' BeginDataUpdate(); version checks keep filter changes from painting stale data.
    Private Async Sub FillOtherBalancesAfterBind(ByVal sender As Object, ByVal e As EventArgs) Handles GridControl1.DataSourceChanged
        ' This is an Async Sub event handler and nothing awaits it, so exceptions must be caught
        ' here. Cancellations are ignored and others are logged.
        Try
            Dim table = TryCast(GridControl1.DataSource, DataTable)
            ' Runs only when the grid is bound to a DataTable, a report is loaded, a TreeID column
            ' exists and colTreeMelsavel is visible.
            If table Is Nothing OrElse _balanceReport Is Nothing OrElse Not table.Columns.Contains("TreeID") OrElse
               colTreeMelsavel Is Nothing OrElse Not colTreeMelsavel.Visible Then Exit Sub
            Dim reportedVersion As Long = _balanceSearchVersion
            ' The helper column is added once per table. Accounts without a marker hold DBNull.
            If Not table.Columns.Contains("__OtherBalances") Then table.Columns.Add("__OtherBalances", GetType(String))
            ' Null and non-positive TreeIDs are skipped and duplicates removed, so each account is
            ' queried once.
            Dim treeIds = table.AsEnumerable().Where(Function(row) Not row.IsNull("TreeID")).Select(Function(row) CLng(row("TreeID"))).
                Where(Function(id) id > 0).Distinct().ToArray()
            If treeIds.Length = 0 Then Exit Sub
            Dim currency = CLng(OBJ.ToDec(CurrID.Text))
            If currency <= 0 Then currency = CLng(SysCurrID)
            Dim costFilter As Long? = Nothing
            Dim projectFilter As Long? = Nothing
            If OBJ.ToDec(TreeCostID.Text) > 0 Then costFilter = OBJ.ToDec(TreeCostID.Text)
            If OBJ.ToDec(ProjectID.Text) > 0 Then projectFilter = OBJ.ToDec(ProjectID.Text)
            ' Capture the selected branch/cost/project scope with this query launch; otherwise
            ' a slow load could fill other-account amounts after filters changed and mix scopes.
            Dim branchFilter As Long? = CLng(OBJ.ToDec(BranchID.Text))
            Dim connectionString As String = OBJ.SQLconn.ConnectionString
            Dim markers As New Dictionary(Of Long, String)()
            ' Example: 1,200 ids give offsets 0, 500 and 1000, which means chunks of 500, 500 and
            ' 200.
            For offset = 0 To treeIds.Length - 1 Step 500
                Dim chunk = treeIds.Skip(offset).Take(500).ToArray()
                Dim chunkMarkers = Await SilaScopedAccountBalance.ReadOtherBalanceMarkersAsync(connectionString, chunk, currency, CLng(SysCurrID), False, branchFilter, costFilter, projectFilter, Nothing)
                ' Checked after every chunk, so a new search or a rebind stops the loop before any
                ' more queries run.
                If IsDisposed OrElse Disposing OrElse reportedVersion <> _balanceSearchVersion OrElse Not Object.ReferenceEquals(GridControl1.DataSource, table) Then Exit Sub
                For Each item In chunkMarkers
                    ' A later chunk overwrites an earlier marker for the same key.
                    markers(item.Key) = item.Value
                Next
            Next
            ' With no markers and the column never shown there is nothing to write. Once the
            ' column has been shown, an empty response still runs the loop to clear stale values.
            If markers.Count = 0 AndAlso Not _otherBalancesShown Then Exit Sub
            ' The row writes are grouped between BeginDataUpdate and EndDataUpdate so the grid
            ' does not refresh per row. Finally makes sure EndDataUpdate always runs.
            GridView1.BeginDataUpdate()
            Try
                For Each row As DataRow In table.Rows
                    Dim value As String = Nothing
                    If Not row.IsNull("TreeID") AndAlso markers.TryGetValue(CLng(row("TreeID")), value) Then
                        row("__OtherBalances") = value
                    Else
                        row("__OtherBalances") = DBNull.Value
                    End If
                Next
            Finally
                GridView1.EndDataUpdate()
            End Try

            If markers.Count > 0 AndAlso Not _otherBalancesShown Then
                ' Show the counter-party column only when this response actually has counter-party rows.
                _otherBalancesShown = True
                colOtherBalances.Visible = True
                ' Placed directly after the balance column.
                colOtherBalances.VisibleIndex = colTreeMelsavel.VisibleIndex + 1
            End If
        Catch ex As OperationCanceledException
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "FrmTreeMelsavel.OtherBalances", "", Nothing)
        End Try
    End Sub

End Class
