' Lets the user pick one shift, several shifts, or every shift in a date range, and turns that
' choice into the shift IDs and rows that the refresh and print code use. The constructor wires
' the designer controls to their handlers. The Load handler then checks permission, picks a
' default shift, sets the date range and paper size, fills the selector, refreshes and may
' auto-print. The selector list is rebuilt lazily: date edits only set ShiftSelectorNeedsReload,
' the list reloads on the next popup, and closing the popup triggers a refresh. Printed grid cells
' and totals can be re-formatted through a per-view map of number kinds.
Imports DevExpress.XtraEditors
Imports TelvaBex.VelratoNumberFormat

Partial Public Class FrmShiftAnalysis
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Keyed by grid view, so each view holds at most one attached IDisposable.
    ''' </summary>
    Private ReadOnly _shiftNumberAttachments As New Dictionary(Of DevExpress.XtraGrid.Views.Grid.GridView, IDisposable)

    ''' <summary>
    ''' Starts from the legacy print text and only re-formats it when that text is non-empty and the
    ''' column's field is registered in ShiftNumberFields for this view; otherwise the legacy text
    ''' is returned unchanged.
    ''' </summary>
    Private Function ShiftPrintCell(view As DevExpress.XtraGrid.Views.Grid.GridView, handle As Integer, column As DevExpress.XtraGrid.Columns.GridColumn) As String
        Dim oldValue As String = ShiftLegacyPrintCell(view, handle, column)
        If oldValue = "" Then Return oldValue
        Dim kind As VelratoNumberKind
        If Not ShiftNumberFields(view).TryGetValue(column.FieldName, kind) Then Return oldValue
        Dim row = view.GetDataRow(handle)
        Dim rawColumn = "__Number_" & column.FieldName
        ' Prefers a hidden "__Number_<field>" column of the underlying DataRow. For field Total,
        ' row("__Number_Total") is read when the table has that column; without a DataRow or that
        ' column, the grid cell value is used.
        Dim rawValue As Object = If(row IsNot Nothing AndAlso row.Table.Columns.Contains(rawColumn), row(rawColumn), view.GetRowCellValue(handle, column))
        Return VelratoNumberOutputOnly.Text(_shiftNumberOutput, kind, rawValue, oldValue)
    End Function

    ''' <summary>
    ''' Same lookup for footer totals: a field with no registered kind keeps the legacy string, and
    ''' otherwise the decimal total is formatted with the legacy text passed along.
    ''' </summary>
    Private Function ShiftPrintTotal(view As DevExpress.XtraGrid.Views.Grid.GridView, field As String, total As Decimal, legacy As String) As String
        Dim kind As VelratoNumberKind
        If Not ShiftNumberFields(view).TryGetValue(field, kind) Then Return legacy
        Return VelratoNumberOutputOnly.Text(_shiftNumberOutput, kind, total, legacy)
    End Function

