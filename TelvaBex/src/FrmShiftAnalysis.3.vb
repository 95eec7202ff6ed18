' Maps each shift-analysis grid's tab kind to the columns that hold amounts or quantities, hooks
' those columns into a numeric display helper, and formats cells for printing. AttachShiftNumbers
' gives the hook the field map from ShiftNumberFields and a callback, ShiftNumberRaw, that
' supplies the raw number behind each displayed cell. ShiftNumberRaw prefers a hidden "__Number_"
' companion column when the bound table has one. ShiftLegacyPrintCell reads the same field map, so
' printed output applies number formatting only to mapped columns. Attachments are kept per view
' in _shiftNumberAttachments, and attaching again first disposes the earlier one.
Imports DevExpress.XtraGrid.Views.Grid
Imports ZaldaTor

Partial Public Class FrmShiftAnalysis
    Inherits DevExpress.XtraEditors.XtraForm

#Region "FrmShiftAnalysis - Numbers And Output"
    ''' <summary>
    ''' Reads the tab kind from the ShiftTabInfo in view.Tag. A view without that tag, or with a
    ''' kind not listed below, gets an empty map, so none of its columns count as numeric. The
    ''' ordinal comparer means field names must match exactly, including case. Entries go in with
    ''' Add, so a repeated name inside one list would throw.
    ''' </summary>
    Private Function ShiftNumberFields(ByVal view As GridView) As Dictionary(Of String, VelratoNumberKind)
        Dim result As New Dictionary(Of String, VelratoNumberKind)(StringComparer.Ordinal)
        Dim info As ShiftTabInfo = TryCast(view.Tag, ShiftTabInfo)
        If info Is Nothing Then Return result

        Select Case info.Kind
            Case ShiftTabKind.Summary
                For Each field As String In New String() {"FatoraTotal", "FatoraCash", "FatoraBank", "FatoraDeferred", "ReceiptInTotal", "ReceiptOutTotal", "ReceiptSettlementTotal", "KhazenaAmount", "BankAmount", "OpeningCash", "OpeningBank", "OperatingDebit", "OperatingCredit", "BankOperatingDebit", "BankOperatingCredit", "ExpectedBeforeSettlement", "ActualBeforeSettlement", "DifferenceBeforeSettlement", "SettlementDelivered", "SettlementReceived", "SettlementRemaining", "RemainingAmount", "ShiftDifferenceValue", "CashExpectedBeforeSettlement", "CashActualBeforeSettlement", "CashRemainingAfterSettlement", "CashDifferenceBeforeSettlement", "BankExpectedBeforeSettlement", "BankActualBeforeSettlement", "BankRemainingAfterSettlement", "BankDifferenceBeforeSettlement", "AjezAmount", "FaiedAmount"}
                    result.Add(field, VelratoNumberKind.Amount)
                Next
            Case ShiftTabKind.Fatora
                For Each field As String In New String() {"FatoraTotal", "FatoraAlkhasm", "FatoraAlsafy", "FatoraCash", "FatoraBank", "FatoraDeferred"}
                    result.Add(field, VelratoNumberKind.Amount)
                Next
            Case ShiftTabKind.Esal
                For Each field As String In New String() {"EsalAlQema", "EsalAlkhasm", "EsalAlsafy"}
                    result.Add(field, VelratoNumberKind.Amount)
                Next
            Case ShiftTabKind.HospitalMovement
                For Each field As String In New String() {"Alqema", "Alkhasm", "Alsafy", "Almadfo", "CashAmount", "CardAmount"}
                    result.Add(field, VelratoNumberKind.Amount)
                Next
            Case ShiftTabKind.IncomeSummary
                For Each field As String In New String() {"DebitAmount", "CreditAmount", "NetAmount", "AldakhlMa", "AldakhlDa"}
                    result.Add(field, VelratoNumberKind.Amount)
                Next
            Case ShiftTabKind.Settlement
                For Each field As String In New String() {"OpeningCash", "OpeningBank", "DeliveredAmount", "SettlementDelivered", "SettlementReceived", "SettlementRemaining", "RemainingAmount", "ExpectedBeforeSettlement", "ActualBeforeSettlement", "DifferenceBeforeSettlement", "ExpectedCash", "ActualCash", "CashExpectedBeforeSettlement", "CashActualBeforeSettlement", "CashRemainingAfterSettlement", "CashDifferenceBeforeSettlement", "BankExpectedBeforeSettlement", "BankActualBeforeSettlement", "BankRemainingAfterSettlement", "BankDifferenceBeforeSettlement", "AjezAmount", "FaiedAmount", "ShiftDifferenceValue"}
                    result.Add(field, VelratoNumberKind.Amount)
                Next
            Case ShiftTabKind.Khazena
                For Each field As String In New String() {"Ma", "Da", "Melsavel", "OpeningBalance", "TreeMelsavelAfter", "CashAmount", "KhazenaAmount"}
                    result.Add(field, VelratoNumberKind.Amount)
                Next
            Case ShiftTabKind.BankMovement
                For Each field As String In New String() {"Ma", "Da", "Melsavel", "OpeningBalance", "TreeMelsavelAfter", "BankAmount"}
                    result.Add(field, VelratoNumberKind.Amount)
                Next
            Case ShiftTabKind.AccountMovement
                For Each field As String In New String() {"Ma", "Da", "Melsavel", "OpeningBalance", "TreeMelsavelAfter"}
                    result.Add(field, VelratoNumberKind.Amount)
                Next
            Case ShiftTabKind.JournalGroup
                For Each field As String In New String() {"Ma", "Da", "NetValue", "TreeMelsavelAfter"}
                    result.Add(field, VelratoNumberKind.Amount)
                Next
            ' This tab mixes kinds: the Value columns are amounts, while the Kmia columns are
            ' quantities.
            Case ShiftTabKind.StockGroup
                For Each field As String In New String() {"ValueIn", "ValueOut", "ValueDiff"}
                    result.Add(field, VelratoNumberKind.Amount)
                Next
                For Each field As String In New String() {"KmiaShra", "KmiaPay", "KmiaDiff"}
                    result.Add(field, VelratoNumberKind.Quantity)
                Next
            ' Only Sum is an amount here; the three Kmia columns are quantities.
            Case ShiftTabKind.ItemJard
                For Each field As String In New String() {"Sum"}
                    result.Add(field, VelratoNumberKind.Amount)
                Next
                For Each field As String In New String() {"KmiaJard", "KmiaShra", "KmiaPay"}
                    result.Add(field, VelratoNumberKind.Quantity)
                Next
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Empty display text returns DBNull, so a blank cell stays blank instead of showing a number.
    ''' </summary>
    Private Function ShiftNumberRaw(ByVal view As GridView, ByVal args As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) As Object
        If String.IsNullOrEmpty(args.DisplayText) Then Return DBNull.Value
        ' A negative list-source index has no data row behind it, so the event's own value is
        ' used.
        If args.ListSourceRowIndex < 0 Then Return args.Value

        ' The companion column is "__Number_" plus the field name. For example, KmiaShra is read
        ' from __Number_KmiaShra when the table has that column; otherwise the method falls back
        ' to args.Value.
        Dim row As DataRow = view.GetDataRow(view.GetRowHandle(args.ListSourceRowIndex))
        Dim columnName As String = "__Number_" & args.Column.FieldName
        If row IsNot Nothing AndAlso row.Table.Columns.Contains(columnName) Then
            Return row(columnName)
        End If
        Return args.Value
    End Function

    Private Sub AttachShiftNumbers(ByVal view As GridView)
        Dim oldAttachment As IDisposable = Nothing
        ' The old attachment is disposed before it is replaced, so the view never carries two sets
        ' of display hooks.
        If _shiftNumberAttachments.TryGetValue(view, oldAttachment) Then oldAttachment.Dispose()
        ' The current connection string is passed as a value, and a lambda that re-reads it is
        ' also passed, so the hook can fetch whatever value is current later.
        Dim connectionString As String = TelvaBexModule.OBJ.SQLconn.ConnectionString
        _shiftNumberAttachments(view) = VelratoNumberDisplayHooks.AttachGrid(Me, view, connectionString, Function() TelvaBexModule.OBJ.SQLconn.ConnectionString, ShiftNumberFields(view), Nothing, Function(e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) ShiftNumberRaw(view, e))
        ' Hides these companion columns so that only the display columns are visible in the grid.
        VelratoNumberOutputOnly.HideAliases(view, New String() {"__Number_KmiaShra", "__Number_KmiaPay", "__Number_KmiaDiff", "__Number_KmiaJard", "__Number_AldakhlMa", "__Number_AldakhlDa"})
    End Sub

    ''' <summary>
    ''' Columns that are not in the field map print the grid's display text, trimmed.
    ''' </summary>
    Private Function ShiftLegacyPrintCell(ByVal view As GridView, ByVal handle As Integer, ByVal column As DevExpress.XtraGrid.Columns.GridColumn) As String
        If Not ShiftNumberFields(view).ContainsKey(column.FieldName) Then
            Return Convert.ToString(view.GetRowCellDisplayText(handle, column)).Trim()
        End If

        Dim value As Object = view.GetRowCellValue(handle, column)
        ' A missing value prints "0.00" in a journal-group view and prints blank in every other
        ' view.
        If value Is Nothing OrElse Convert.IsDBNull(value) Then Return If(IsJournalGroupView(view), "0.00", "")

        Dim number As Decimal
        ' Only Byte, Int16, Int32, Int64, Single, Double and Decimal values get number formatting.
        ' Any other type, such as a string, is printed as its trimmed text.
        Select Case Type.GetTypeCode(value.GetType())
            Case TypeCode.Byte, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                number = Convert.ToDecimal(value, Globalization.CultureInfo.InvariantCulture)
            Case Else
                Return Convert.ToString(value).Trim()
        End Select

        ' ShouldShowBlankAmount receives the data-source row index and the decimal value, and can
        ' suppress the amount entirely.
        If ShouldShowBlankAmount(view, view.GetDataSourceRowIndex(handle), column.FieldName, number) Then Return ""
        ' The original value is formatted, not the decimal copy, using the column's FormatString
        ' in the current culture. For example, with FormatString "n2", the value 1234.5 prints as
        ' "1,234.50" under en-US.
        Return CType(value, IFormattable).ToString(column.DisplayFormat.FormatString, Globalization.CultureInfo.CurrentCulture).Trim()
    End Function


#End Region

End Class
