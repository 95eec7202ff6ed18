''' <summary>
''' Builds the two balanced sets of lines that a fiscal year close needs, using only shared methods
''' and no state. BuildClosingLines reverses every non-negligible temporary balance and books the
''' total per target equity account as a counter-line. BuildOpeningBalances sums permanent balances
''' per account and folds each temporary balance into its equity account. Both builders finish by
''' calling EnsureBalanced, which throws unless the non-null amounts net to zero within
''' AmountTolerance. For example, revenue -100 on tree 5, expense 60 on tree 6 and retained tree 9
''' give closing lines (5, 100), (6, -60) and (9, -40).
''' </summary>
Public NotInheritable Class VelratoFiscalYearClosingCalculator
    Private Sub New()
    End Sub

    ''' <summary>
    ''' This single threshold skips tiny inputs, drops tiny equity totals and sets how large an
    ''' imbalance may be before EnsureBalanced throws.
    ''' </summary>
    Public Const AmountTolerance As Decimal = 0.0005D

    Public Shared Function BuildClosingLines(temporaryBalances As IEnumerable(Of VelratoFiscalClosingBalance), retainedEarningsTreeID As Long) As List(Of VelratoFiscalClosingBalance)
        If retainedEarningsTreeID <= 0 Then Throw New ArgumentOutOfRangeException(NameOf(retainedEarningsTreeID))

        Dim result As New List(Of VelratoFiscalClosingBalance)
        Dim retainedAmounts As New Dictionary(Of Long, Decimal)

        For Each balance In temporaryBalances
            If balance Is Nothing OrElse Math.Abs(balance.Amount) <= AmountTolerance Then Continue For

            result.Add(New VelratoFiscalClosingBalance() With {
                .TreeID = balance.TreeID,
                .Amount = -balance.Amount
            })

            ' A TargetEquityTreeID of zero or less sends the balance to the retained earnings
            ' account passed in.
            Dim targetTreeID = If(balance.TargetEquityTreeID > 0, balance.TargetEquityTreeID, retainedEarningsTreeID)
            If Not retainedAmounts.ContainsKey(targetTreeID) Then retainedAmounts(targetTreeID) = 0D
            retainedAmounts(targetTreeID) += balance.Amount
        Next

        For Each pair In retainedAmounts
            ' A dropped total, such as 1.0 and -0.9996 leaving 0.0004, leaves that much imbalance
            ' behind. Several of these residuals together can exceed the tolerance and make
            ' EnsureBalanced throw.
            If Math.Abs(pair.Value) > AmountTolerance Then
                result.Add(New VelratoFiscalClosingBalance() With {
                    .TreeID = pair.Key,
                    .Amount = pair.Value
                })
            End If
        Next

        EnsureBalanced(result)
        Return result
    End Function

    Public Shared Function BuildOpeningBalances(permanentBalances As IEnumerable(Of VelratoFiscalClosingBalance), temporaryBalances As IEnumerable(Of VelratoFiscalClosingBalance), retainedEarningsTreeID As Long) As List(Of VelratoFiscalClosingBalance)
        Dim amounts As New Dictionary(Of Long, Decimal)

        For Each balance In permanentBalances
            If balance Is Nothing Then Continue For
            If Not amounts.ContainsKey(balance.TreeID) Then amounts(balance.TreeID) = 0D
            amounts(balance.TreeID) += balance.Amount
        Next

        For Each balance In temporaryBalances.Where(Function(item) item IsNot Nothing)
            Dim targetTreeID = If(balance.TargetEquityTreeID > 0, balance.TargetEquityTreeID, retainedEarningsTreeID)
            ' A bad retainedEarningsTreeID is only rejected here, when some non-null balance has
            ' no target of its own. Temporary amounts are not filtered by tolerance before they
            ' are summed.
            If targetTreeID <= 0 Then Throw New ArgumentOutOfRangeException(NameOf(retainedEarningsTreeID))
            If Not amounts.ContainsKey(targetTreeID) Then amounts(targetTreeID) = 0D
            amounts(targetTreeID) += balance.Amount
        Next

        ' Near-zero accounts are removed and the rest are sorted by TreeID. BuildClosingLines does
        ' no such sorting.
        Dim result = amounts.Where(Function(pair) Math.Abs(pair.Value) > AmountTolerance).
            Select(Function(pair) New VelratoFiscalClosingBalance() With {.TreeID = pair.Key, .Amount = pair.Value}).
            OrderBy(Function(item) item.TreeID).ToList()
        EnsureBalanced(result)
        Return result
    End Function

    Public Shared Sub EnsureBalanced(lines As IEnumerable(Of VelratoFiscalClosingBalance))
        Dim delta = lines.Where(Function(item) item IsNot Nothing).Sum(Function(item) item.Amount)
        If Math.Abs(delta) > AmountTolerance Then
            Throw New InvalidOperationException("القيد غير متوازن. الفرق " & delta.ToString("n3"))
        End If
    End Sub
End Class

''' <summary>
''' TreeID is the account key that both builders group amounts by.
''' </summary>
Public Class VelratoFiscalClosingBalance
    Public Property TreeID As Long
    Public Property Amount As Decimal
    Public Property TargetEquityTreeID As Long
End Class