#Region "Designer Support Functions"
    ''' <summary>
    ''' 0 means no shift. Load, PopulateShiftSelector and ResolveShiftSelection all treat 0 as unset
    ''' and fill it in.
    ''' </summary>
    Public Property SelectedShiftID As Long
    ''' <summary>
    ''' When combined with CloseAfterAutoPrintIfNoAnalysisPermission, Load prints the close report
    ''' and then closes the form for users who cannot open the analysis.
    ''' </summary>
    Public Property AutoPrintCloseReport As Boolean
    Public Property ForceThermalPrint As Boolean
    Public Property CloseAfterAutoPrintIfNoAnalysisPermission As Boolean
    Private ReadOnly TabPages As New List(Of ShiftTabInfo)
    Private CurrentCardKhazenaName As String = ""
    Private CurrentPrintTitle As String = ""
    Private ReadOnly ActiveShiftIDs As New List(Of Long)
    ''' <summary>
    ''' Both modes start Normal, and Load switches both to Pending when ShowPendingReviewOnLoad is
    ''' set.
    ''' </summary>
    Private FatoraViewMode As ShiftAuditViewMode = ShiftAuditViewMode.Normal
    Private EsalViewMode As ShiftAuditViewMode = ShiftAuditViewMode.Normal
    ''' <summary>
    ''' Set again whenever the date range changes, so that the next popup of ShiftSelector requeries
    ''' the list.
    ''' </summary>
    Private ShiftSelectorNeedsReload As Boolean = True
    Public Property ShowPendingReviewOnLoad As Boolean
        Get
            Return _ShowPendingReviewOnLoad
        End Get
        Set(value As Boolean)
            _ShowPendingReviewOnLoad = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' InitializeComponent must run first because every later line touches designer controls. The
    ''' menu is built before BtnPrint.DropDownControl points at it. Clicking BtnPrint only opens
    ''' that menu; it does not print directly.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()
        BuildPrintMenu()
        AttachDesignedGridHandlers()
        AddHandler BtnRefresh.Click, AddressOf BtnRefresh_Click
        BtnPrint.DropDownControl = PrintMenu
        AddHandler BtnPrint.Click, Sub() BtnPrint.ShowDropDown()
        AddHandler BtnUnlock.Click, AddressOf BtnUnlock_Click
        AddHandler BtnFatoraDeleted.Click, AddressOf BtnFatoraDeleted_Click
        AddHandler BtnFatoraPending.Click, AddressOf BtnFatoraPending_Click
        AddHandler BtnEsalDeleted.Click, AddressOf BtnEsalDeleted_Click
        AddHandler BtnEsalPending.Click, AddressOf BtnEsalPending_Click
        AddHandler ShiftSelector.QueryPopUp, AddressOf ShiftSelector_QueryPopUp
        AddHandler ShiftSelector.Closed, AddressOf ShiftSelector_Closed
        AddHandler ShiftFromDate.EditValueChanged, AddressOf ShiftDateRange_EditValueChanged
        AddHandler ShiftToDate.EditValueChanged, AddressOf ShiftDateRange_EditValueChanged
        AddHandler XtraTabControl1.SelectedPageChanged, AddressOf XtraTabControl1_SelectedPageChanged
        AddHandler Me.Load, AddressOf FrmShiftAnalysis_Load
    End Sub

    ''' <summary>
    ''' Clears existing links first, so a repeated call does not duplicate entries. Of the three
    ''' items, only the current-tab entry begins a new group.
    ''' </summary>
    Private Sub BuildPrintMenu()
        PrintMenu.ItemLinks.Clear()
        AddPrintItem("قفل وردية", ShiftPrintScope.CloseReport, False)
        AddPrintItem("طباعة التبويب الحالي", ShiftPrintScope.CurrentTab, True)
        AddPrintItem("طباعة كل تفاصيل الوردية", ShiftPrintScope.AllDetails, False)
    End Sub

    ''' <summary>
    ''' Stores the scope as its enum name in Tag, and PrintItem_ItemClick parses that name back, so
    ''' tags and ShiftPrintScope names must stay in step.
    ''' </summary>
    Private Sub AddPrintItem(caption As String, scope As ShiftPrintScope, beginGroup As Boolean)
        Dim item As New DevExpress.XtraBars.BarButtonItem(BarManager1, caption)
        item.Tag = scope.ToString()
        AddHandler item.ItemClick, AddressOf PrintItem_ItemClick
        PrintMenu.ItemLinks.Add(item, beginGroup)
    End Sub

    Private Sub PrintItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        Dim scope As ShiftPrintScope = CType([Enum].Parse(GetType(ShiftPrintScope), Convert.ToString(e.Item.Tag)), ShiftPrintScope)
        PrintReport(scope, GetSelectedPrintPaper())
    End Sub

    ''' <summary>
    ''' An empty or missing combo falls back to the default. Exactly "A5" gives A5, any text
    ''' containing "80" (such as "80*80") gives Thermal80, and anything else gives A4.
    ''' SetPrintPaperComboValue writes these same strings.
    ''' </summary>
    Private Function GetSelectedPrintPaper() As ShiftPrintPaper
        If PrintPaperCombo Is Nothing OrElse PrintPaperCombo.Text.Trim() = "" Then
            Return GetDefaultShiftPrintPaper()
        End If
        If PrintPaperCombo.Text.Trim() = "A5" Then Return ShiftPrintPaper.A5
        If PrintPaperCombo.Text.Trim().Contains("80") Then Return ShiftPrintPaper.Thermal80
        Return ShiftPrintPaper.A4
    End Function

    ''' <summary>
    ''' Reads PaperType from ProgDr, where 1 is A4, 2 is A5 and 3 is Thermal80. Other values, a
    ''' missing column or any exception fall through to A5 for shift employees and A4 for everyone
    ''' else.
    ''' </summary>
    Private Function GetDefaultShiftPrintPaper() As ShiftPrintPaper
        Try
            If ProgDr IsNot Nothing AndAlso ProgDr.Table IsNot Nothing AndAlso ProgDr.Table.Columns.Contains("PaperType") Then
                Select Case CInt(OBJ.ToDec(ProgDr("PaperType"), Nothing))
                    Case 1 : Return ShiftPrintPaper.A4
                    Case 2 : Return ShiftPrintPaper.A5
                    Case 3 : Return ShiftPrintPaper.Thermal80
                End Select
            End If
        Catch
        End Try
        Return If(SilaShiftService.IsCurrentUserShiftEmployee(), ShiftPrintPaper.A5, ShiftPrintPaper.A4)
    End Function

    Private Sub ApplyDefaultShiftPrintPaper()
        SetPrintPaperComboValue(GetDefaultShiftPrintPaper())
    End Sub

    Private Sub SetPrintPaperComboValue(paper As ShiftPrintPaper)
        If PrintPaperCombo Is Nothing Then Return
        Select Case paper
            Case ShiftPrintPaper.A5
                PrintPaperCombo.EditValue = "A5"
            Case ShiftPrintPaper.Thermal80
                PrintPaperCombo.EditValue = "80*80"
            Case Else
                PrintPaperCombo.EditValue = "A4"
        End Select
    End Sub

    ''' <summary>
    ''' Snapshots the checked IDs and the all-shifts state before clearing, so checks survive a
    ''' reload. The all-shifts entry (value -1) is always first, followed by up to 300 shifts,
    ''' newest first. IsLoadingShiftSelector keeps the date-change and Closed handlers quiet while
    ''' items change.
    ''' </summary>
    Private Sub PopulateShiftSelector()
        If ShiftSelector Is Nothing Then Return
        IsLoadingShiftSelector = True
        Dim previousSelected = GetCheckedShiftIDs()
        Dim previousAllScope = IsAllShiftsChecked()
        Dim fromDate = Date.Today
        Dim toDate = Date.Today
        If ShiftFromDate IsNot Nothing AndAlso ShiftFromDate.EditValue IsNot Nothing AndAlso IsDate(ShiftFromDate.EditValue) Then
            fromDate = CDate(ShiftFromDate.EditValue)
        End If
        If ShiftToDate IsNot Nothing AndAlso ShiftToDate.EditValue IsNot Nothing AndAlso IsDate(ShiftToDate.EditValue) Then
            toDate = CDate(ShiftToDate.EditValue)
        End If
        ' A reversed range is swapped here to fill the list; ResolveShiftSelection instead rejects
        ' a reversed range for the all-shifts scope.
        If fromDate > toDate Then
            Dim swapDate = fromDate
            fromDate = toDate
            toDate = swapDate
        End If

        ShiftSelector.Properties.Items.Clear()
        Dim allItem As New DevExpress.XtraEditors.Controls.CheckedListBoxItem(CType(-1L, Object), "كل الورديات", If(previousAllScope, CheckState.Checked, CheckState.Unchecked), True)
        ShiftSelector.Properties.Items.Add(allItem)
        Dim sql =
        "
