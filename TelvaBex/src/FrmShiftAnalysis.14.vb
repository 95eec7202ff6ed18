' Sets up the shift analysis grids for each tab kind and supplies invoice detail rows when a row
' is expanded. FormatGridColumns sets captions, visibility, numeric and date formats, sums and
' default grouping, using the ShiftTabInfo kept in each view's Tag. The display-text and row-style
' handlers then act on each cell and row as the grid draws. The three MasterRow handlers share
' RowCanShowFatoraDetails, so the expand button and the child list agree on which rows have
' details. HideColumn has to run after the summary loop, because it removes group summaries that
' the loop added.
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmShiftAnalysis
    Inherits XtraForm

    ''' <summary>
    ''' Summaries and grouping are cleared first, so calling this again on the same view does not
    ''' stack duplicate group summary items or keep stale grouping.
    ''' </summary>
    Private Sub FormatGridColumns(view As GridView, kind As ShiftTabKind)
        view.GroupSummary.Clear()
        view.ClearGrouping()
        ' The Tag may hold no ShiftTabInfo, leaving info as Nothing; only the Esal branch further
        ' down reads it, and that branch checks for Nothing.
        Dim info As ShiftTabInfo = TryCast(view.Tag, ShiftTabInfo)

        For Each col As GridColumn In view.Columns
            col.Caption = GetArabicCaption(col.FieldName)
            ' Fields hidden here cannot be shown again from the column chooser, unlike columns
            ' hidden later through HideColumn, which stay re-showable.
            If IsHiddenField(col.FieldName) Then
                col.Visible = False
                col.OptionsColumn.AllowShowHide = False
                col.OptionsColumn.ShowInCustomizationForm = False
                col.SummaryItem.SummaryType = SummaryItemType.None
            End If
            If IsCountField(col.FieldName) Then
                col.DisplayFormat.FormatType = FormatType.Numeric
                col.DisplayFormat.FormatString = "n0"
            ElseIf IsAmountField(col.FieldName) Then
                col.DisplayFormat.FormatType = FormatType.Numeric
                ' Journal group amounts use "0.00", two decimals with no group separator, while
                ' other tabs use "n3" with separators. For example, 1234.5 shows as 1234.50 in a
                ' journal group and as 1,234.500 under an en-US culture elsewhere.
                col.DisplayFormat.FormatString = If(kind = ShiftTabKind.JournalGroup, "0.00", "n3")
            End If
            If IsSummableField(col.FieldName) Then
                col.SummaryItem.SummaryType = SummaryItemType.Sum
                ' Counts sum with no decimals and amounts with three decimals, and the same format
                ' string is given to both the footer and the per-group summary.
                col.SummaryItem.DisplayFormat = If(IsCountField(col.FieldName), "{0:n0}", "{0:n3}")
                view.GroupSummary.Add(New GridGroupSummaryItem(SummaryItemType.Sum, col.FieldName, col, If(IsCountField(col.FieldName), "{0:n0}", "{0:n3}")))
            End If
            ' This runs after the numeric formatting, so a date field ends up with the date
            ' format.
            If col.FieldName = "DocumentDate" OrElse col.FieldName = "EventDate" Then
                col.DisplayFormat.FormatType = FormatType.DateTime
                col.DisplayFormat.FormatString = "yyyy/MM/dd"
            End If
        Next

        ' ColumnByFieldName returns Nothing for a missing field, and the check stops the Columns
        ' indexer from being used on a field the data source lacks.
        If kind = ShiftTabKind.AccountMovement AndAlso view.Columns.ColumnByFieldName("TreeName") IsNot Nothing Then
            view.Columns("TreeName").GroupIndex = 0
        End If
        If kind = ShiftTabKind.Fatora AndAlso view.Columns.ColumnByFieldName("DocumentTypeName") IsNot Nothing Then
            view.Columns("DocumentTypeName").GroupIndex = 0
        End If
        ' Esal tabs group by document type when that column exists and fall back to receipt
        ' direction only when it is absent.
        If kind = ShiftTabKind.Esal Then
            If view.Columns.ColumnByFieldName("DocumentTypeName") IsNot Nothing Then
                view.Columns("DocumentTypeName").GroupIndex = 0
            ElseIf view.Columns.ColumnByFieldName("ReceiptDirection") IsNot Nothing Then
                view.Columns("ReceiptDirection").GroupIndex = 0
            End If
        End If

        ' The caption set on NetValue after it is hidden still matters, because HideColumn leaves
        ' the column available in the column chooser.
        If kind = ShiftTabKind.JournalGroup Then
            SetColumnCaption(view, "OpeningBalance", "رصيد قبل الوردية")
            HideColumn(view, "OperatingDebit")
            HideColumn(view, "OperatingCredit")
            HideColumn(view, "SettlementReceived")
            HideColumn(view, "SettlementDelivered")
            HideColumn(view, "NetValue")
            SetColumnCaption(view, "Ma", "مدين الوردية")
            SetColumnCaption(view, "Da", "دائن الوردية")
            SetColumnCaption(view, "NetValue", "صافي حركة الوردية")
            SetColumnCaption(view, "Melsavel", "رصيد بعد الوردية")
        End If

        If kind = ShiftTabKind.Fatora Then
            HideColumn(view, "RemainingAmount")
            SetColumnCaption(view, "KhazenaName", "اسم الخزينة")
            SetColumnCaption(view, "CardTreeName", "اسم المصرف")
            SetColumnCaption(view, "KhazenaAmount", "الخزينة")
            SetColumnCaption(view, "BankAmount", "المصرف")
        End If

        ' Only the Esal tab reads BaseDocumentType. Value 8 hides the credit cash column, value 9
        ' hides the debit one, and any other value hides neither.
        If kind = ShiftTabKind.Esal AndAlso info IsNot Nothing Then
            If info.BaseDocumentType = 8 Then
                HideColumn(view, "CashCredit")
            ElseIf info.BaseDocumentType = 9 Then
                HideColumn(view, "CashDebit")
            End If
        End If

        If kind = ShiftTabKind.StockGroup Then
            HideColumn(view, "ShiftNo")
            HideColumn(view, "ShiftUserName")
            HideColumn(view, "ShiftKhazenaName")
            HideColumn(view, "KmiaDiff")
            HideColumn(view, "ValueDiff")
            HideColumn(view, "ItemGroup")
            HideColumn(view, "ItemAltasnef")
            SetColumnCaption(view, "ItemCategory", "فئة الصنف")
            SetColumnCaption(view, "KmiaShra", "الكمية الواردة")
            SetColumnCaption(view, "ValueIn", "قيمة الوارد")
            SetColumnCaption(view, "KmiaPay", "الكمية الصادرة")
            SetColumnCaption(view, "ValueOut", "قيمة الصادر")
        End If

        If kind = ShiftTabKind.ItemJard Then
            HideColumn(view, "GridIndex")
            HideColumn(view, "IDNumber")
            HideColumn(view, "UnitID")
            HideColumn(view, "StoreID")
            HideColumn(view, "DocumentTypeName")
            HideColumn(view, "SheetName")
            HideColumn(view, "SaveTime")
            SetColumnCaption(view, "DocumentNo", "رقم الحركة")
            SetColumnCaption(view, "ItemNo", "رقم الصنف")
            SetColumnCaption(view, "ItemName", "اسم الصنف")
            SetColumnCaption(view, "KmiaPay", "عجز")
            SetColumnCaption(view, "KmiaShra", "زيادة")
            SetColumnCaption(view, "Sum", "القيمة")
            SetColumnCaption(view, "KmiaType", "نوع الكمية")
        End If

        ' The group index assignments above collapse rows under group headers, so groups are
        ' expanded to keep detail rows visible at once.
        view.ExpandAllGroups()
    End Sub

    ''' <summary>
    ''' Acts only on amount fields of data rows, since ListSourceRowIndex is negative for group and
    ''' other non-data rows. Text that is not overridden here keeps the column's DisplayFormat.
    ''' </summary>
    Private Sub GridView_CustomColumnDisplayText(sender As Object, e As CustomColumnDisplayTextEventArgs)
        Dim view As GridView = TryCast(sender, GridView)
        If view IsNot Nothing AndAlso e.Column IsNot Nothing AndAlso e.ListSourceRowIndex >= 0 AndAlso IsAmountField(e.Column.FieldName) Then
            ' In journal group views, empty or blank values show as "0.00" instead of blank, and
            ' the method returns before any blank-zero rule is applied.
            If IsJournalGroupView(view) Then
                If e.Value Is Nothing OrElse IsDBNull(e.Value) OrElse Convert.ToString(e.Value).Trim() = "" Then
                    e.DisplayText = "0.00"
                Else
                    e.DisplayText = CStr(OBJ.ToDec(e.Value, "0.00"))
                End If
                Return
            End If

            ' In other views a null cell shows nothing, and a non-null cell is blanked only when
            ' ShouldShowBlankAmount says so.
            If e.Value Is Nothing OrElse IsDBNull(e.Value) Then
                e.DisplayText = ""
            Else
                Dim amount As Object = OBJ.ToDec(e.Value, Nothing)
                If ShouldShowBlankAmount(view, e.ListSourceRowIndex, e.Column.FieldName, CDec(amount)) Then
                    e.DisplayText = ""
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Decides whether a zero amount is drawn as empty. In Khazena, BankMovement and
    ''' AccountMovement tabs, Ma and Da are always shown, even at zero. Any nonzero amount is always
    ''' shown. A zero is blanked only for the listed fields. For example, Ma = 0 stays "0.000" in a
    ''' Khazena tab but is blank in a Fatora tab, and ValueIn = 0 stays visible everywhere.
    ''' </summary>
    Private Function ShouldShowBlankAmount(view As GridView, listSourceRowIndex As Integer, fieldName As String, amount As Decimal) As Boolean
        Dim info As ShiftTabInfo = TryCast(view.Tag, ShiftTabInfo)
        Dim keepZeroSigned As Boolean = info IsNot Nothing AndAlso (info.Kind = ShiftTabKind.Khazena OrElse info.Kind = ShiftTabKind.BankMovement OrElse info.Kind = ShiftTabKind.AccountMovement)
        Dim isDebitCreditField As Boolean = fieldName = "Ma" OrElse fieldName = "Da"
        If keepZeroSigned AndAlso isDebitCreditField Then
            Return False
        End If
        If amount <> 0 Then Return False
        Select Case fieldName
            Case "Ma", "Da", "CashDebit", "CashCredit",
                 "OperatingDebit", "OperatingCredit",
                 "BankOperatingDebit", "BankOperatingCredit",
                 "SettlementDelivered", "SettlementReceived",
                 "DeliveredAmount", "ReceiptInTotal", "ReceiptOutTotal", "ReceiptSettlementTotal",
                 "FatoraCash", "FatoraBank", "FatoraDeferred",
                 "BankAmount", "AjezAmount", "FaiedAmount", "RemainingAmount", "NetValue"
                Return True
            Case Else
                Return False
        End Select
    End Function

    Private Function IsJournalGroupView(view As GridView) As Boolean
        Dim info As ShiftTabInfo = TryCast(view.Tag, ShiftTabInfo)
        Return info IsNot Nothing AndAlso info.Kind = ShiftTabKind.JournalGroup
    End Function

    ''' <summary>
    ''' A QaidDon flag of 1 takes priority over DocumentWait. The theme helper runs for every data
    ''' row, including rows with neither flag, so the theme adjusts those appearances too.
    ''' </summary>
    Private Sub ShiftGrid_RowStyle(sender As Object, e As RowStyleEventArgs)
        Dim view As GridView = TryCast(sender, GridView)
        If view Is Nothing OrElse e.RowHandle < 0 Then Return
        If GetCellDecimal(view, e.RowHandle, "QaidDon") = 1 Then
            e.Appearance.BackColor = Color.FromArgb(255, 255, 225, 225)
            e.Appearance.BackColor2 = Color.FromArgb(150, Color.LightCoral)
        ElseIf GetCellDecimal(view, e.RowHandle, "DocumentWait") = 1 Then
            e.Appearance.BackColor = Color.FromArgb(255, 255, 238, 210)
            e.Appearance.BackColor2 = Color.FromArgb(150, Color.Orange)
        End If
        VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
    End Sub

    ''' <summary>
    ''' Runs when a row is expanded. It re-reads the document keys, preferring DocumentID and
    ''' falling back to FatoraID when DocumentID is zero, and queries the database on each
    ''' expansion. An empty result yields no child list.
    ''' </summary>
    Private Sub ShiftGrid_MasterRowGetChildList(sender As Object, e As MasterRowGetChildListEventArgs)
        Dim view As GridView = TryCast(sender, GridView)
        If view Is Nothing OrElse Not RowCanShowFatoraDetails(view, e.RowHandle) Then
            e.ChildList = Nothing
            Return
        End If

        Dim fatoraID As Long = Convert.ToInt64(GetCellDecimal(view, e.RowHandle, "DocumentID"))
        Dim documentType As Long = Convert.ToInt64(GetCellDecimal(view, e.RowHandle, "DocumentType"))
        If fatoraID = 0 Then
            fatoraID = Convert.ToInt64(GetCellDecimal(view, e.RowHandle, "FatoraID"))
        End If
        If fatoraID = 0 OrElse documentType = 0 Then
            e.ChildList = Nothing
            Return
        End If

        Dim details As DataTable = GetFatoraDetailsData(fatoraID, documentType)
        If details IsNot Nothing AndAlso details.Rows.Count > 0 Then
            e.ChildList = details.DefaultView
        Else
            e.ChildList = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Reporting one relation only for eligible rows keeps the expand button off group rows and off
    ''' rows that are not invoices.
    ''' </summary>
    Private Sub ShiftGrid_MasterRowGetRelationCount(sender As Object, e As MasterRowGetRelationCountEventArgs)
        Dim view As GridView = TryCast(sender, GridView)
        If view IsNot Nothing AndAlso RowCanShowFatoraDetails(view, e.RowHandle) Then
            e.RelationCount = 1
        Else
            e.RelationCount = 0
        End If
    End Sub

    ''' <summary>
    ''' A single name is given for every row, matching the relation count of at most one set above.
    ''' </summary>
    Private Sub ShiftGrid_MasterRowGetRelationName(sender As Object, e As MasterRowGetRelationNameEventArgs)
        e.RelationName = "FatoraDetails"
    End Sub

    ''' <summary>
    ''' Rows are eligible only when they are data rows, pass IsFatoraFormType on FormType_Number,
    ''' and have nonzero document type and document id. The id falls back to FatoraID as in the
    ''' child-list handler.
    ''' </summary>
    Private Function RowCanShowFatoraDetails(view As GridView, rowHandle As Integer) As Boolean
        If rowHandle < 0 OrElse view.IsGroupRow(rowHandle) Then Return False
        Dim formTypeNumber As Long = Convert.ToInt64(GetCellDecimal(view, rowHandle, "FormType_Number"))
        If Not IsFatoraFormType(formTypeNumber) Then Return False

        Dim documentType As Long = Convert.ToInt64(GetCellDecimal(view, rowHandle, "DocumentType"))
        Dim fatoraID As Long = Convert.ToInt64(GetCellDecimal(view, rowHandle, "DocumentID"))
        If fatoraID = 0 Then
            fatoraID = Convert.ToInt64(GetCellDecimal(view, rowHandle, "FatoraID"))
        End If
        Return documentType <> 0 AndAlso fatoraID <> 0
    End Function

    ''' <summary>
    ''' Returns the invoice's lines that are not hidden, in line IDNumber order. Each line carries
    ''' its account, item name, unit and note. Quantity, price and total are formatted to text with
    ''' three decimals inside SQL, so the detail grid cannot sum or sort them as numbers.
    ''' </summary>
    Private Function GetFatoraDetailsData(fatoraID As Long, documentType As Long) As DataTable
        Dim sSql = "
