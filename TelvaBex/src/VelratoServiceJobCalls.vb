''' <summary>
''' Dispatch calls that let the client decide whether the work
''' is queued to the live WinService or executed locally.
''' </summary>
Public NotInheritable Class VelratoServiceJobCalls
    ''' <summary>
    ''' Private constructor, so the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Runs a stock balance rebuild through VelratoServiceJobClient.RunAsync and blocks until it
    ''' finishes. It returns the affected row count, or throws InvalidOperationException when the
    ''' job, on the service or locally, reports failure.
    ''' </summary>
    Public Shared Function RebuildStockBalances(connectionString As String, Optional itemID As Long = 0,
                                                Optional fromDate As Date? = Nothing,
                                                Optional toDate As Date? = Nothing) As Integer
        ' Either bound alone makes the rebuild partial, and a missing bound is written as "-" by
        ' the helpers below.
        Dim isPartial As Boolean = fromDate IsNot Nothing OrElse toDate IsNot Nothing
        Dim kind As String = If(itemID > 0, "stock.rebuild.item", "stock.rebuild.all")
        ' An item ID takes precedence over the date range in the scope key, so itemID 42 gives
        ' "item:42" even when dates are passed. A range with only a start gives
        ' "range:<yyyyMMdd>--". A full unscoped rebuild gives an empty key.
        Dim scopeKey As String = If(itemID > 0, "item:" & itemID.ToString(Globalization.CultureInfo.InvariantCulture),
                                   If(isPartial, "range:" & ScopeDate(fromDate) & "-" & ScopeDate(toDate), ""))
        ' The payload is Nothing for a full-period rebuild. When dates are given it carries them
        ' in dashed form, even for a single-item rebuild.
        Dim payload As String = If(isPartial, "from=" & PayloadDate(fromDate) & ";to=" & PayloadDate(toDate), Nothing)

        ' Val reads only the leading numeric part of User's text form, so a non-numeric value
        ' becomes 0.
        Dim userLong As Long = CLng(Val(Convert.ToString(User)))
        ' The lambda runs only if RunAsync chooses local execution. GetAwaiter().GetResult() holds
        ' the calling thread until either path completes.
        Dim result = VelratoServiceJobClient.RunAsync(connectionString, kind, scopeKey, payload, userLong,
            Function()
                Dim rows As Integer = VelratoInventoryBalanceMaintenance.Refresh(connectionString, itemID, fromDate, toDate, Nothing)
                Return New SilaServiceJobOutcome() With {
                    .Success = True,
                    .ResultCode = 0,
                    .ResultText = "أعيد ترصيد " & rows.ToString(Globalization.CultureInfo.InvariantCulture) & " صنفًا",
                    .RowsAffected = rows
                }
            End Function).GetAwaiter().GetResult()

        ' A missing outcome and an unsuccessful one are treated alike; only the second supplies
        ' its own message.
        If result.Outcome Is Nothing OrElse Not result.Outcome.Success Then
            Throw New InvalidOperationException(If(result.Outcome Is Nothing,
                                                  "تعذر تحديث الأرصدة.",
                                                  result.Outcome.ResultText))
        End If

        ' RowsAffected can be empty on a service-run job, in which case 0 is returned.
        Return If(result.Outcome.RowsAffected, 0)
    End Function

    ''' <summary>
    ''' Compact date form for scope keys, for example yyyyMMdd, with "-" for a missing bound.
    ''' </summary>
    Private Shared Function ScopeDate(value As Date?) As String
        If value Is Nothing Then Return "-"
        Return value.Value.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Dashed date form for the payload, with the same "-" for a missing bound.
    ''' </summary>
    Private Shared Function PayloadDate(value As Date?) As String
        If value Is Nothing Then Return "-"
        Return value.Value.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
    End Function
End Class
