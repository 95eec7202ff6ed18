Imports System.Globalization

''' <summary>
''' An account statement read for the web under the reader's own data scope: the request it was
''' read for, its movements and the three aggregate totals (before the period, within it, all
''' time), with the accounts it covered so the capture can be checked again before it is shown.
''' </summary>
Public NotInheritable Class SilaWebNativeStatement
    Public Property Request As SilaScopedAccountBalanceRequest
    Public Property Rows As DataTable
    Public Property Totals As DataSet
    Public Property AccountName As String = ""
    Public Property CurrencyName As String = ""
    Public Property FromDate As Date
    Public Property ToDate As Date
    Public Property ReadUtc As Date
    Public Property AccountIDs As Long()
    Public Property CanSeeHidden As Boolean
    Public Property SelectedCurrency As Long

    ''' <summary>A column of one aggregate (0 before the period, 1 within it, 2 all time); an empty SUM reads as 0.</summary>
    Public Function Amount(totalsIndex As Integer, column As String) As Decimal
        If Totals Is Nothing OrElse totalsIndex < 0 OrElse totalsIndex >= Totals.Tables.Count Then Return 0D
        Dim table = Totals.Tables(totalsIndex)
        If table.Rows.Count = 0 OrElse Not table.Columns.Contains(column) OrElse IsDBNull(table.Rows(0)(column)) Then Return 0D
        Return Convert.ToDecimal(table.Rows(0)(column), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The movements with a running Balance column, starting from the balance before the period.</summary>
    Public Function CatalogRows() As DataTable
        Dim result = Rows.Copy()
        result.Columns.Add("Balance", GetType(Decimal))
        Dim balance = Amount(0, "__Number_TreeMelsavel")
        For Each row As DataRow In result.Rows
            balance += Convert.ToDecimal(row("Debit"), CultureInfo.InvariantCulture) - Convert.ToDecimal(row("Credit"), CultureInfo.InvariantCulture)
            row("Balance") = balance
        Next
        Return result
    End Function

    ''' <summary>One totals row in the statement's currency: opening, period debit and credit, and closing balance.</summary>
    Public Function CatalogTotals() As DataTable
        Dim result As New DataTable("StatementTotals") With {.Locale = CultureInfo.InvariantCulture}
        result.Columns.Add("CurrName", GetType(String))
        result.Columns.Add("Opening", GetType(Decimal))
        result.Columns.Add("Debit", GetType(Decimal))
        result.Columns.Add("Credit", GetType(Decimal))
        result.Columns.Add("Closing", GetType(Decimal))
        Dim opening = Amount(0, "__Number_TreeMelsavel")
        result.Rows.Add(CurrencyName, opening, Amount(1, "__Number_Debit"), Amount(1, "__Number_Credit"), opening + Amount(1, "__Number_TreeMelsavel"))
        Return result
    End Function
End Class
