' Builds the shift-analysis form's tab set and supplies two extra pieces of data: sold-item totals
' for thermal output and a per-type invoice breakdown text. BuildTabs drives the grids. It clears
' TabPages, hides every designed page, then loads each tab's table and passes it to
' BindDesignedGridTab. That method shows a page only when it has rows or is forced visible, and
' stores a ShiftTabInfo in the page and view Tags. BindGrid then creates and formats the columns
' in a fixed order. The audit toggle buttons change FatoraViewMode or EsalViewMode and rebuild
' everything. IsBuildingTabs stays true during a rebuild so the user-history access warning is not
' shown while pages are being selected.
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTab
Imports DevExpress.Utils

Partial Public Class FrmShiftAnalysis
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' In multi-shift scope, the lambda given to GetScopedData calls this same function again. That
    ''' nested call reaches the single-shift query only when LoadingScopedSingleShift is true at
    ''' that point. The tables it returns are merged by AggregateThermalSoldItemsData.
    ''' </summary>
    Private Function GetThermalSoldItemsData() As DataTable
        If IsMultiShiftScope() AndAlso Not LoadingScopedSingleShift Then
            Return AggregateThermalSoldItemsData(GetScopedData(Function() GetThermalSoldItemsData()))
        End If

        ' The shift id is reduced to a Long before it is concatenated, so only an integer reaches
        ' the SQL text.
        Dim shiftId As Long = CLng(OBJ.ToDec(SelectedShiftID, Nothing))
        ' Only sale sheets (sheet DocumentType 1) count, and deleted, waiting and hidden lines are
        ' excluded. The item name prefers the line's own trimmed name, then the catalogue name,
        ' then a fixed placeholder. The same expression is repeated in GROUP BY and ORDER BY
        ' because the alias cannot be used there. CurrSarf defaults to 1, so a line with no rate
        ' counts at face value. HAVING drops groups whose totals both net to zero; for example,
        ' lines of quantity 3 and -3 with values 15 and -15 disappear.
        Dim sql As String = "
SELECT a.ItemID,
       a.UnitID,
       ISNULL(NULLIF(LTRIM(RTRIM(a.ItemName)),N''), ISNULL(i.ItemName,N'صنف غير محدد')) AS ItemName,
       ISNULL(u.UnitName,N'') AS UnitName,
       CAST(SUM(ISNULL(a.FatoraKmia,0)) AS decimal(38,3)) AS SoldQuantity,
       CAST(SUM(ISNULL(a.Sum,0)*ISNULL(a.CurrSarf,1)) AS decimal(38,3)) AS SoldValue
FROM TblFatoraHaraka a
JOIN TblFatora b ON a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType
JOIN TblSheet s ON b.DocumentType=s.SheetID
LEFT JOIN TblItem i ON a.ItemID=i.ItemID
LEFT JOIN TblUnity u ON a.UnitID=u.UnitID
WHERE b.Del<>1
  AND ISNULL(b.DocumentWait,0)<>1
  AND b.ShiftID=" & shiftId & "
  AND s.DocumentType=1
  AND (a.HideRow IS NULL OR a.HideRow=0)
GROUP BY a.ItemID,
         a.UnitID,
         ISNULL(NULLIF(LTRIM(RTRIM(a.ItemName)),N''), ISNULL(i.ItemName,N'صنف غير محدد')),
         ISNULL(u.UnitName,N'')
HAVING SUM(ISNULL(a.FatoraKmia,0))<>0
    OR SUM(ISNULL(a.Sum,0)*ISNULL(a.CurrSarf,1))<>0
ORDER BY ISNULL(NULLIF(LTRIM(RTRIM(a.ItemName)),N''), ISNULL(i.ItemName,N'صنف غير محدد')),
         ISNULL(u.UnitName,N'')"

        Return OBJ.GetDataTable(sql)
    End Function

    ''' <summary>
    ''' Merges per-shift tables into one. The key is ItemID, UnitID and the trimmed ItemName and
    ''' UnitName, so one item sold under two names stays as two rows. For example, item 5 unit 1
    ''' with quantity 2 and value 10 in one shift, plus quantity 3 and value 15 in another, gives
    ''' quantity 5 and value 25. A null or empty source is returned unchanged and unsorted.
    ''' </summary>
    Private Function AggregateThermalSoldItemsData(ByVal source As DataTable) As DataTable
        If source Is Nothing OrElse source.Rows.Count = 0 Then Return source

        Dim result As New DataTable("ThermalSoldItems")
        result.Columns.Add("ItemID", GetType(Long))
        result.Columns.Add("UnitID", GetType(Long))
        result.Columns.Add("ItemName", GetType(String))
        result.Columns.Add("UnitName", GetType(String))
        result.Columns.Add("SoldQuantity", GetType(Decimal))
        result.Columns.Add("SoldValue", GetType(Decimal))

        For Each row As DataRow In source.Rows
            Dim itemId As Long = CLng(OBJ.ToDec(row("ItemID"), Nothing))
            Dim unitId As Long = CLng(OBJ.ToDec(row("UnitID"), Nothing))
            Dim itemName As String = Convert.ToString(row("ItemName")).Trim()
            Dim unitName As String = Convert.ToString(row("UnitName")).Trim()
            ' Each source row scans every result row built so far to find its group, because the
            ' result table has no key or index.
            Dim target As DataRow = result.AsEnumerable().FirstOrDefault(Function(r) CLng(OBJ.ToDec(r("ItemID"), Nothing)) = itemId AndAlso CLng(OBJ.ToDec(r("UnitID"), Nothing)) = unitId AndAlso Convert.ToString(r("ItemName")).Trim() = itemName AndAlso Convert.ToString(r("UnitName")).Trim() = unitName)

            ' A new group starts at zero totals, so the additions below treat its first row the
            ' same as later ones.
            If target Is Nothing Then
                target = result.NewRow()
                target("ItemID") = itemId
                target("UnitID") = unitId
                target("ItemName") = itemName
                target("UnitName") = unitName
                target("SoldQuantity") = 0D
                target("SoldValue") = 0D
                result.Rows.Add(target)
            End If

            target("SoldQuantity") = OBJ.ToDec(target("SoldQuantity"), Nothing) + OBJ.ToDec(row("SoldQuantity"), Nothing)
            target("SoldValue") = OBJ.ToDec(target("SoldValue"), Nothing) + OBJ.ToDec(row("SoldValue"), Nothing)
        Next

        ' DefaultView sorting does not reorder the underlying rows, so ToTable is needed to return
        ' a new table in name-then-unit order, the same order the single-shift query uses.
        Dim view As DataView = result.DefaultView
        view.Sort = "ItemName ASC, UnitName ASC"
        Return view.ToTable()
    End Function

    ''' <summary>
    ''' Produces one line per row of GetFatoraBreakdownData, with total, cash, bank and deferred
    ''' amounts. Each amount goes through VelratoNumberOutputOnly.Text with an n3-formatted fallback
    ''' string. Separators assume rows of the same DocumentTypeName are consecutive. A null or empty
    ''' table yields a fixed "none" sentence.
    ''' </summary>
    Private Function BuildFatoraBreakdownText() As String
        Dim dt As DataTable = GetFatoraBreakdownData()
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return "الفواتير: لا توجد"

        Dim lines As New List(Of String)
        Dim lastTypeName As String = ""
        For Each row As DataRow In dt.Rows
            Dim typeName As String = Convert.ToString(row("DocumentTypeName")).Trim()
            ' Because lastTypeName starts empty, no separator appears before the first line. For
            ' types A, A, B the output is A, A, dashes, B. A blank type name resets the tracker,
            ' so the next type change after it gets no separator.
            If lastTypeName <> "" AndAlso typeName <> lastTypeName Then lines.Add("----------------")
            lastTypeName = typeName
            lines.Add(typeName & " - " & Convert.ToString(row("SheetName")) &
                " [إجمالي: " & VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, row("FatoraTotal"), CStr(OBJ.ToDec(row("FatoraTotal"), "n3"))) &
                " / نقدي: " & VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, row("FatoraCash"), CStr(OBJ.ToDec(row("FatoraCash"), "n3"))) &
                " / مصرف: " & VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, row("FatoraBank"), CStr(OBJ.ToDec(row("FatoraBank"), "n3"))) &
                " / آجل: " & VelratoNumberOutputOnly.Text(_shiftNumberOutput, VelratoNumberKind.Amount, row("FatoraDeferred"), CStr(OBJ.ToDec(row("FatoraDeferred"), "n3"))) & "]")
        Next

        Return "الفواتير حسب النوع:" & Environment.NewLine & String.Join(Environment.NewLine, lines)
    End Function

    ''' <summary>
    ''' Only Deleted and Pending get a suffix; Normal and any other mode return the base title
    ''' unchanged.
    ''' </summary>
    Private Function GetAuditTabTitle(ByVal baseTitle As String, ByVal mode As ShiftAuditViewMode) As String
        Select Case mode
            Case ShiftAuditViewMode.Deleted
                Return baseTitle & " - المحذوفة"
            Case ShiftAuditViewMode.Pending
                Return baseTitle & " - المعلقة"
            Case Else
                Return baseTitle
        End Select
    End Function

    ''' <summary>
    ''' Pressing the same button twice returns to Normal, while pressing the other audit button
    ''' switches directly between Deleted and Pending. Each press rebuilds every tab, not just the
    ''' target one.
    ''' </summary>
    Private Sub BtnFatoraDeleted_Click(sender As Object, e As EventArgs)
        FatoraViewMode = If(FatoraViewMode = ShiftAuditViewMode.Deleted, ShiftAuditViewMode.Normal, ShiftAuditViewMode.Deleted)
        RefreshAuditTab(TabFatora)
    End Sub

    Private Sub BtnFatoraPending_Click(sender As Object, e As EventArgs)
        FatoraViewMode = If(FatoraViewMode = ShiftAuditViewMode.Pending, ShiftAuditViewMode.Normal, ShiftAuditViewMode.Pending)
        RefreshAuditTab(TabFatora)
    End Sub

    Private Sub BtnEsalDeleted_Click(sender As Object, e As EventArgs)
        EsalViewMode = If(EsalViewMode = ShiftAuditViewMode.Deleted, ShiftAuditViewMode.Normal, ShiftAuditViewMode.Deleted)
        RefreshAuditTab(TabEsalReceipt)
    End Sub

    Private Sub BtnEsalPending_Click(sender As Object, e As EventArgs)
        EsalViewMode = If(EsalViewMode = ShiftAuditViewMode.Pending, ShiftAuditViewMode.Normal, ShiftAuditViewMode.Pending)
        RefreshAuditTab(TabEsalReceipt)
    End Sub

    ''' <summary>
    ''' BuildTabs ends by selecting the first visible page, so the target is reselected afterwards.
    ''' It is reselected only if visible; audit pages in Deleted or Pending mode are forced visible
    ''' even with no rows.
    ''' </summary>
    Private Sub RefreshAuditTab(ByVal targetPage As DevExpress.XtraTab.XtraTabPage)
        BuildTabs()
        If targetPage IsNot Nothing AndAlso targetPage.PageVisible Then XtraTabControl1.SelectedTabPage = targetPage
    End Sub

    ''' <summary>
    ''' The order matters. TabPages is cleared and every designed page is hidden with its Tag
    ''' cleared before binding, so pages whose data is empty stay hidden and no stale ShiftTabInfo
    ''' survives. The Finally block resets IsBuildingTabs even if a data query throws.
    ''' </summary>
    Private Sub BuildTabs()
        IsBuildingTabs = True
        Try
            TabPages.Clear()
            ResetDesignedTabs()
            BindDesignedGridTab(TabSummary, "الملخص المالي", ShiftTabKind.Summary, 0, GridSummary, GridViewSummary, GetSummaryScopeData())
            ' forceVisible is true whenever the audit mode is not Normal, so an empty deleted or
            ' pending list still shows its tab.
            BindDesignedGridTab(TabFatora, GetAuditTabTitle("حركة الفواتير", FatoraViewMode), ShiftTabKind.Fatora, 0, GridFatora, GridViewFatora, GetScopedData(Function() GetFatoraData(0)), FatoraViewMode <> ShiftAuditViewMode.Normal)
            BindDesignedGridTab(TabEsalReceipt, GetAuditTabTitle("حركة الإيصالات", EsalViewMode), ShiftTabKind.Esal, 0, GridEsalReceipt, GridViewEsalReceipt, GetScopedData(Function() GetEsalData(0)), EsalViewMode <> ShiftAuditViewMode.Normal)
            BindDesignedGridTab(TabHospitalMovement, "حركة المستشفى", ShiftTabKind.HospitalMovement, 0, GridHospitalMovement, GridViewHospitalMovement, GetScopedData(Function() GetHospitalMovementData()))

            ' Passing False means no warning during the rebuild. Without access, an empty
            ' one-column table is bound and forced visible, so the tab appears and the warning
            ' comes only when the user selects it.
            If CanUseShiftUserHistory(False) Then
                BindDesignedGridTab(TabEsalPayment, "حركة المستخدمين", ShiftTabKind.UserHistory, 0, GridEsalPayment, GridViewEsalPayment, GetScopedData(Function() GetUserHistoryData()))
            Else
                BindDesignedGridTab(TabEsalPayment, "حركة المستخدمين", ShiftTabKind.UserHistory, 0, GridEsalPayment, GridViewEsalPayment, CreateEmptyUserHistoryData(), True)
            End If

            ' Summary and income-summary data come from their own scope helpers rather than
            ' directly from GetScopedData.
            BindDesignedGridTab(TabEsalSettlement, "ملخص الدخل", ShiftTabKind.IncomeSummary, 0, GridEsalSettlement, GridViewEsalSettlement, GetIncomeSummaryScopeData())
            BindDesignedGridTab(TabSettlement, "تحليل تسوية الخزينة", ShiftTabKind.Settlement, 0, GridSettlement, GridViewSettlement, GetScopedData(Function() GetSettlementData()))

            BindDesignedGridTab(TabKhazena, "حركة الخزينة", ShiftTabKind.Khazena, 0, GridKhazena, GridViewKhazena, GetScopedData(Function() GetKhazenaData()))
            BindDesignedGridTab(TabBankMovement, "حركة المصرف", ShiftTabKind.BankMovement, 0, GridBankMovement, GridViewBankMovement, GetScopedData(Function() GetBankMovementData()))
            BindDesignedGridTab(TabAccountMovement, "حركة الحسابات", ShiftTabKind.AccountMovement, 0, GridAccountMovement, GridViewAccountMovement, GetScopedData(Function() GetAccountMovementData()))
            BindDesignedGridTab(TabJournalGroup, "الحركة اليومية المجمعة", ShiftTabKind.JournalGroup, 0, GridJournalGroup, GridViewJournalGroup, GetScopedData(Function() GetJournalGroupData()))
            BindDesignedGridTab(TabStockGroup, "حركة المخزون المجمعة", ShiftTabKind.StockGroup, 0, GridStockGroup, GridViewStockGroup, GetScopedData(Function() GetStockGroupData()))
            ' Only this tab passes a non-zero base document type (7). The Esal tab is bound with
            ' 0, so neither of the 8/9 column-hiding branches in ApplyKindSpecificGridColumns runs
            ' for it here.
            BindDesignedGridTab(TabItemJard, "تسويات جردية", ShiftTabKind.ItemJard, 7, GridItemJard, GridViewItemJard, GetScopedData(Function() GetItemJardData()))

            ' If no page ended up visible, the current selection is left as it is.
            For Each page As DevExpress.XtraTab.XtraTabPage In XtraTabControl1.TabPages
                If page.PageVisible Then
                    XtraTabControl1.SelectedTabPage = page
                    Exit For
                End If
            Next

        Finally
            IsBuildingTabs = False
        End Try
    End Sub

    ''' <summary>
    ''' Hiding pages and clearing Tags here lets BindDesignedGridTab decide visibility afresh. A
    ''' page whose data is empty keeps a Nothing Tag, which the selection handler treats as having
    ''' no view.
    ''' </summary>
    Private Sub ResetDesignedTabs()
        For Each page As DevExpress.XtraTab.XtraTabPage In XtraTabControl1.TabPages
            page.PageVisible = False
            page.Tag = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Prefers the invoice tab, then the receipt tab, and leaves the selection unchanged when
    ''' neither is visible.
    ''' </summary>
    Private Sub SelectPendingReviewTab()
        If TabFatora IsNot Nothing AndAlso TabFatora.PageVisible Then
            XtraTabControl1.SelectedTabPage = TabFatora
        ElseIf TabEsalReceipt IsNot Nothing AndAlso TabEsalReceipt.PageVisible Then
            XtraTabControl1.SelectedTabPage = TabEsalReceipt
        End If
    End Sub

    ''' <summary>
    ''' Any exception from FormAccess counts as denied. The warning appears at most once while
    ''' UserHistoryAccessWarned stays set, only when showMessage is true, and never during
    ''' BuildTabs.
    ''' </summary>
    Private Function CanUseShiftUserHistory(ByVal showMessage As Boolean) As Boolean
        Dim allowed As Boolean = False
        Try
            allowed = GlobalVariables.FormAccess("حركة المستخدمين", False)
        Catch
            allowed = False
        End Try

        If Not allowed AndAlso showMessage AndAlso Not IsBuildingTabs AndAlso Not UserHistoryAccessWarned Then
            XtraMessageBox.Show("عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام", "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            UserHistoryAccessWarned = True
        End If

        Return allowed
    End Function

    ''' <summary>
    ''' A single Message column gives the grid a column to display while it holds no rows.
    ''' </summary>
    Private Function CreateEmptyUserHistoryData() As DataTable
        Dim emptyData As New DataTable("ShiftUserHistory")
        emptyData.Columns.Add("Message", GetType(String))
        Return emptyData
    End Function

    ''' <summary>
    ''' Selecting a page from inside BuildTabs also raises this handler. IsBuildingTabs keeps
    ''' CanUseShiftUserHistory(True) silent then. Column widths are reapplied on selection because
    ''' they depend on the grid's current layout.
    ''' </summary>
    Private Sub XtraTabControl1_SelectedPageChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs)
        Dim info As ShiftTabInfo = TryCast(e.Page?.Tag, ShiftTabInfo)
        If info IsNot Nothing AndAlso info.View IsNot Nothing Then
            ApplyShiftGridColumnWidthPolicy(info.View)
            info.View.ExpandAllGroups()
        End If

        ' When access is denied, the user-history grid is rebound to an empty table each time its
        ' tab is selected.
        If e.Page Is TabEsalPayment AndAlso Not CanUseShiftUserHistory(True) AndAlso GridEsalPayment IsNot Nothing Then
            GridEsalPayment.DataSource = CreateEmptyUserHistoryData()
        End If
    End Sub

    ''' <summary>
    ''' Sets the title even on pages that end up hidden. When data is null, or empty and not forced
    ''' visible, the grid still receives the data so old rows do not linger, and no ShiftTabInfo is
    ''' created.
    ''' </summary>
    Private Sub BindDesignedGridTab(ByVal page As DevExpress.XtraTab.XtraTabPage, ByVal title As String, ByVal kind As ShiftTabKind, ByVal baseDocumentType As Long, ByVal grid As GridControl, ByVal view As GridView, ByVal data As DataTable, Optional ByVal forceVisible As Boolean = False)
        If page Is Nothing OrElse grid Is Nothing OrElse view Is Nothing Then Exit Sub

        page.Text = title
        If data Is Nothing OrElse (data.Rows.Count = 0 AndAlso Not forceVisible) Then
            grid.DataSource = data
            page.PageVisible = False
            Exit Sub
        End If

        ' The same ShiftTabInfo is stored on the page Tag, the view Tag and in TabPages.
        ' Page-level and view-level handlers can therefore both find kind, title and grid.
        Dim info As New ShiftTabInfo With {
            .Kind = kind,
            .Title = title,
            .BaseDocumentType = baseDocumentType,
            .Grid = grid,
            .View = view
        }

        page.Tag = info
        view.Tag = info
        TabPages.Add(info)
        page.PageVisible = True
        BindGrid(info, data)
    End Sub

    ''' <summary>
    ''' Each call adds another full set of handlers, so it must run only once per form; a second
    ''' call would make every event fire twice.
    ''' </summary>
    Private Sub AttachDesignedGridHandlers()
        For Each view As GridView In GetDesignedGridViews()
            AddHandler view.DoubleClick, AddressOf GridView_DoubleClick
            AddHandler view.CustomColumnDisplayText, AddressOf GridView_CustomColumnDisplayText
            AddHandler view.RowStyle, AddressOf ShiftGrid_RowStyle
            AddHandler view.MasterRowGetChildList, AddressOf ShiftGrid_MasterRowGetChildList
            AddHandler view.MasterRowGetRelationCount, AddressOf ShiftGrid_MasterRowGetRelationCount
            AddHandler view.MasterRowGetRelationName, AddressOf ShiftGrid_MasterRowGetRelationName
            If view.GridControl IsNot Nothing Then
                AddHandler view.GridControl.SizeChanged, AddressOf ShiftGrid_SizeChanged
            End If
        Next
    End Sub

    ''' <summary>
    ''' Views with no columns yet (before their first bind) are skipped, because there is nothing to
    ''' size.
    ''' </summary>
    Private Sub ShiftGrid_SizeChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim grid As GridControl = TryCast(sender, GridControl)
        If grid Is Nothing Then Return
        Dim view As GridView = TryCast(grid.MainView, GridView)
        If view Is Nothing OrElse view.Columns.Count = 0 Then Return
        ApplyShiftGridColumnWidthPolicy(view)
    End Sub

    Private Function GetDesignedGridViews() As IEnumerable(Of GridView)
        Return New GridView() {
            GridViewSummary,
            GridViewFatora,
            GridViewEsalReceipt,
            GridViewHospitalMovement,
            GridViewEsalPayment,
            GridViewEsalSettlement,
            GridViewSettlement,
            GridViewKhazena,
            GridViewBankMovement,
            GridViewAccountMovement,
            GridViewJournalGroup,
            GridViewStockGroup,
            GridViewItemJard
        }
    End Function

    ''' <summary>
    ''' PopulateColumns rebuilds the columns from the table, so every column setting must come after
    ''' it. ProtectGridColumns assigns generic captions before ApplyKindSpecificGridColumns
    ''' overrides some of them and hides others; swapping these two calls would lose the
    ''' tab-specific captions. Widths and group expansion are applied after EndDataUpdate so they
    ''' act on the final layout.
    ''' </summary>
    Private Sub BindGrid(ByVal info As ShiftTabInfo, ByVal data As DataTable)
        info.View.BeginDataUpdate()
        Try
            info.Grid.DataSource = data
            info.View.PopulateColumns()
            ApplyVelratoGridStyle(info.View)
            FormatGridColumns(info.View, info.Kind)
            ProtectGridColumns(info.View)
            ApplyKindSpecificGridColumns(info)
            AttachShiftNumbers(info.View)
            EnforceRequiredShiftGrouping(info)
        Finally
            info.View.EndDataUpdate()
        End Try

        ApplyShiftGridColumnWidthPolicy(info.View)
        info.View.ExpandAllGroups()
    End Sub

    ''' <summary>
    ''' Every column becomes read-only and unfocusable. Hidden fields also leave the customization
    ''' form and lose their summaries, so users cannot bring them back. Amount fields show three
    ''' decimals, except in the journal-group view, which uses a fixed two-decimal pattern.
    ''' </summary>
    Private Sub ProtectGridColumns(ByVal view As GridView)
        If view Is Nothing Then Exit Sub

        For Each column As DevExpress.XtraGrid.Columns.GridColumn In view.Columns
            column.Caption = GetArabicCaption(column.FieldName)
            column.OptionsColumn.AllowFocus = False
            column.OptionsColumn.ReadOnly = True

            If IsHiddenField(column.FieldName) Then
                column.Visible = False
                column.OptionsColumn.AllowShowHide = False
                column.OptionsColumn.ShowInCustomizationForm = False
                column.SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.None
            End If

            If IsAmountField(column.FieldName) Then
                column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                column.DisplayFormat.FormatString = If(IsJournalGroupView(view), "0.00", "n3")
            End If
        Next
        view.ExpandAllGroups()
    End Sub

    ''' <summary>
    ''' User-history and income-summary tabs keep the generic formatting. For Esal, base type 8
    ''' hides CashCredit and 9 hides CashDebit; any other value hides neither.
    ''' </summary>
    Private Sub ApplyKindSpecificGridColumns(ByVal info As ShiftTabInfo)
        If info Is Nothing OrElse info.View Is Nothing Then Exit Sub

        Select Case info.Kind
            Case ShiftTabKind.UserHistory, ShiftTabKind.IncomeSummary

            Case ShiftTabKind.Fatora
                HideColumn(info.View, "RemainingAmount")
                SetColumnCaption(info.View, "KhazenaName", "اسم الخزينة")
                SetColumnCaption(info.View, "CardTreeName", "اسم المصرف")
                SetColumnCaption(info.View, "KhazenaAmount", "الخزينة")
                SetColumnCaption(info.View, "BankAmount", "المصرف")

            Case ShiftTabKind.Esal
                If info.BaseDocumentType = 8 Then
                    HideColumn(info.View, "CashCredit")
                ElseIf info.BaseDocumentType = 9 Then
                    HideColumn(info.View, "CashDebit")
                End If

            Case ShiftTabKind.StockGroup
                HideColumn(info.View, "ShiftNo")
                HideColumn(info.View, "ShiftUserName")
                HideColumn(info.View, "ShiftKhazenaName")
                HideColumn(info.View, "KmiaDiff")
                HideColumn(info.View, "ValueDiff")
                HideColumn(info.View, "ItemGroup")
                HideColumn(info.View, "ItemAltasnef")
                SetColumnCaption(info.View, "ItemCategory", "فئة الصنف")
                SetColumnCaption(info.View, "KmiaShra", "الكمية الواردة")
                SetColumnCaption(info.View, "ValueIn", "قيمة الوارد")
                SetColumnCaption(info.View, "KmiaPay", "الكمية الصادرة")
                SetColumnCaption(info.View, "ValueOut", "قيمة الصادر")

            Case ShiftTabKind.ItemJard
                HideColumn(info.View, "GridIndex")
                HideColumn(info.View, "IDNumber")
                HideColumn(info.View, "UnitID")
                HideColumn(info.View, "StoreID")
                HideColumn(info.View, "DocumentTypeName")
                HideColumn(info.View, "SheetName")
                HideColumn(info.View, "SaveTime")
                SetColumnCaption(info.View, "DocumentNo", "رقم الحركة")
                SetColumnCaption(info.View, "ItemNo", "رقم الصنف")
                SetColumnCaption(info.View, "ItemName", "اسم الصنف")
                SetColumnCaption(info.View, "KmiaPay", "عجز")
                SetColumnCaption(info.View, "KmiaShra", "زيادة")
                SetColumnCaption(info.View, "Sum", "القيمة")
                SetColumnCaption(info.View, "KmiaType", "نوع الكمية")

            Case ShiftTabKind.HospitalMovement
                HideColumn(info.View, "ShiftID")
                HideColumn(info.View, "Del")
                SetColumnCaption(info.View, "DocumentKind", "نوع المستند")
                SetColumnCaption(info.View, "ComName", "شركة التأمين")
                SetColumnCaption(info.View, "DocumentNo", "رقم المستند")
                SetColumnCaption(info.View, "SaveDate", "تاريخ الحفظ")
                SetColumnCaption(info.View, "SaveTime", "وقت الحفظ")
                SetColumnCaption(info.View, "VisitType", "نوع الزيارة")
                SetColumnCaption(info.View, "VisitFatra", "الفترة")
                SetColumnCaption(info.View, "SickName", "الحالة")
                SetColumnCaption(info.View, "EiadaName", "القسم")
                SetColumnCaption(info.View, "DocName", "الطبيب")
                SetColumnCaption(info.View, "SaveUserName", "المستخدم")
                SetColumnCaption(info.View, "CashAmount", "نقدي")
                SetColumnCaption(info.View, "CardAmount", "بطاقة")
                SetColumnCaption(info.View, "Alkhasm", "خصم")
                SetColumnCaption(info.View, "Alsafy", "صافي")
                SetColumnCaption(info.View, "Almadfo", "مدفوع")

        End Select
    End Sub

    ''' <summary>
    ''' Audit counts are built separately from the scoped summary and appended to the same table
    ''' before it is bound.
    ''' </summary>
    Private Function GetSummaryScopeData() As DataTable
        Dim summaryData As DataTable = GetScopedData(Function() GetSummaryData())
        AppendAuditCountsToSummary(summaryData, BuildShiftAuditCountsData())
        Return summaryData
    End Function

End Class
