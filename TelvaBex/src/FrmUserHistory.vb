' Shows the user activity log stored in TblUserHitory, filtered by user, action type and date
' range, loads it into a grid without blocking the form, and lets the user open the document a row
' refers to, print the grid, refresh it on a timer or delete the matching rows. Load checks
' access, sets up the grid columns, attaches the report shell and column plan, then resets the
' filters through BtnNew_Click without running a query. BtnSearch_Click builds a WHERE fragment,
' bumps a request version and replaces the cancellation source, so only the newest query may bind
' its result. BtnNew_Click and closing the form cancel any pending load. BtnClearTable_Click
' builds its filter fragment from the same controls in the same way before deleting.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns

Public Class FrmUserHistory
    ''' <summary>
    ''' Token source for the grid load in flight. Each search replaces it, and BtnNew_Click and
    ''' FormClosing cancel it, so a stale query exits before binding.
    ''' </summary>
    Private _fillGridCts As Threading.CancellationTokenSource
    ''' <summary>
    ''' Each search increments this and captures the new value. A finished query binds only if its
    ''' captured value still matches, so a slow older query never overwrites newer results.
    ''' </summary>
    Private _fillGridRequestVersion As Integer
    ''' <summary>
    ''' True only while the data source is being assigned inside the BeginUpdate/EndUpdate bracket.
    ''' The Finally block resets it.
    ''' </summary>
    Private _isBindingGrid As Boolean
    ''' <summary>
    ''' Row-count limit for auto-height: a result of 200 rows keeps RowAutoHeight on, and 201 rows
    ''' turn it off.
    ''' </summary>
    Private Const LargeHistoryGridRowAutoHeightLimit As Integer = 200
    ''' <summary>
    ''' Created once by EnsureReportShell, then reused for key handling and for the filter captions
    ''' on printouts.
    ''' </summary>
    Private _shell As SilaReportShellBinder
    Private Const ColumnLayoutVersion As String = "S-C1488"
    ''' <summary>
    ''' Cached by ColumnPlan(), so Attach runs only once per form instance.
    ''' </summary>
    Private _columnPlan As VelratoReportColumnPlan

    ''' <summary>
    ''' Safe to call repeatedly: only the first call builds the binder. Load, ProcessCmdKey and
    ''' BuildPrintFrame all call it before touching _shell.
    ''' </summary>
    Private Sub EnsureReportShell()
        If _shell Is Nothing Then
            _shell = New SilaReportShellBinder(
                Me, ReportFilterRoot, ReportDrawerRoot, ReportAdvancedSummary,
                ReportFilterDrawer, BtnReportFilters, BtnPinReportFilters, ReportDrawerLayout, ReportFilterLayout,
                BtnSearch, PanelControl1, BtnReportMore, ReportCommandsMenu,
                AddressOf SyncReportCommands, Nothing)
            _shell.CommitOnBind(GridControl1)
        End If
    End Sub

    ''' <summary>
    ''' Passed to the shell as its sync callback, so the menu items mirror the enabled state of the
    ''' real buttons.
    ''' </summary>
    Private Sub SyncReportCommands()
        ReportActionBtnLifeShow.Enabled = BtnLifeShow.Enabled
        ReportActionBtnClearTable.Enabled = BtnClearTable.Enabled
    End Sub

    Private Sub ReportCommand_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles ReportActionBtnLifeShow.ItemClick, ReportActionBtnClearTable.ItemClick
        ' Hidden or disabled menu items do nothing, so a menu command never runs an action its
        ' button would refuse.
        If e.Item.Visibility = DevExpress.XtraBars.BarItemVisibility.Never OrElse Not e.Item.Enabled Then Return
        ' Dispatch is by item name, so renaming an item in the designer would silently stop its
        ' command.
        Select Case e.Item.Name
            Case "ReportActionBtnLifeShow"
                BtnLifeShow_Click(BtnLifeShow, EventArgs.Empty)
            Case "ReportActionBtnClearTable"
                BtnClearTable_Click(BtnClearTable, EventArgs.Empty)
        End Select
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, keyData As System.Windows.Forms.Keys) As Boolean
        EnsureReportShell()
        ' The shell gets the key first. A True result means it consumed the key, and base
        ' processing is skipped.
        If _shell.HandleCommandKey(keyData, ActiveControl) Then Return True
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub ApplyHistoryGridRowHeight(data As DataTable)
        ' An empty result (Nothing) or up to 200 rows keeps wrapped, auto-height rows. Larger
        ' results fall back to fixed-height rows.
        GridView1.OptionsView.RowAutoHeight = data Is Nothing OrElse data.Rows.Count <= LargeHistoryGridRowAutoHeightLimit
    End Sub
    Private Sub FrmUserHistory_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Without access the form shows a warning and closes, and Exit Sub stops the rest of the
        ' setup from running on a closing form.
        If Not GlobalVariables.FormAccess(Me.Tag, False) Then
            XtraMessageBox.Show("عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام", "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.Close() : Exit Sub
        End If
        ' Starting value only; ApplyHistoryGridRowHeight resets it on every bound result.
        GridView1.OptionsView.RowAutoHeight = True

        ' Every column gets word wrap and its own memo editor, so long text wraps inside the cell.
        For Each col As DevExpress.XtraGrid.Columns.GridColumn In GridView1.Columns
            Dim gcol = GridView1.Columns.ColumnByName(col.Name)
            gcol.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap  'تعريف الاعمدة من النوع النص المتتابع
            Dim MemodEdit As New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
            gcol.ColumnEdit = MemodEdit
        Next

        With GridView1.Columns.ColumnByName(colEventDate.Name)
            .DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
            .DisplayFormat.FormatString = SysDateFormat
        End With

        EnsureReportShell()
        ColumnPlan()

        ' Resets the filters to today and "all", and clears the grid. No data is queried until a
        ' search runs.
        BtnNew_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' The plan receives three callbacks: the visible column order, the defaults for an older saved
    ''' layout, and the print widths.
    ''' </summary>
    Private Function ColumnPlan() As VelratoReportColumnPlan
        If _columnPlan Is Nothing Then
            _columnPlan = VelratoReportColumnPlan.Attach(Me, GridView1, ColumnLayoutVersion,
                AddressOf HistoryColumnOrder, AddressOf HistoryDefaultsForOldLayout,
                Nothing, AddressOf HistoryPrintWeight)
        End If
        Return _columnPlan
    End Function

    Private Function HistoryColumnOrder() As GridColumn()
        Return {colEventDate, colEventTime, colUserName, colHarakaType, colDocumentTypeName, colDocumentNo, colHarakaWasf, colComputerName}
    End Function

    ''' <summary>
    ''' Hides the internal ID, day and version columns and shows the eight report columns. It
    ''' matches HistoryColumnOrder, so both describe the same visible set.
    ''' </summary>
    Private Sub HistoryDefaultsForOldLayout()
        For Each column In {colIDNumber, colDocumentID, colDayName, colVerNumber}
            column.Visible = False
        Next
        For Each column In {colEventDate, colEventTime, colUserName, colHarakaType, colDocumentTypeName, colDocumentNo, colHarakaWasf, colComputerName}
            column.Visible = True
        Next
    End Sub

    ''' <summary>
    ''' Keyed on FieldName, not on the column name. The description gets 330, for example,
    ''' user/action/sheet get 110, and any unlisted field falls back to 80.
    ''' </summary>
    Private Shared Function HistoryPrintWeight(column As GridColumn) As Integer
        Select Case column.FieldName
            Case "HarakaWasf" : Return 330
            Case "UserName", "HarakaType", "DocumentTypeName" : Return 110
            Case "EventDate", "ComputerName" : Return 95
            Case Else : Return 80
        End Select
    End Function

    Private Sub BtnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnNew.Click
        ' Stops the auto-refresh and cancels a pending load. The awaiting search then sees
        ' IsCancellationRequested and exits without binding old results.
        SearchTimer.Enabled = False
        If _fillGridCts IsNot Nothing Then
            _fillGridCts.Cancel()
        End If

        FromDate.EditValue = Now.Date
        ToDate.EditValue = Now.Date
        OBJ.FillDxList(UserName, "SELECT * FROM TblUser", "UserName", "UserNo")
        ' The "all" entry sits at index 0, which is why search and clear treat SelectedIndex > 0
        ' as an active filter.
        UserName.Properties.Items.Insert(0, "جميع المستخدمين")
        UserName.SelectedIndex = 0
        ' The action-type list comes from distinct values already logged, so it only offers types
        ' that exist in the table.
        OBJ.FillDxList(HarakaType, "SELECT DISTINCT HarakaType FROM TblUserHitory", "HarakaType")
        HarakaType.Properties.Items.Insert(0, "كل الحركات")
        HarakaType.SelectedIndex = 0
        GridControl1.DataSource = Nothing

    End Sub

    Private Function BuildPrintFrame(company As VelratoReportFrameCompany) As VelratoReportFrameInfo
        EnsureReportShell()
        Dim info As New VelratoReportFrameInfo With {
            .Title = "تقرير حركة المستخدمين",
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now,
            .Company = company
        }
        ' Uses the shell's applied filter title when it is not Nothing, otherwise the current
        ' filter values.
        info.AddFilters(If(_shell.AppliedFilterTitle, _shell.CaptureFilters()))
        Return info
    End Function

    ''' <summary>
    ''' The caller owns the returned link and its PrintingSystem; BtnPrint_Click disposes both after
    ''' preview.
    ''' </summary>
    Friend Function BuildPrintLink(Optional company As VelratoReportFrameCompany = Nothing) As DevExpress.XtraPrinting.PrintableComponentLink
        Dim PS As DevExpress.XtraPrinting.PrintingSystem = New DevExpress.XtraPrinting.PrintingSystem()
        Dim link As New DevExpress.XtraPrinting.PrintableComponentLink(PS)
        PS.Links.Add(link)
        link.Component = GridControl1
        ' Right-to-left preparation and the column plan's print setup run before the frame header
        ' and filters are applied.
        SilaGridPrint.PrepareRightToLeft(link)
        ColumnPlan().PreparePrint(link)
        link.RightToLeftLayout = True
        VelratoReportFrame.Apply(link, BuildPrintFrame(company))
        PS.ExportOptions.PrintPreview.DefaultFileName = "تقرير حركة المستخدمين"
        Return link
    End Function

    Private Sub BtnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPrint.Click
        Dim link = BuildPrintLink(Nothing)
        ' The document is generated before it is handed to the viewer, so the preview has pages to
        ' show.
        link.CreateDocument()
        FrmReport.docViewer.DocumentSource = link
        FrmReport.docViewer.Refresh()
        FrmReport.DocumentTitel = Me.Text
        FrmReport.DocumentNo = ""
        FrmReport.HesabNum = ""
        FrmReport.reciver_number = ""
        FrmReport.ShowDialog()
        ' Detaches the document first, so the viewer keeps no reference to the link that is
        ' disposed next.
        FrmReport.docViewer.DocumentSource = Nothing
        ' The printing system is captured before the link is disposed, so it can be disposed
        ' afterwards.
        Dim printSystem = link.PrintingSystem
        link.Dispose()
        printSystem.Dispose()
        SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ]  عند الساعة: " & Now() & " ")
    End Sub

    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Try
            ' DocumentType is the sheet's type looked up through TblSheet, while SheetID is the
            ' raw value stored in the log row. Unparsable text is handled by OBJ.ToDec.
            Dim DocumentType = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colDocumentType), Nothing)
            Dim SheetID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colSheetID), Nothing)
            Dim DocumentID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colDocumentID), Nothing)
            ' A row with no document ID, including restricted rows where the query returns 0,
            ' opens nothing.
            If DocumentID = 0 Then Exit Sub
            Dim harakaTypeText = GridView1.GetFocusedRowCellDisplayText(colHarakaType)
            ' Type 0 means no sheet type was found. Such rows try the fixed-asset forms, chosen by
            ' the action text.
            If DocumentType = 0 AndAlso TryOpenFixedAssetHistoryTarget(harakaTypeText, DocumentID) Then Exit Sub
            ' Types 1–6 and 10 open FrmFatora, 8–9 open FrmEsal and 11 opens FrmQaidMaly. Any
            ' other type does nothing.
            If DocumentType = 1 Or DocumentType = 2 Or DocumentType = 3 Or DocumentType = 4 Or DocumentType = 5 Or DocumentType = 6 Or DocumentType = 10 Then

                ' This instance exists only to compare Name and Text with the open forms. If a
                ' match is found, that form is raised and this instance is disposed unshown.
                Dim fatorat As New FrmFatora
                For Each openForm As Form In My.Application.OpenForms
                    If openForm.Name = fatorat.Name And fatorat.Text = openForm.Text Then
                        If openForm.WindowState = FormWindowState.Minimized Then openForm.WindowState = FormWindowState.Normal
                        ' Toggling TopMost on and off brings the form to the front without leaving
                        ' it always on top.
                        openForm.TopMost = True
                        openForm.TopMost = False
                        fatorat.Dispose()
                        Exit Sub
                    End If
                Next

                ' Sheet and document ID are set before Show, so the form opens on that document,
                ' owned by this one.
                fatorat.DocumentType_Sheet = SheetID
                fatorat.SelectedFatoraID = DocumentID
                fatorat.MinimizeBox = False
                fatorat.Show(Me)
            ElseIf DocumentType = 8 Or DocumentType = 9 Then
                Dim esalat As New FrmEsal
                For Each openForm As Form In My.Application.OpenForms
                    If openForm.Name = esalat.Name And esalat.Text = openForm.Text Then
                        openForm.WindowState = FormWindowState.Normal
                        openForm.TopMost = True
                        openForm.TopMost = False
                        esalat.Dispose()
                        Exit Sub
                    End If
                Next

                esalat.DocumentType_Sheet = SheetID
                esalat.SelectedEsalID = DocumentID
                esalat.MinimizeBox = False
                esalat.Show(Me)
            ElseIf DocumentType = 11 Then
                Dim qaid As New FrmQaidMaly
                For Each openForm As Form In My.Application.OpenForms
                    If openForm.Name = qaid.Name And qaid.Text = openForm.Text Then
                        openForm.WindowState = FormWindowState.Normal
                        openForm.TopMost = True
                        openForm.TopMost = False
                        qaid.Dispose()
                        Exit Sub
                    End If
                Next

                qaid.DocumentType_Sheet = SheetID
                qaid.SelectedQaidMalyID = DocumentID
                qaid.MinimizeBox = False
                qaid.Show(Me)
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmUserHistory.GridView1_DoubleClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub
    Private Function TryOpenFixedAssetHistoryTarget(harakaType As String, documentId As Long) As Boolean
        ' The depreciation keyword is tested first, so text that contains both keywords opens the
        ' depreciation run rather than the asset card.
        If documentId = 0 OrElse String.IsNullOrWhiteSpace(harakaType) Then Return False
        If harakaType.Contains("إهلاك") Then
            OpenFixedAssetDepRunFromHistory(documentId)
            Return True
        ElseIf harakaType.Contains("أصل") OrElse harakaType.Contains("الأصول") Then
            OpenFixedAssetCardFromHistory(documentId)
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub OpenFixedAssetCardFromHistory(assetId As Long)
        ' Reuses the first open asset card and points it at the asset. A new card is created only
        ' when none is open.
        For Each openForm As Form In My.Application.OpenForms
            Dim card = TryCast(openForm, FrmFixedAssetCard)
            If card IsNot Nothing Then
                card.OpenAsset(assetId)
                card.Activate()
                Exit Sub
            End If
        Next

        Dim newCard As New FrmFixedAssetCard
        newCard.OpenAsset(assetId)
        newCard.MinimizeBox = False
        newCard.Show(Me)
    End Sub

    Private Sub OpenFixedAssetDepRunFromHistory(depRunId As Long)
        ' Same reuse rule for the depreciation form: the first open instance gets the run,
        ' otherwise a new one is shown.
        For Each openForm As Form In My.Application.OpenForms
            Dim depreciationForm = TryCast(openForm, FrmFixedAssetDepreciation)
            If depreciationForm IsNot Nothing Then
                depreciationForm.OpenDepRun(depRunId)
                depreciationForm.Activate()
                Exit Sub
            End If
        Next

        Dim newDepreciation As New FrmFixedAssetDepreciation
        newDepreciation.OpenDepRun(depRunId)
        newDepreciation.MinimizeBox = False
        newDepreciation.Show(Me)
    End Sub
    Private Sub BtnLifeShow_Click(sender As Object, e As EventArgs) Handles BtnLifeShow.Click
        ' From now on every timer tick reruns the search. BtnNew_Click is the handler shown that
        ' turns it off again.
        SearchTimer.Enabled = True
    End Sub
    Private Sub SearchTimer_Tick(sender As Object, e As EventArgs) Handles SearchTimer.Tick
        ' Passes Nothing as e, so timed refreshes are not written to the user history log.
        BtnSearch_Click(Nothing, Nothing)
    End Sub

    Private Sub FrmUserHistory_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Cancelling lets an awaiting search exit quietly. Nulling the field stops later code from
        ' reusing a disposed source.
        If _fillGridCts IsNot Nothing Then
            _fillGridCts.Cancel()
            _fillGridCts.Dispose()
            _fillGridCts = Nothing
        End If
    End Sub

    Private Sub GridView1_MouseWheel(sender As Object, e As MouseEventArgs) Handles GridView1.MouseWheel
        ' The wheel moves focus by one row. At row 0 scrolling up does nothing, and on the last
        ' row scrolling down does nothing.
        If GridView1.RowCount > 0 Then
            GridView1.Focus() ' Ensure this Control Have Focus To Catch Up Event 'e.Handled'

            Dim row = GridView1.FocusedRowHandle
            If e.Delta > 0 Then ' View Previous Row
                If row > 0 Then
                    GridView1.FocusedRowHandle = row - 1
                End If
            Else ' View Next Row
                If row < GridView1.RowCount - 1 Then
                    GridView1.FocusedRowHandle = row + 1
                End If
            End If
            ' Marking the event handled stops the grid's normal wheel scrolling, so only the focus
            ' change happens.
            DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True ' No More Action
        End If
    End Sub
    Private Sub BtnClearTable_Click(sender As Object, e As EventArgs) Handles BtnClearTable.Click
        ' Only a User value that converts to 0 may delete. Any other value returns without a
        ' message.
        If OBJ.ToDec(User, Nothing) <> 0 Then Exit Sub

        If XtraMessageBox.Show("هـل تريد تأكيد حذف الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then Exit Sub

        Dim where As String = ""
        ' The filter fragment is built exactly as in BtnSearch_Click. The action text doubles
        ' single quotes, and the dates are formatted yyyy-MM-dd for BETWEEN.
        If UserName.SelectedIndex > 0 Then where &= " AND UserNo=" & OBJ.ToDec(UserName.SelectedItem.Value1, Nothing)
        If HarakaType.SelectedIndex > 0 Then where += " AND HarakaType=N'" & HarakaType.Text.Trim().Replace("'", "''") & "'"
        If FromDate.EditValue <> Nothing And ToDate.EditValue <> Nothing Then
            where += " AND EventDate BETWEEN'" & Format(FromDate.EditValue, "yyyy-MM-dd") & "' AND '" & Format(ToDate.EditValue, "yyyy-MM-dd") & "' "
        End If
        ' OBJ.SqlCommand reports failure through the returned text: a non-empty ERR means the
        ' delete failed.
        ERR = OBJ.SqlCommand("DELETE FROM TblUserHitory WHERE 1=1 " & where, False)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "خطأ في مسح حركة المستخدمين" & vbNewLine & ERR.Trim, "FrmUserHistory.BtnClearTable_Click", Me, MessageBoxIcon.Exclamation)
        End If
        ' The log entry and the reload below run whether or not ERR was empty.
        SetUserHistory(0, 0, "مسح حركة المستخدمين", "مسح حركة المستخدمين  عند الساعة: " & Now() & " ")
        ' Reloads with e = Nothing, so the refresh adds no "view report" log entry.
        BtnSearch_Click(Nothing, Nothing)
    End Sub

    Private Async Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSearch.Click
        Dim where As String = ""
        If UserName.SelectedIndex > 0 Then where &= " AND UserNo=" & OBJ.ToDec(UserName.SelectedItem.Value1, Nothing)
        If HarakaType.SelectedIndex > 0 Then where += " AND HarakaType=N'" & HarakaType.Text.Trim().Replace("'", "''") & "'"
        If FromDate.EditValue <> Nothing And ToDate.EditValue <> Nothing Then
            where += " AND EventDate BETWEEN'" & Format(FromDate.EditValue, "yyyy-MM-dd") & "' AND '" & Format(ToDate.EditValue, "yyyy-MM-dd") & "' "
        End If

        _fillGridRequestVersion += 1
        Dim requestVersion = _fillGridRequestVersion
        ' The previous source is cancelled before being replaced. The older awaiting call still
        ' holds its own token and sees the cancellation.
        If _fillGridCts IsNot Nothing Then
            _fillGridCts.Cancel()
            _fillGridCts.Dispose()
        End If

        _fillGridCts = New Threading.CancellationTokenSource()
        Dim ct = _fillGridCts.Token

        Try
            Dim q As String
            Dim dt As DataTable
            Dim hasLink As String
            ' Unrestricted sessions select every log column plus looked-up names. Restricted
            ' sessions list columns explicitly, blank DocumentID and HarakaWasf unless hasLink
            ' holds, and append the restriction condition.
            If Not SilaDocumentClassification.IsRestrictedSession() Then
                q = "SELECT (SELECT DocumentType FROM TblSheet WHERE SheetID=a.DocumentType) AS DocumentType, a.DocumentType AS SheetID, *, (SELECT UserName FROM TblUser WHERE UserNo=a.UserNo) AS UserName, (SELECT SheetName FROM TblSheet WHERE SheetID=a.DocumentType) AS DocumentTypeName FROM TblUserHitory a WHERE IDNumber=IDNumber  " & where & " ORDER BY IDNumber DESC"
            Else
                hasLink = SilaClassifiedStatementRows.UserHistoryHasReliableDocumentLink("s")
                q = "SELECT ISNULL(s.DocumentType,0) AS DocumentType, a.DocumentType AS SheetID, a.IDNumber, CASE WHEN " & hasLink & " THEN a.DocumentID ELSE 0 END AS DocumentID, a.HarakaType, a.EventDate, a.EventTime, a.DayName, CASE WHEN " & hasLink & " THEN ISNULL(a.HarakaWasf,N'') ELSE N'' END AS HarakaWasf, a.UserNo, a.ComputerName, a.VerNumber, (SELECT UserName FROM TblUser WHERE UserNo=a.UserNo) AS UserName, ISNULL(s.SheetName,N'') AS DocumentTypeName FROM TblUserHitory a LEFT JOIN TblSheet s ON s.SheetID=a.DocumentType WHERE a.IDNumber=a.IDNumber " & where & SilaClassifiedStatementRows.RestrictedUserHistoryCondition("a", "s") & " ORDER BY a.IDNumber DESC"
            End If
            ' The token is passed to the loader, so a cancellation can end the wait with
            ' OperationCanceledException.
            dt = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync(q, 30, ct)
            ' Three guards: this token was cancelled, a newer search has started, or the form is
            ' gone. Any of them discards the result.
            If ct.IsCancellationRequested OrElse requestVersion <> _fillGridRequestVersion OrElse IsDisposed Then Exit Sub

            ' Row height is chosen before the data is assigned, inside the update bracket, so the
            ' grid redraws once.
            _isBindingGrid = True
            GridControl1.BeginUpdate()
            GridView1.BeginDataUpdate()
            Try
                ApplyHistoryGridRowHeight(dt)
                GridControl1.DataSource = dt
            Finally
                GridView1.EndDataUpdate()
                GridControl1.EndUpdate()
                _isBindingGrid = False
            End Try
        Catch ex As OperationCanceledException
            Exit Sub
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("خطأ أثناء تحميل البيانات.", ex, "FrmUserHistory.BtnSearch_Click", Me, "خطأ أثناء تحميل البيانات: " & ex.Message, MessageBoxIcon.Exclamation, "")
            Exit Sub
        End Try

        ' Only user-initiated searches are logged. The timer and the delete pass Nothing for e.
        If Not IsNothing(e) Then SetUserHistory(0, 0, "عرض تقرير", "عرض [ " & Me.Text & " ]  عند الساعة: " & Now() & " ")

        BtnPrint.Select()
    End Sub

End Class
