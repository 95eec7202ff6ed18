Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' Rows and SQL for statements read in a restricted (classified) session: journals whose
''' DocumentClassification is above the user's clearance stay out of the visible lines, and their
''' amounts come back as one anonymous total row so the report still balances.
''' </summary>
Friend NotInheritable Class SilaClassifiedStatementRows
    Friend Const HiddenRowCaption As String = "إجمالي حركات غير معروضة بحسب الصلاحية"

    Private Sub New()
    End Sub

    ''' <summary>" AND" condition that keeps only journals (TblQaidNo alias) above the clearance; "" outside a restricted session.</summary>
    Friend Shared Function RestrictedJournalCondition(ByVal journalAlias As String) As String
        If Not SilaDocumentClassification.IsRestrictedSession() Then Return ""
        Return " AND ISNULL(" & journalAlias & ".DocumentClassification,0)>" & ClearanceText()
    End Function

    ''' <summary>" AND" condition that drops history rows of documents whose journal is above the clearance.</summary>
    Friend Shared Function RestrictedUserHistoryCondition(ByVal historyAlias As String, ByVal sheetAlias As String) As String
        If Not SilaDocumentClassification.IsRestrictedSession() Then Return ""
        Return " AND NOT EXISTS(SELECT 1 FROM TblQaidNo rq WHERE rq.DocumentType=" & historyAlias & ".DocumentType AND rq.DocumentID=" & historyAlias & ".DocumentID AND " & UserHistoryHasReliableDocumentLink(sheetAlias) & " AND ISNULL(rq.DocumentClassification,0)>" & ClearanceText() & ")"
    End Function

    ''' <summary>SQL truth: the history row's document id can be trusted (its sheet is known); always true outside a restricted session.</summary>
    Friend Shared Function UserHistoryHasReliableDocumentLink(ByVal sheetAlias As String) As String
        If Not SilaDocumentClassification.IsRestrictedSession() Then Return "1=1"
        Return "(" & sheetAlias & ".SheetID IS NOT NULL)"
    End Function

    ''' <summary>Appends the restricted journals' debit and credit as one anonymous statement line.</summary>
    Friend Shared Sub AppendRestrictedAmounts(ByVal table As DataTable, ByVal debit As Decimal, ByVal credit As Decimal)
        If debit = 0D AndAlso credit = 0D Then Return
        AppendAnonymousRow(table, New Dictionary(Of String, Decimal) From {{"ma", debit}, {"da", credit}}, "DocumentTypeName")
    End Sub

    ''' <summary>Appends the part of the authorized totals that the visible rows do not show.</summary>
    Friend Shared Function AppendHiddenAmounts(ByVal visible As DataTable, ByVal authorizedTotals As DataRow, ByVal columns As IEnumerable(Of String), ByVal labelColumn As String) As Boolean
        If visible Is Nothing OrElse authorizedTotals Is Nothing Then Return False
        Dim values As New Dictionary(Of String, Decimal)
        For Each column In columns
            If Not authorizedTotals.Table.Columns.Contains(column) Then Continue For
            values(column) = ToDecimal(authorizedTotals(column)) - SumColumn(visible, column)
        Next
        Return AppendAnonymousRow(visible, values, labelColumn)
    End Function

    ''' <summary>Appends the difference between the authorized rows and the visible rows; True when a row was added.</summary>
    Friend Shared Function AppendHiddenDifference(ByVal visible As DataTable, ByVal authorized As DataTable, ByVal columns As IEnumerable(Of String), ByVal labelColumn As String) As Boolean
        If visible Is Nothing OrElse authorized Is Nothing Then Return False
        Dim values As New Dictionary(Of String, Decimal)
        For Each column In columns
            values(column) = SumColumn(authorized, column) - SumColumn(visible, column)
        Next
        Return AppendAnonymousRow(visible, values, labelColumn)
    End Function

    ''' <summary>Adds one row that carries only the given amounts and the hidden-total caption; nothing when every amount is 0.</summary>
    Friend Shared Function AppendAnonymousRow(ByVal table As DataTable, ByVal values As IDictionary(Of String, Decimal), ByVal labelColumn As String) As Boolean
        If table Is Nothing OrElse values Is Nothing OrElse Not values.Any(Function(v) v.Value <> 0D AndAlso table.Columns.Contains(v.Key)) Then Return False
        Dim row = table.NewRow()
        For Each value In values
            If Not table.Columns.Contains(value.Key) Then Continue For
            Dim column = table.Columns(value.Key)
            If column.ReadOnly Then column.ReadOnly = False
            row(column) = If(column.DataType Is GetType(String), value.Value.ToString("n3", CultureInfo.CurrentCulture), Convert.ChangeType(value.Value, column.DataType, CultureInfo.InvariantCulture))
        Next
        If Not String.IsNullOrEmpty(labelColumn) AndAlso table.Columns.Contains(labelColumn) Then
            table.Columns(labelColumn).ReadOnly = False
            If table.Columns(labelColumn).MaxLength > 0 AndAlso table.Columns(labelColumn).MaxLength < HiddenRowCaption.Length Then table.Columns(labelColumn).MaxLength = -1
            row(labelColumn) = HiddenRowCaption
        End If
        table.Rows.Add(row)
        Return True
    End Function

    ''' <summary>Reads detail rows; a restricted session also reads the authorized rows and appends their hidden difference.</summary>
    Friend Shared Function ReadDetailRows(ByVal sql As String, ByVal amountColumns As IEnumerable(Of String), ByVal labelColumn As String, Optional ByVal commandTimeoutSeconds As Integer = 30) As DataTable
        Dim visible = VelratoReadOnlyDataLoader.ExecuteDataTable(sql, commandTimeoutSeconds)
        If Not SilaDocumentClassification.IsRestrictedSession() Then Return visible
        Using authorized = ReadAuthorized(sql, commandTimeoutSeconds)
            AppendHiddenDifference(visible, authorized, amountColumns, labelColumn)
        End Using
        Return visible
    End Function

    ''' <summary>
    ''' Reads running-balance rows (Ma, Da, Melsavel). In a restricted session the balances come
    ''' from the authorized rows, only the lines visible to the user are kept (matched on QaidID
    ''' and IDNumber), and the hidden debit and credit are appended as one row.
    ''' </summary>
    Friend Shared Function ReadRunningRows(ByVal sql As String, Optional ByVal commandTimeoutSeconds As Integer = 30) As DataTable
        Dim visible = VelratoReadOnlyDataLoader.ExecuteDataTable(sql, commandTimeoutSeconds)
        If Not SilaDocumentClassification.IsRestrictedSession() OrElse Not visible.Columns.Contains("QaidID") OrElse Not visible.Columns.Contains("IDNumber") Then Return visible
        Using authorized = ReadAuthorized(sql, commandTimeoutSeconds)
            Dim keys As New HashSet(Of String)(visible.AsEnumerable().Select(Function(r) RowKey(r)), StringComparer.Ordinal)
            Dim result = authorized.Clone()
            For Each row As DataRow In authorized.Rows
                If keys.Contains(RowKey(row)) Then result.ImportRow(row)
            Next
            AppendHiddenDifference(result, authorized, {"Ma", "Da"}, "DocumentTypeName")
            visible.Dispose()
            Return result
        End Using
    End Function

    Private Shared Function ReadAuthorized(ByVal sql As String, ByVal commandTimeoutSeconds As Integer) As DataTable
        ' The business connection is the company connection without the display-source binding.
        Return VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection(sql, commandTimeoutSeconds, TelvaBexModule.OBJ.SQLconn.ConnectionString)
    End Function

    Private Shared Function RowKey(ByVal row As DataRow) As String
        Return Convert.ToString(row("QaidID"), CultureInfo.InvariantCulture) & ":" & Convert.ToString(row("IDNumber"), CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ClearanceText() As String
        Return CInt(SilaDocumentClassification.CurrentClearance()).ToString(CultureInfo.InvariantCulture)
    End Function

    Private Shared Function SumColumn(ByVal table As DataTable, ByVal column As String) As Decimal
        If Not table.Columns.Contains(column) Then Return 0D
        Dim total = 0D
        For Each row As DataRow In table.Rows
            If row.RowState <> DataRowState.Deleted Then total += ToDecimal(row(column))
        Next
        Return total
    End Function

    Private Shared Function ToDecimal(ByVal value As Object) As Decimal
        Dim result As Decimal
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0D
        If TypeOf value Is String Then
            Decimal.TryParse(DirectCast(value, String), NumberStyles.Any, CultureInfo.CurrentCulture, result)
            Return result
        End If
        Return Convert.ToDecimal(value, CultureInfo.InvariantCulture)
    End Function
End Class
