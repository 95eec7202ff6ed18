' Groups account amounts from a data table by group id, so a caller can fetch all account and
' amount pairs of one group at once. The constructor reads every row once and builds the lists.
' Find then looks them up without copying.
Imports System.Globalization

Friend NotInheritable Class SilaFinalAccountsBalanceAccounts

    Private ReadOnly _groups As New Dictionary(Of Long, List(Of KeyValuePair(Of Long, Decimal)))

    Friend Sub New(rows As DataTable)
        For Each currentRow As DataRow In rows.Rows
            ' A row missing a group, account or amount value is skipped, so it never reaches the
            ' conversions below.
            If currentRow.IsNull("GroupId") OrElse currentRow.IsNull("AccountId") OrElse currentRow.IsNull("Amount") Then Continue For

            Dim groupId = Convert.ToInt64(currentRow("GroupId"), CultureInfo.InvariantCulture)
            Dim accountId = Convert.ToInt64(currentRow("AccountId"), CultureInfo.InvariantCulture)
            Dim amount = Convert.ToDecimal(currentRow("Amount"), CultureInfo.InvariantCulture)

            Dim accounts As List(Of KeyValuePair(Of Long, Decimal)) = Nothing
            If Not _groups.TryGetValue(groupId, accounts) Then
                accounts = New List(Of KeyValuePair(Of Long, Decimal))()
                _groups.Add(groupId, accounts)
            End If

            ' A repeated account id in the same group is appended again rather than merged, so one
            ' group can list the same account twice.
            accounts.Add(New KeyValuePair(Of Long, Decimal)(accountId, amount))
        Next
    End Sub

    Friend Function Find(groupId As Long) As IReadOnlyList(Of KeyValuePair(Of Long, Decimal))
        Dim accounts As List(Of KeyValuePair(Of Long, Decimal)) = Nothing
        ' An unknown group gives Nothing, not an empty list, so callers must check for it. A hit
        ' returns the stored list itself.
        If Not _groups.TryGetValue(groupId, accounts) Then Return Nothing

        Return accounts
    End Function

End Class
