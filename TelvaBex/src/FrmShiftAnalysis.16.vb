' Sorts field names into hidden, count, amount and summable groups, and resolves the active tab,
' the summary tab, the single history shift, and the Khazena and bank text used for printing. The
' field checks are plain name lookups, and IsSummableField builds on IsAmountField. The lookup
' helpers read the tab control, the TabPages collection, ActiveShiftIDs, CurrentShiftRow and the
' two text boxes, all shared form state.
Imports DevExpress.XtraEditors

Partial Public Class FrmShiftAnalysis
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Explicit names are checked before the suffix rule, so "ShiftNo", "DocumentNo" and "TreeNum"
    ''' stay visible. Any other unlisted name ending in ID, in any letter case, is hidden, so
    ''' "CustomerId" is hidden while "Paid" is not. "TreeMelsavelAfter" is hidden even though it is
    ''' also an amount field.
    ''' </summary>
    Private Function IsHiddenField(ByVal fieldName As String) As Boolean
        Select Case fieldName
            Case "ShiftNo", "DocumentNo", "TreeNum"
                Return False
            Case "ShiftID", "DocumentType", "BaseDocumentType", "TreeID", "SaveUser", "UserNo", "Del",
                 "DocumentWait", "QaidDon", "ApprovedCount", "QaidID", "DocumentID", "FormType_Number",
                 "FatoraID", "EsalID", "IDNumber", "ParentTreeID", "ParentTreeNum",
                 "TreeNameOnly", "TreeMelsavelAfter", "RowSort"
                Return True
            Case Else
                ' fieldName must not be Nothing here, because EndsWith is called on it directly.
                Return fieldName.EndsWith("ID", StringComparison.OrdinalIgnoreCase)
        End Select
    End Function

    Private Function IsCountField(ByVal fieldName As String) As Boolean
        Select Case fieldName
            Case "PendingCount", "DeletedCount", "AuditTotalCount", "TotalCount"
                Return True
            Case Else
                Return False
        End Select
    End Function

    Private Function IsAmountField(ByVal fieldName As String) As Boolean
        Select Case fieldName
            Case "FatoraTotal", "FatoraAlkhasm", "FatoraAlsafy", "EsalAlQema", "EsalAlkhasm", "EsalAlsafy",
                 "FatoraCash", "FatoraBank", "FatoraDeferred", "ReceiptInTotal", "ReceiptOutTotal",
                 "ReceiptSettlementTotal", "KhazenaAmount", "BankAmount", "CashAmount",
                 "CashDebit", "CashCredit", "OperatingDebit", "OperatingCredit",
                 "BankOperatingDebit", "BankOperatingCredit", "Ma", "Da", "NetValue", "Melsavel",
                 "OpeningBalance", "OpeningCash", "OpeningBank", "TreeMelsavelAfter", "AjezAmount",
                 "FaiedAmount", "DeliveredAmount", "SettlementDelivered", "SettlementReceived",
                 "SettlementRemaining", "RemainingAmount", "ShiftDifferenceValue",
                 "ExpectedBeforeSettlement", "ActualBeforeSettlement", "DifferenceBeforeSettlement",
                 "ExpectedCash", "ActualCash",
                 "CashExpectedBeforeSettlement", "CashActualBeforeSettlement", "CashRemainingAfterSettlement",
                 "CashDifferenceBeforeSettlement", "BankExpectedBeforeSettlement", "BankActualBeforeSettlement",
                 "BankRemainingAfterSettlement", "BankDifferenceBeforeSettlement",
                 "KmiaJard", "KmiaShra", "KmiaPay", "KmiaDiff",
                 "Sum", "ValueIn", "ValueOut", "ValueDiff", "DebitAmount", "CreditAmount",
                 "NetAmount", "AldakhlMa", "AldakhlDa", "Alkhasm", "Alsafy", "Almadfo",
                 "Alqema", "Total"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Balance-style amounts are excluded even though IsAmountField accepts them. The count fields
    ''' are included even though they are not amounts. Any other name follows IsAmountField, so
    ''' unknown names are never summed, and "KmiaShra" is summed while "KmiaJard" is not.
    ''' </summary>
    Private Function IsSummableField(ByVal fieldName As String) As Boolean
        Select Case fieldName
            Case "ExpectedBeforeSettlement", "ActualBeforeSettlement", "OpeningBalance", "Melsavel",
                 "TreeMelsavelAfter", "KmiaJard", "ExpectedCash", "ActualCash"
                Return False
            Case "PendingCount", "DeletedCount", "AuditTotalCount", "TotalCount"
                Return True
            Case Else
                Return IsAmountField(fieldName)
        End Select
    End Function


    ''' <summary>
    ''' Returns Nothing when no page is selected or when the page's Tag is not a ShiftTabInfo.
    ''' </summary>
    Private Function GetActiveTabInfo() As ShiftTabInfo
        If XtraTabControl1.SelectedTabPage Is Nothing Then Return Nothing
        Return TryCast(XtraTabControl1.SelectedTabPage.Tag, ShiftTabInfo)
    End Function

    ''' <summary>
    ''' Returns the first tab of Summary kind, or Nothing when no such tab exists.
    ''' </summary>
    Private Function GetCloseReportTab() As ShiftTabInfo
        Return TabPages.FirstOrDefault(Function(x) x.Kind = ShiftTabKind.Summary)
    End Function

    ''' <summary>
    ''' Only a single selected shift yields an ID. No selection or several selections give 0, so
    ''' callers can treat 0 as "no single shift".
    ''' </summary>
    Private Function GetHistoryShiftID() As Long
        If ActiveShiftIDs IsNot Nothing AndAlso ActiveShiftIDs.Count = 1 Then Return ActiveShiftIDs(0)
        Return 0
    End Function

    ''' <summary>
    ''' Typed text wins. Otherwise the current shift row's KhazenaName column is used when it
    ''' exists, and Convert.ToString turns DBNull into an empty string.
    ''' </summary>
    Private Function GetPrintableKhazenaText() As String
        Dim txt As String = If(TxtKhazena Is Nothing, "", TxtKhazena.Text.Trim)
        If txt <> "" Then Return txt
        If CurrentShiftRow IsNot Nothing AndAlso CurrentShiftRow.Table.Columns.Contains("KhazenaName") Then
            Return Convert.ToString(CurrentShiftRow("KhazenaName")).Trim()
        End If
        Return ""
    End Function

    ''' <summary>
    ''' An empty text box falls back to CurrentCardKhazenaName. The fixed no-bank placeholder is
    ''' returned only when includeNoBankText is True, and is blanked otherwise.
    ''' </summary>
    Private Function GetPrintableBankText(Optional ByVal includeNoBankText As Boolean = False) As String
        Dim txt As String = If(TxtCardKhazena Is Nothing, "", TxtCardKhazena.Text.Trim)
        If txt = "" Then txt = CurrentCardKhazenaName.Trim()

        If String.Equals(txt, "لا يوجد", StringComparison.OrdinalIgnoreCase) Then
            Return If(includeNoBankText, txt, "")
        End If

        Return txt
    End Function

    ''' <summary>
    ''' A real bank name is enough to return True. Without one, any non-zero bank total decides:
    ''' OpeningBank 50 with everything else at 0 gives True, while all zeros or Nothing totals give
    ''' False.
    ''' </summary>
    Private Function HasPrintableBank(ByVal totals As ShiftCloseTotals) As Boolean
        If GetPrintableBankText(False) <> "" Then Return True
        If totals Is Nothing Then Return False

        Return totals.OpeningBank <> 0D _
            OrElse totals.BankOperatingDebit <> 0D _
            OrElse totals.BankOperatingCredit <> 0D _
            OrElse totals.BankExpectedBeforeSettlement <> 0D _
            OrElse totals.BankActualBeforeSettlement <> 0D _
            OrElse totals.BankRemainingAfterSettlement <> 0D _
            OrElse totals.BankDifferenceBeforeSettlement <> 0D
    End Function

End Class