SELECT (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID) AS [اسم الحساب],
       ISNULL(b.ItemName, c.ItemName) AS [اسم الصنف],
       (SELECT UnitName FROM TblUnity WHERE UnitID=b.UnitID) AS [الوحدة],
       FORMAT(ISNULL(b.FatoraKmia,0), 'n3') AS [الكمية],
       FORMAT(ISNULL(b.Sar,0), 'n3') AS [السعر],
       FORMAT(ISNULL(b.Sum,0), 'n3') AS [الإجمالي],
       ISNULL(a.FatoraGridNote, N'') AS [ملاحظات الفاتورة]
FROM TblFatora a
JOIN TblFatoraHaraka b ON a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType
JOIN TblItem c ON b.ItemID=c.ItemID
WHERE a.FatoraID=" & OBJ.ToDec(fatoraID, Nothing) & "
  AND a.DocumentType=" & OBJ.ToDec(documentType, Nothing) & "
  AND (b.HideRow IS NULL OR b.HideRow=0)
ORDER BY b.IDNumber"
        Return OBJ.GetDataTable(CStr(sSql))
    End Function

    ''' <summary>
    ''' Same rows as GetFatoraDetailsData, with the raw quantity, price and total added as __Number_
    ''' columns beside the formatted text. It runs on the connection captured by _shiftNumberOutput
    ''' with a 30 argument instead of going through OBJ.GetDataTable.
    ''' </summary>
    Private Function GetFatoraNumberDetailsData(fatoraID As Long, documentType As Long) As DataTable
        Dim sSql = "
SELECT (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID) AS [اسم الحساب],
       ISNULL(b.ItemName, c.ItemName) AS [اسم الصنف],
       (SELECT UnitName FROM TblUnity WHERE UnitID=b.UnitID) AS [الوحدة],
       FORMAT(ISNULL(b.FatoraKmia,0), 'n3') AS [الكمية],
       FORMAT(ISNULL(b.Sar,0), 'n3') AS [السعر],
       FORMAT(ISNULL(b.Sum,0), 'n3') AS [الإجمالي],
       ISNULL(a.FatoraGridNote, N'') AS [ملاحظات الفاتورة],
       ISNULL(b.FatoraKmia,0) AS __Number_C6, ISNULL(b.Sar,0) AS __Number_C7, ISNULL(b.Sum,0) AS __Number_C8
FROM TblFatora a
JOIN TblFatoraHaraka b ON a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType
JOIN TblItem c ON b.ItemID=c.ItemID
WHERE a.FatoraID=" & OBJ.ToDec(fatoraID, Nothing) & "
  AND a.DocumentType=" & OBJ.ToDec(documentType, Nothing) & "
  AND (b.HideRow IS NULL OR b.HideRow=0)
ORDER BY b.IDNumber"
        Return VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection(CStr(sSql), 30, _shiftNumberOutput.CapturedConnection, Nothing)
    End Function

    ''' <summary>
    ''' A field the view does not have is ignored, so kind-specific captions can be applied whatever
    ''' columns the query returned.
    ''' </summary>
    Private Sub SetColumnCaption(view As GridView, fieldName As String, caption As String)
        Dim col As GridColumn = view.Columns.ColumnByFieldName(fieldName)
        If col IsNot Nothing Then
            col.Caption = caption
        End If
    End Sub

    ''' <summary>
    ''' Hides the column but leaves it in the column chooser, and clears both its footer sum and any
    ''' group summary item for the field. The removal loop counts down so that RemoveAt does not
    ''' shift items that have not been checked yet.
    ''' </summary>
    Private Sub HideColumn(view As GridView, fieldName As String)
        Dim col As GridColumn = view.Columns.ColumnByFieldName(fieldName)
        If col IsNot Nothing Then
            col.Visible = False
            col.OptionsColumn.AllowShowHide = True
            col.SummaryItem.SummaryType = SummaryItemType.None
            For i As Integer = view.GroupSummary.Count - 1 To 0 Step -1
                Dim item As GridGroupSummaryItem = TryCast(view.GroupSummary(i), GridGroupSummaryItem)
                If item IsNot Nothing AndAlso item.FieldName = fieldName Then
                    view.GroupSummary.RemoveAt(i)
                End If
            Next
        End If
    End Sub

End Class
