' Loads shift archive records that match the search filters and shows them in a read-only grid. In
' restricted sessions, settlement journal ids that cannot be looked up are set to zero. Each row
' then gets per-shift close totals and combined date/time text. BtnSearch_Click runs these steps
' in a fixed order: build the filter, query, clear links, add computed columns, compare columns,
' bind, format. FormatGrid and the column helpers share GridView1's columns and a column plan that
' is created on first use, and they use one field index lookup to decide visibility.
Imports System.Globalization
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmShiftArchive
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Collects the ids from both settlement columns first, so a single IN query covers every row.
    ''' It then zeroes each id that the query does not return. Nulls and ids of zero or below are
    ''' left as they are. For example, if the rows hold ids 5 and 9 and the query returns only 5,
    ''' then 9 becomes 0.
    ''' </summary>
    Private Sub HideClassifiedSettlementLinks(ByVal table As DataTable)
        If table Is Nothing Then Return
        ' Only columns that exist in the table are processed. If neither column exists, the set
        ' stays empty and the method returns before any query runs.
        Dim settlementColumns = New String() {"CashSettlementQaidID", "BankSettlementQaidID"}.Where(Function(c) table.Columns.Contains(c)).ToArray()
        Dim qaidIDs As New System.Collections.Generic.HashSet(Of Long)()
        For Each itm As DataRow In table.Rows
            For Each c As String In settlementColumns
                ' The HashSet drops duplicates, so an id shared by several shifts, or by the cash
                ' and bank columns, appears once in the IN list.
                If Not itm.IsNull(c) AndAlso CLng(OBJ.ToDec(itm(c))) > 0 Then qaidIDs.Add(CLng(OBJ.ToDec(itm(c))))
            Next
        Next
        ' Returning here prevents building an empty "IN ()" list, which SQL Server rejects.
        If qaidIDs.Count = 0 Then Return
        Dim visibleQaidIDs As New System.Collections.Generic.HashSet(Of Long)()
        ' Ids are written with the invariant culture, so the list is plain digits joined by
        ' commas.
        Using qt As DataTable = VelratoReadOnlyDataLoader.ExecuteDataTable("SELECT QaidID FROM dbo.TblQaidNo WHERE QaidID IN (" & String.Join(",", qaidIDs.Select(Function(id) id.ToString(CultureInfo.InvariantCulture))) & ")", 30)
            For Each itm As DataRow In qt.Rows
                visibleQaidIDs.Add(CLng(OBJ.ToDec(itm("QaidID"))))
            Next
        End Using
        For Each itm As DataRow In table.Rows
            For Each c As String In settlementColumns
                ' This uses the same test as the collection pass, so only ids that were sent to
                ' the query can be cleared.
                If Not itm.IsNull(c) AndAlso CLng(OBJ.ToDec(itm(c))) > 0 AndAlso Not visibleQaidIDs.Contains(CLng(OBJ.ToDec(itm(c)))) Then
                    ' The zero is converted to the column's own data type so the assignment
                    ' matches whatever numeric type the column holds.
                    itm(c) = Convert.ChangeType(0, table.Columns(c).DataType, CultureInfo.InvariantCulture)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' A click passes real event args, and only then is the view logged to user history. A call
    ''' from code with Nothing refreshes the grid without logging.
    ''' </summary>
    Private Sub BtnSearch_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' No query runs when the schema readiness check returns False.
        If Not SilaShiftService.EnsureShiftSchemaReady() Then Return
        Dim Sh As String = ""
        ' The range applies only when both dates are set. BETWEEN includes both end days.
        If FromDate.EditValue IsNot Nothing AndAlso ToDate.EditValue IsNot Nothing Then
            Sh &= " AND OpenDate BETWEEN '" & Format(FromDate.EditValue, "yyyy-MM-dd") & "' AND '" & Format(ToDate.EditValue, "yyyy-MM-dd") & "'"
        End If
        ' Index 0 means no user filter. Otherwise the text before the first hyphen is the user
        ' number, so "12 - name" filters UserNo=12.
        If UserName.SelectedIndex > 0 Then
            Dim UserNo = UserName.Text.Split("-"c)(0).Trim
            Sh &= " AND UserNo=" & OBJ.ToDec(UserNo)
        End If
        ' Index 1 keeps status 0 and index 2 keeps status 1. Any other index adds no status
        ' filter. A null status counts as 0.
        If ShiftStatus.SelectedIndex = 1 Then
            Sh &= " AND ISNULL(ShiftStatus,0)=0"
        ElseIf ShiftStatus.SelectedIndex = 2 Then
            Sh &= " AND ISNULL(ShiftStatus,0)=1"
        End If
        Sh &= VelratoBranchScope.ReportFilter("TblUserShift.BranchID", BranchID.Text)
        ' The BranchName column exists only when a branch session is active, so the result's
        ' column set can change between searches.
        Dim branchNameColumn = If(SilaBranchSession.Active(), ", (SELECT b.BranchName FROM TblBranch b WHERE b.BranchID=TblUserShift.BranchID) AS BranchName", "")
        ' MemberNames joins the member names with FOR XML PATH, putting a two-character separator
        ' before each name, and STUFF removes the leading one. Members A and B therefore give "A،
        ' B". ShiftID 0 is excluded and the newest shifts come first.
        Dim SqlTxt As String = "SELECT ShiftID, ShiftNo, UserNo, UserName, KhazenaID, KhazenaName, CardKhazenaID, CardKhazenaName, OpenDate, OpenTime, CloseDate, CloseTime, " &
                                "OpeningCash, OpeningBank, ExpectedBeforeSettlement, ActualBeforeSettlement, DifferenceBeforeSettlement, " &
                                "SettlementDelivered, SettlementReceived, ExpectedCash, ActualCash, ShiftDifference, " &
                                "CashActualBeforeSettlement, CashRemainingAfterSettlement, CashDifferenceBeforeSettlement, " &
                                "BankExpectedBeforeSettlement, BankActualBeforeSettlement, BankRemainingAfterSettlement, BankDifferenceBeforeSettlement, " &
                                "CashSettlementQaidID, BankSettlementQaidID, " &
                                "CASE WHEN ISNULL(ShiftStatus,0)=0 THEN N'مفتوحة' ELSE N'مقفلة' END AS ShiftStatusName, " &
                                "ISNULL((SELECT COUNT(*) FROM TblUserShiftMember m WHERE m.ShiftID=TblUserShift.ShiftID),0) AS MemberCount, " &
                                "ISNULL(STUFF((SELECT N'، ' + ISNULL(m.UserName,N'') FROM TblUserShiftMember m WHERE m.ShiftID=TblUserShift.ShiftID FOR XML PATH(''), TYPE).value('.', 'nvarchar(max)'), 1, 2, N''),N'') AS MemberNames, " &
                                "OpenNote, CloseNote" & branchNameColumn &
                                " FROM TblUserShift WHERE ShiftID<>0 " & Sh & " ORDER BY ShiftID DESC"

        Dim dt As DataTable = OBJ.GetDataTable(SqlTxt)
        ' Links are cleared before computed columns are added and before binding, so the grid
        ' never shows the removed ids.
        If SilaDocumentClassification.IsRestrictedSession() Then HideClassifiedSettlementLinks(dt)
        FillArchiveCalculatedColumns(dt)
        ' This check must run before the new table is bound, while the grid still holds the
        ' previous columns. When it returns True, the columns are regenerated and FormatGrid
        ' resets their visibility and widths.
        Dim freshColumns As Boolean = ArchiveColumnsChanged(dt)
        GridControl1.DataSource = dt
        If freshColumns Then GridView1.PopulateColumns()
        FormatGrid(freshColumns)
        If e IsNot Nothing Then
            SetUserHistory(0, 0, "عرض تقرير", "عرض [ " & Me.Text & " ] عند الساعة: " & Now)
        End If
    End Sub

    ''' <summary>
    ''' Adds the computed columns only when they are missing, then calls GetShiftCloseTotals once
    ''' per row and copies the totals into that row. A table of 50 shifts therefore makes 50 calls.
    ''' </summary>
    Private Sub FillArchiveCalculatedColumns(ByVal dt As DataTable)
        If dt Is Nothing Then Return
        AddArchiveAmountColumn(dt, "CashOperatingDebit")
        AddArchiveAmountColumn(dt, "CashOperatingCredit")
        AddArchiveAmountColumn(dt, "CashBookBalance")
        AddArchiveAmountColumn(dt, "CashAjezAmount")
        AddArchiveAmountColumn(dt, "CashFaiedAmount")
        AddArchiveAmountColumn(dt, "BankOperatingDebit")
        AddArchiveAmountColumn(dt, "BankOperatingCredit")
        AddArchiveAmountColumn(dt, "BankBookBalance")
        AddArchiveAmountColumn(dt, "BankAjezAmount")
        AddArchiveAmountColumn(dt, "BankFaiedAmount")
        AddArchiveAmountColumn(dt, "CashDifference")
        ' These columns are text so they can hold an empty value or a raw string that could not be
        ' parsed.
        If Not dt.Columns.Contains("OpenDateTime") Then dt.Columns.Add("OpenDateTime", GetType(String))
        If Not dt.Columns.Contains("CloseDateTime") Then dt.Columns.Add("CloseDateTime", GetType(String))
        For Each row As DataRow In dt.Rows
            Dim t = SilaShiftService.GetShiftCloseTotals(CLng(OBJ.ToDec(row("ShiftID"))))
            row("CashOperatingDebit") = t.CashOperatingDebit
            row("CashOperatingCredit") = t.CashOperatingCredit
            row("CashBookBalance") = t.CashBookBalance
            row("CashAjezAmount") = t.CashAjezAmount
            row("CashFaiedAmount") = t.CashFaiedAmount
            row("BankOperatingDebit") = t.BankOperatingDebit
            row("BankOperatingCredit") = t.BankOperatingCredit
            row("BankBookBalance") = t.BankBookBalance
            row("BankAjezAmount") = t.BankAjezAmount
            row("BankFaiedAmount") = t.BankFaiedAmount
            ' CashDifference is CashFaiedAmount minus CashAjezAmount, so 10 and 4 give 6, and 4
            ' and 10 give -6.
            row("CashDifference") = t.CashFaiedAmount - t.CashAjezAmount
            row("OpenDateTime") = ArchiveDateTimeText(row("OpenDate"), row("OpenTime"))
            row("CloseDateTime") = ArchiveDateTimeText(row("CloseDate"), row("CloseTime"))
        Next
    End Sub

    ''' <summary>
    ''' The existence check lets the same table be processed again without a duplicate column error.
    ''' </summary>
    Private Sub AddArchiveAmountColumn(ByVal dt As DataTable, ByVal columnName As String)
        If Not dt.Columns.Contains(columnName) Then dt.Columns.Add(columnName, GetType(Decimal))
    End Sub

    ''' <summary>
    ''' The plan is attached once and cached in _columnPlan, and every later call reuses it. The
    ''' callbacks passed here supply the column order, the defaults for an old layout, the hide
    ''' rules and the print weights.
    ''' </summary>
    Private Function ColumnPlan() As VelratoReportColumnPlan
        If _columnPlan Is Nothing Then
            _columnPlan = VelratoReportColumnPlan.Attach(Me, GridView1, ColumnLayoutVersion, AddressOf ArchiveColumnOrder, AddressOf ArchiveDefaultsForOldLayout, AddressOf EnforceArchiveColumnRules, AddressOf ArchivePrintWeight)
        End If
        Return _columnPlan
    End Function

    ''' <summary>
    ''' Follows the order of ArchiveDefaultFields and skips any field the grid lacks, such as
    ''' BranchName without a branch session. The array can therefore be shorter than the field list.
    ''' </summary>
    Private Function ArchiveColumnOrder() As GridColumn()
        Dim ordered As New List(Of GridColumn)()
        For Each fieldName As String In ArchiveDefaultFields
            Dim column As GridColumn = GridView1.Columns.ColumnByFieldName(fieldName)
            If column Is Nothing Then Continue For
            ordered.Add(column)
        Next
        Return ordered.ToArray()
    End Function

    ''' <summary>
    ''' Any column whose field has no index is hidden, whatever layout was restored.
    ''' </summary>
    Private Sub EnforceArchiveColumnRules()
        For Each column As GridColumn In GridView1.Columns
            If GetArchiveVisibleIndex(column.FieldName) < 0 Then column.Visible = False
        Next
    End Sub

    ''' <summary>
    ''' Shows exactly the default fields and hides every other column, including the chooser-only
    ''' ones.
    ''' </summary>
    Private Sub ArchiveDefaultsForOldLayout()
        For Each column As GridColumn In GridView1.Columns
            column.Visible = Array.IndexOf(ArchiveDefaultFields, column.FieldName) >= 0
        Next
    End Sub

    ''' <summary>
    ''' Relative widths used for printing: note columns are widest, and any field not listed gets
    ''' 90.
    ''' </summary>
    Private Shared Function ArchivePrintWeight(ByVal column As GridColumn) As Integer
        Select Case column.FieldName
            Case "OpenNote", "CloseNote" : Return 200
            Case "OpenDateTime", "CloseDateTime" : Return 130
            Case "UserName", "CardKhazenaName", "BranchName" : Return 110
            Case "ShiftNo", "ShiftStatusName" : Return 75
            Case Else : Return 90
        End Select
    End Function

    ''' <summary>
    ''' Returns True when the counts differ or any table column has no grid column with the same
    ''' field name. A Nothing table returns False, so nothing is regenerated.
    ''' </summary>
    Private Function ArchiveColumnsChanged(ByVal data As DataTable) As Boolean
        If data Is Nothing Then Return False
        If GridView1.Columns.Count <> data.Columns.Count Then Return True
        For Each column As DataColumn In data.Columns
            If GridView1.Columns.ColumnByFieldName(column.ColumnName) Is Nothing Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Produces "yyyy-MM-dd HH:mm", or the date alone when there is no time. A null date gives an
    ''' empty string, and an unparsable date string is returned unchanged.
    ''' </summary>
    Private Shared Function ArchiveDateTimeText(ByVal dateValue As Object, ByVal timeValue As Object) As String
        If dateValue Is Nothing OrElse IsDBNull(dateValue) Then Return ""
        Dim d As Date
        If TypeOf dateValue Is Date Then
            d = CType(dateValue, Date)
        ElseIf Not Date.TryParse(Convert.ToString(dateValue), d) Then
            Return Convert.ToString(dateValue)
        End If
        ' Dates in or before year 1901 show as blank.
        If d.Year <= 1901 Then Return ""
        Dim t As String = ""
        If timeValue IsNot Nothing AndAlso Not IsDBNull(timeValue) Then
            If TypeOf timeValue Is TimeSpan Then
                ' A TimeSpan custom format needs the escaped colon, so 8:05 becomes "08:05".
                t = CType(timeValue, TimeSpan).ToString("hh\:mm")
            ElseIf TypeOf timeValue Is Date Then
                t = CType(timeValue, Date).ToString("HH:mm")
            Else
                Dim f As Date
                ' Time text that cannot be parsed is kept as is, trimmed.
                t = If(Date.TryParse(Convert.ToString(timeValue), f), f.ToString("HH:mm"), Convert.ToString(timeValue).Trim())
            End If
        End If
        Return d.ToString("yyyy-MM-dd") & If(t = "", "", " " & t)
    End Function

    ''' <summary>
    ''' Sets captions and options on every column. When freshColumns is False, the current
    ''' visibility and widths are kept, so the user's choices survive a repeated search with the
    ''' same columns.
    ''' </summary>
    Private Sub FormatGrid(ByVal freshColumns As Boolean)
        For Each column As GridColumn In GridView1.Columns
            column.Caption = GetArchiveArabicCaption(column.FieldName)
            Dim visibleIndex = GetArchiveVisibleIndex(column.FieldName)
            ' Columns with no index are hidden, removed from the customization form and stripped
            ' of their summary, so the user cannot bring them back.
            If visibleIndex < 0 Then
                column.Visible = False
                column.OptionsColumn.AllowShowHide = False
                column.OptionsColumn.ShowInCustomizationForm = False
                column.SummaryItem.SummaryType = SummaryItemType.None
                Continue For
            End If
            column.OptionsColumn.AllowShowHide = True
            column.OptionsColumn.ShowInCustomizationForm = True
            ' Only fresh columns get the default visibility: default fields, whose index is below
            ' ArchiveChooserOrderStart, are shown, and chooser fields are hidden but can still be
            ' chosen.
            If freshColumns Then column.Visible = visibleIndex < ArchiveChooserOrderStart
            ' Amount fields show three decimals, and only the summable ones get a footer sum.
            If IsArchiveAmountField(column.FieldName) Then
                column.DisplayFormat.FormatType = FormatType.Numeric
                column.DisplayFormat.FormatString = "n3"
                If IsArchiveSummableField(column.FieldName) Then
                    column.SummaryItem.SummaryType = SummaryItemType.Sum
                    column.SummaryItem.DisplayFormat = "{0:n3}"
                End If
            End If
            column.OptionsColumn.AllowFocus = False
            column.OptionsColumn.ReadOnly = True
            column.AppearanceCell.Options.UseTextOptions = True
            column.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            column.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            column.AppearanceHeader.Options.UseTextOptions = True
            column.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            column.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            column.MinWidth = GetArchiveColumnMinWidth(column.FieldName)
            If freshColumns Then column.Width = GetArchiveColumnWidth(column.FieldName)
        Next

        GridView1.OptionsBehavior.ReadOnly = True
        GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
        GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        GridView1.HorzScrollVisibility = ScrollVisibility.Auto
        GridView1.Appearance.FooterPanel.Options.UseTextOptions = True
        GridView1.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.GroupRow.Options.UseTextOptions = True
        GridView1.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        GridView1.Appearance.GroupFooter.Options.UseTextOptions = True
        GridView1.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        GridView1.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center

        ' Fresh columns receive the plan's full order. Otherwise only the widths are fitted, which
        ' keeps the user's column order.
        If freshColumns Then
            ColumnPlan().ApplyOrder()
        Else
            ColumnPlan().Fit()
        End If
    End Sub

    ''' <summary>
    ''' Does nothing until ColumnPlan has created the plan; this method never creates it.
    ''' </summary>
    Private Sub ApplyArchiveGridWidthPolicy()
        If _columnPlan Is Nothing Then Return
        _columnPlan.Fit()
    End Sub

    ''' <summary>
    ''' A default field returns its position in ArchiveDefaultFields, and that position takes
    ''' precedence over the Select. Chooser-only fields start at ArchiveChooserOrderStart followed
    ''' by fixed numbers from 101. Any other field returns -1, which hides it.
    ''' </summary>
    Private Function GetArchiveVisibleIndex(ByVal fieldName As String) As Integer
        Dim defaultIndex As Integer = Array.IndexOf(ArchiveDefaultFields, fieldName)
        If defaultIndex >= 0 Then Return defaultIndex
        Select Case fieldName
            Case "MemberCount" : Return ArchiveChooserOrderStart
            Case "MemberNames" : Return 101
            Case "KhazenaName" : Return 102
            Case "OpenDate" : Return 103
            Case "OpenTime" : Return 104
            Case "CloseDate" : Return 105
            Case "CloseTime" : Return 106
            Case "OpeningCash" : Return 107
            Case "OpeningBank" : Return 108
            Case "CashOperatingDebit" : Return 109
            Case "CashOperatingCredit" : Return 110
            Case "CashRemainingAfterSettlement" : Return 111
            Case "CashAjezAmount" : Return 112
            Case "CashFaiedAmount" : Return 113
            Case "BankOperatingDebit" : Return 114
            Case "BankOperatingCredit" : Return 115
            Case "BankBookBalance" : Return 116
            Case "BankActualBeforeSettlement" : Return 117
            Case "BankRemainingAfterSettlement" : Return 118
            Case "BankAjezAmount" : Return 119
            Case "BankFaiedAmount" : Return 120
            Case "OpenNote" : Return 121
            Case Else : Return -1
        End Select
    End Function

End Class
