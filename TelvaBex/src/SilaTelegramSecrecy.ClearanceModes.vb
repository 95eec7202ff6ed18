Imports System.Globalization

' How the assistant reads a report for a Telegram reader whose document clearance may be limited.
Partial Friend NotInheritable Class SilaTelegramSecrecy

    Friend Enum Mode
        ' No clearance limit: the report reads as it is.
        Plain
        ' A restricted reader's account statement: its SQL marks the lines above the clearance
        ' ([__Hidden]) and blanks their identity; CollapseHiddenStatementRows folds them after the read.
        Marked
        ' A restricted reader and any other report, whose totals would include secret documents.
        Refuse
    End Enum

    Private Const HiddenColumn As String = "__Hidden"
    Private Const DebitColumn As String = "مدين"
    Private Const CreditColumn As String = "دائن"
    Private Const LabelColumn As String = "نوع المستند"

    ' A clearance that cannot be read refuses, as RestrictedReaderRefusal does.
    Friend Shared Function ReadMode(plan As SilaQueryPlan, connectionString As String) As Mode
        Dim restricted As Boolean
        Try
            restricted = SilaDocumentReaderClearance.CurrentTelegramLevel(connectionString) >= 0
        Catch ex As Exception
            Return Mode.Refuse
        End Try
        If Not restricted Then Return Mode.Plain
        Return If(IsStatementPlan(plan), Mode.Marked, Mode.Refuse)
    End Function

    ' A marked read runs on the company connection without a privacy-session binding, so the
    ' statement sees every journal line, its running balance stays whole, and its own marking
    ' decides which lines are hidden.
    Friend Shared Function MarkedSource(connectionString As String) As String
        Return SilaDocumentClassificationEngine.UnboundSource(connectionString)
    End Function

    ' Lines the statement marked hidden leave the table and come back as one anonymous row of their
    ' debit and credit, captioned as SilaClassifiedStatementRows captions its hidden total; the
    ' marker column is dropped. A table without the marker is left as it is.
    Friend Shared Sub CollapseHiddenStatementRows(table As DataTable)
        If table Is Nothing OrElse Not table.Columns.Contains(HiddenColumn) Then Return
        Dim hidden = table.AsEnumerable().Where(Function(row) row.RowState <> DataRowState.Deleted AndAlso Not row.IsNull(HiddenColumn) AndAlso Convert.ToInt32(row(HiddenColumn), CultureInfo.InvariantCulture) = 1).ToList()
        Dim totals As New Dictionary(Of String, Decimal)
        For Each column In {DebitColumn, CreditColumn}
            If table.Columns.Contains(column) Then totals(column) = hidden.Sum(Function(row) If(row.IsNull(column), 0D, Convert.ToDecimal(row(column), CultureInfo.InvariantCulture)))
        Next
        For Each row In hidden
            table.Rows.Remove(row)
        Next
        table.Columns.Remove(HiddenColumn)
        SilaClassifiedStatementRows.AppendAnonymousRow(table, totals, LabelColumn)
    End Sub

    ' The plans SilaSqlGenerator builds as an account statement, tested the same way it routes them.
    Private Shared Function IsStatementPlan(plan As SilaQueryPlan) As Boolean
        Return plan IsNot Nothing AndAlso If(plan.Domain, "").Trim().ToLowerInvariant() = "accounts" AndAlso
               (plan.Measure = "account_statement" OrElse plan.Measure = "account_statement_with_items" OrElse plan.Action = "statement")
    End Function
End Class