SELECT TOP(300) ShiftID,
       ISNULL(NULLIF(ShiftNo,N''), CONVERT(nvarchar(50), ShiftID)) AS ShiftNo,
       ISNULL(UserName,N'') AS UserName,
       ISNULL(KhazenaName,N'') AS KhazenaName,
       OpenDate,
       OpenTime,
       ShiftStatus
FROM TblUserShift
WHERE CONVERT(date, OpenDate) BETWEEN '" & Format(fromDate, "yyyy-MM-dd") & "' AND '" & Format(toDate, "yyyy-MM-dd") & "'
ORDER BY ISNULL(OpenDate,'1900-01-01') DESC, ISNULL(OpenTime,'00:00:00') DESC, ShiftID DESC"
        Dim dt = OBJ.GetDataTable(sql)
        Dim hasPreviousInRange As Boolean
        If dt IsNot Nothing Then
            For Each r As DataRow In dt.Rows
                Dim shiftIDValue As Long = CLng(OBJ.ToDec(r("ShiftID"), Nothing))
                ' With no shift chosen yet, the first row, which is the newest opened shift in
                ' range, becomes SelectedShiftID.
                If SelectedShiftID = 0 Then SelectedShiftID = shiftIDValue
                Dim text = Convert.ToString(r("ShiftNo")).Trim()
                If text = "" Then text = shiftIDValue.ToString()
                text &= " - " & Convert.ToString(r("UserName")).Trim()
                If Not IsDBNull(r("OpenDate")) Then text &= " - " & Format(CDate(r("OpenDate")), "yyyy/MM/dd")
                ' A ShiftStatus of 0 is labelled open; any other value is labelled closed.
                text &= If(OBJ.ToDec(r("ShiftStatus"), Nothing) = 0, " - مفتوحة", " - مقفلة")
                ' Checked if it was checked before the reload (unless all-shifts was on), or, when
                ' nothing was checked before, if it equals SelectedShiftID. Example: with previous
                ' checks {12, 15} and a new range holding 15 and 18, only 15 is checked.
                Dim shouldCheck = (Not previousAllScope AndAlso previousSelected.Contains(shiftIDValue)) OrElse
                                  (previousSelected.Count = 0 AndAlso Not previousAllScope AndAlso shiftIDValue = SelectedShiftID)
                Dim checkState = If(shouldCheck, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
                If checkState = CheckState.Checked Then hasPreviousInRange = True
                ShiftSelector.Properties.Items.Add(New DevExpress.XtraEditors.Controls.CheckedListBoxItem(CType(shiftIDValue, Object), text, checkState, True))
            Next
        End If
        ' If no earlier choice is in the new range, the first real shift (index 1, after the
        ' all-shifts entry) is checked and becomes SelectedShiftID; with no shifts in range,
        ' SelectedShiftID is reset to 0.
        If Not previousAllScope AndAlso Not hasPreviousInRange Then
            If ShiftSelector.Properties.Items.Count > 1 Then
                Dim firstShift = ShiftSelector.Properties.Items(1)
                If firstShift IsNot Nothing Then
                    firstShift.CheckState = CheckState.Checked
                    SelectedShiftID = CLng(OBJ.ToDec(firstShift.Value, Nothing))
                End If
            Else
                SelectedShiftID = 0
            End If
        End If
        ShiftSelectorNeedsReload = False
        IsLoadingShiftSelector = False
    End Sub

    ''' <summary>
    ''' Puts both date editors on a single day: the requested shift's OpenDate when the caller
    ''' supplied a shift, otherwise today.
    ''' </summary>
    Private Sub InitializeShiftDateRange(hasRequestedShift As Boolean)
        Dim displayDate As Date = Date.Today
        If hasRequestedShift AndAlso SelectedShiftID <> 0 Then
            Dim requestedShift As DataRow = SilaShiftService.GetShiftRow(SelectedShiftID)
            If requestedShift IsNot Nothing AndAlso requestedShift.Table.Columns.Contains("OpenDate") AndAlso Not IsDBNull(requestedShift("OpenDate")) AndAlso IsDate(requestedShift("OpenDate")) Then
                displayDate = CDate(requestedShift("OpenDate"))
            End If
        End If
        If ShiftFromDate IsNot Nothing Then ShiftFromDate.EditValue = displayDate
        If ShiftToDate IsNot Nothing Then ShiftToDate.EditValue = displayDate
        ShiftSelectorNeedsReload = True
    End Sub

    ''' <summary>
    ''' Only flags a reload, so the shift query runs on the next popup instead of on every date
    ''' change.
    ''' </summary>
    Private Sub ShiftDateRange_EditValueChanged(sender As Object, e As EventArgs)
        If IsLoadingShiftSelector Then Return
        ShiftSelectorNeedsReload = True
    End Sub

    Private Sub ShiftSelector_QueryPopUp(sender As Object, e As System.ComponentModel.CancelEventArgs)
        If ShiftSelectorNeedsReload Then PopulateShiftSelector()
    End Sub

    ''' <summary>
    ''' Closing the popup reruns the refresh with the new checks, except while the list is being
    ''' loaded.
    ''' </summary>
    Private Sub ShiftSelector_Closed(sender As Object, e As DevExpress.XtraEditors.Controls.ClosedEventArgs)
        If IsLoadingShiftSelector Then Return
        BtnRefresh_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Returns False only for the all-shifts scope with missing, invalid or reversed dates, after
    ''' warning the user. Otherwise it returns True even when no shift resolves, leaving
    ''' ActiveShiftRows as Nothing.
    ''' </summary>
    Private Function ResolveShiftSelection() As Boolean
        ActiveShiftIDs.Clear()
        IsAllShiftScope = IsAllShiftsChecked()
        If IsAllShiftScope Then
            Dim missingDateRange = ShiftFromDate Is Nothing OrElse ShiftToDate Is Nothing
            If Not missingDateRange Then
                missingDateRange = ShiftFromDate.EditValue Is Nothing OrElse ShiftToDate.EditValue Is Nothing
            End If
            If Not missingDateRange Then
                missingDateRange = Not IsDate(ShiftFromDate.EditValue) OrElse Not IsDate(ShiftToDate.EditValue)
            End If
            If missingDateRange Then
                XtraMessageBox.Show("عند اختيار كل الورديات يجب تحديد تاريخ البداية والنهاية.", "تحليل وردية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

            Dim fromDate = CDate(ShiftFromDate.EditValue)
            Dim toDate = CDate(ShiftToDate.EditValue)
            If fromDate > toDate Then
                XtraMessageBox.Show("تاريخ البداية يجب أن يكون قبل تاريخ النهاية.", "تحليل وردية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

            Dim sql = "
SELECT ShiftID
FROM TblUserShift
WHERE CONVERT(date, OpenDate) BETWEEN '" & Format(fromDate, "yyyy-MM-dd") & "' AND '" & Format(toDate, "yyyy-MM-dd") & "'
ORDER BY OpenDate, OpenTime, ShiftID"
            Dim dt = OBJ.GetDataTable(sql)
            If dt IsNot Nothing Then
                For Each r As DataRow In dt.Rows
                    ActiveShiftIDs.Add(CLng(OBJ.ToDec(r("ShiftID"), Nothing)))
                Next
            End If
        Else
            ' Takes the positive checked IDs; when none are checked, it falls back to
            ' SelectedShiftID if that is set.
            For Each id In GetCheckedShiftIDs()
                If id > 0 Then ActiveShiftIDs.Add(id)
            Next
            If ActiveShiftIDs.Count = 0 AndAlso SelectedShiftID <> 0 Then ActiveShiftIDs.Add(SelectedShiftID)
        End If
        ' Sorting and then reversing gives descending IDs, and Distinct keeps first occurrences,
        ' so the order stays highest-ID first. Example: {5, 9, 5, 0} becomes {9, 5}.
        ActiveShiftIDs.RemoveAll(Function(x) x = 0)
        ActiveShiftIDs.Sort()
        ActiveShiftIDs.Reverse()
        Dim uniqueShiftIDs = ActiveShiftIDs.Distinct().ToList()
        ActiveShiftIDs.Clear()
        ActiveShiftIDs.AddRange(uniqueShiftIDs)
        If ActiveShiftIDs.Count = 0 Then
            ActiveShiftRows = Nothing
            Return True
        End If
        ' The rows come back ordered by OpenDate, OpenTime and ShiftID, which can differ from the
        ' descending ID order of ActiveShiftIDs.
        ActiveShiftRows = GetShiftRowsByIDs(ActiveShiftIDs)
        Return True
    End Function

    ''' <summary>
    ''' Finds the all-shifts entry by its value of -1, not by its position.
    ''' </summary>
    Private Function IsAllShiftsChecked() As Boolean
        If ShiftSelector Is Nothing Then Return False
        For Each item As Object In ShiftSelector.Properties.Items
            Dim checkedItem = TryCast(item, DevExpress.XtraEditors.Controls.CheckedListBoxItem)
            If checkedItem IsNot Nothing AndAlso OBJ.ToDec(checkedItem.Value, Nothing) = -1L AndAlso checkedItem.CheckState = CheckState.Checked Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' The -1 entry and any other non-positive value are excluded.
    ''' </summary>
    Private Function GetCheckedShiftIDs() As List(Of Long)
        Dim ids As New List(Of Long)
        If ShiftSelector Is Nothing Then Return ids
        For Each item As Object In ShiftSelector.Properties.Items
            Dim checkedItem = TryCast(item, DevExpress.XtraEditors.Controls.CheckedListBoxItem)
            If checkedItem IsNot Nothing AndAlso checkedItem.CheckState = CheckState.Checked Then
                Dim shiftIDValue = CLng(OBJ.ToDec(checkedItem.Value, Nothing))
                If shiftIDValue > 0 Then ids.Add(shiftIDValue)
            End If
        Next
        Return ids
    End Function

    ''' <summary>
    ''' When no positive ID remains, returns an empty DataTable with no columns instead of running
    ''' the query.
    ''' </summary>
    Private Function GetShiftRowsByIDs(ids As IEnumerable(Of Long)) As DataTable
        Dim idList = BuildIDList(ids)
        If idList = "" Then Return New DataTable()
        Dim sql = "
SELECT ShiftID,
       ISNULL(NULLIF(ShiftNo,N''), CONVERT(nvarchar(50), ShiftID)) AS ShiftNo,
       ISNULL(UserNo,0) AS UserNo,
       ISNULL(UserName,N'') AS UserName,
       ISNULL(KhazenaID,0) AS KhazenaID,
       ISNULL(KhazenaName,N'') AS KhazenaName,
       OpenDate,
       OpenTime,
       CloseDate,
       CloseTime,
       ShiftStatus,
       ISNULL(OpeningCash,0) AS OpeningCash,
       ISNULL(OpeningBank,0) AS OpeningBank,
       ISNULL(OpenNote,N'') AS OpenNote,
       ISNULL(CloseNote,N'') AS CloseNote
FROM TblUserShift
WHERE ShiftID IN (" & idList & ")
ORDER BY OpenDate, OpenTime, ShiftID"
        Return OBJ.GetDataTable(sql)
    End Function

    ''' <summary>
    ''' Drops non-positive IDs and duplicates. Example: {7, 0, 7, 3} becomes "7,3".
    ''' </summary>
    Private Function BuildIDList(ids As IEnumerable(Of Long)) As String
        If ids Is Nothing Then Return ""
        Return String.Join(",", ids.Where(Function(x) x > 0).Distinct().Select(Function(x) x.ToString()))
    End Function

    ''' <summary>
    ''' SelectedShiftID is assigned before the lookup, so it holds the new ID even when False is
    ''' returned.
    ''' </summary>
    Private Function SetSingleShiftContext(shiftIDValue As Long) As Boolean
        SelectedShiftID = shiftIDValue
        CurrentShiftRow = SilaShiftService.GetShiftRow(SelectedShiftID)
        If CurrentShiftRow Is Nothing Then Return False
        CurrentKhazenaID = CLng(OBJ.ToDec(CurrentShiftRow("KhazenaID"), Nothing))
        CurrentCardKhazenaID = GetShiftCardKhazenaID()
        CurrentCardKhazenaName = GetTreeDisplayName(CurrentCardKhazenaID)
        Return True
    End Function

    ''' <summary>
    ''' More than one active shift counts as multi-shift scope, unless LoadingScopedSingleShift is
    ''' set.
    ''' </summary>
    Private Function IsMultiShiftScope() As Boolean
        Return ActiveShiftIDs IsNot Nothing AndAlso ActiveShiftIDs.Count > 1 AndAlso Not LoadingScopedSingleShift
    End Function


    ''' <summary>
    ''' Order matters. The date range must be set before PopulateShiftSelector, whose query reads
    ''' it. The pending modes are set before the first refresh. Closing is posted with BeginInvoke
    ''' so that it runs after Load returns.
    ''' </summary>
    Private Sub FrmShiftAnalysis_Load(sender As Object, e As EventArgs)
        If Not SilaShiftService.EnsureShiftSchemaReady() Then Return
        Dim hasRequestedShift = SelectedShiftID <> 0
        Dim canOpenAnalysis = SilaShiftService.CanOpenShiftAnalysis(False)
        Dim canCloseAfterAutoPrint = AutoPrintCloseReport AndAlso CloseAfterAutoPrintIfNoAnalysisPermission
        If Not canOpenAnalysis AndAlso Not canCloseAfterAutoPrint Then
            SilaShiftService.CanOpenShiftAnalysis(True)
            Me.BeginInvoke(New MethodInvoker(Sub() Me.Close()))
            Return
        End If
        ' Falls back first to GetOpenShiftID and then to GetLastShiftID, both called with -1.
        If SelectedShiftID = 0 Then SelectedShiftID = SilaShiftService.GetOpenShiftID(-1)
        If SelectedShiftID = 0 Then SelectedShiftID = SilaShiftService.GetLastShiftID(-1)
        InitializeShiftDateRange(hasRequestedShift)
        ApplyDefaultShiftPrintPaper()
        If ForceThermalPrint Then SetPrintPaperComboValue(ShiftPrintPaper.Thermal80)
        If ShowPendingReviewOnLoad Then
            FatoraViewMode = ShiftAuditViewMode.Pending
            EsalViewMode = ShiftAuditViewMode.Pending
        End If
        PopulateShiftSelector()
        BtnRefresh_Click(Nothing, Nothing)
        If ShowPendingReviewOnLoad Then SelectPendingReviewTab()
        If AutoPrintCloseReport Then
            ' Prints only when some shift was resolved, and closes afterwards only for users who
            ' were allowed in solely for this auto-print.
            If SelectedShiftID <> 0 Then PrintReport(ShiftPrintScope.CloseReport, GetSelectedPrintPaper())
            If Not canOpenAnalysis AndAlso canCloseAfterAutoPrint Then Me.BeginInvoke(New MethodInvoker(Sub() Me.Close()))
        End If
    End Sub

End Class
