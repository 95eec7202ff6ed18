''' <summary>
''' Records and reads how a hospital invoice's paid total splits between cash and card, and turns
''' stored values into a payment channel or a display label. ValidateSplit gates PersistSplit, which
''' rounds to three decimals and updates one TblKhedma row inside the caller's transaction.
''' LoadSplit reads the same three columns back into a SettlementSplit, which ClassifyChannel
''' interprets. The split columns may be absent from the schema, so SplitColumnsExist and LoadSplit
''' both check INFORMATION_SCHEMA first; SplitColumnsExist caches positive answers per connection
''' string. The database methods catch exceptions and report them as a returned message, a
''' ReadError, or False.
''' </summary>
Public NotInheritable Class VelratoHospitalSettlement

    Public Enum PaymentChannel
        Unknown = 0
        Cash = 1
        Card = 2
        Mixed = 3
    End Enum

    ''' <summary>
    ''' Result of LoadSplit. SplitKnown is true only when both amount columns held values, ReadError
    ''' is empty unless the read itself failed or found no row, and CardTreeID stays 0 when no card
    ''' account is stored.
    ''' </summary>
    Public Structure SettlementSplit
        Public SplitKnown As Boolean
        Public ReadError As String
        Public CashAmount As Decimal
        Public CardAmount As Decimal
        Public CardTreeID As Long
    End Structure

    ''' <summary>
    ''' Keyed by connection string and guarded by SyncLock. Only True is ever stored, so a database
    ''' lacking the columns is queried again on every call until they are added.
    ''' </summary>
    Private Shared ReadOnly SplitColumnsCache As New Dictionary(Of String, Boolean)(StringComparer.Ordinal)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' When the split is known, only the amounts decide, so a known split of 0 and 0 is Unknown
    ''' even if payMethod is 2. Without a split, only payMethod 2 maps to Card; every other code,
    ''' including 0, is Unknown.
    ''' </summary>
    Public Shared Function ClassifyChannel(payMethod As Integer, split As SettlementSplit) As PaymentChannel
        If split.SplitKnown Then
            If split.CashAmount > 0D AndAlso split.CardAmount > 0D Then Return PaymentChannel.Mixed
            If split.CardAmount > 0D Then Return PaymentChannel.Card
            If split.CashAmount > 0D Then Return PaymentChannel.Cash
            Return PaymentChannel.Unknown
        End If
        If payMethod = 2 Then Return PaymentChannel.Card
        Return PaymentChannel.Unknown
    End Function

    ''' <summary>
    ''' Returns "" on success and a message otherwise. Validation runs before any database work, so
    ''' amounts that fail ValidateSplit never reach the UPDATE.
    ''' </summary>
    Public Shared Function PersistSplit(connection As SqlClient.SqlConnection,
                                        transaction As SqlClient.SqlTransaction,
                                        fatoraID As Long,
                                        cashAmount As Decimal,
                                        cardAmount As Decimal,
                                        cardTreeID As Long,
                                        totalPaid As Decimal) As String
        If connection Is Nothing Then Return "no database connection"
        If fatoraID <= 0 Then Return "invalid invoice number"

        Dim validationError = ValidateSplit(cashAmount, cardAmount, cardTreeID, totalPaid)
        If validationError <> "" Then Return validationError

        ' Uses the same rounding as ValidateSplit, so the stored values are exactly the ones that
        ' passed the sum check; for example, 12.3455 is stored as 12.346.
        Dim cashValue = Math.Round(cashAmount, 3, MidpointRounding.AwayFromZero)
        Dim cardValue = Math.Round(cardAmount, 3, MidpointRounding.AwayFromZero)

        Try
            Using cmd As New SqlClient.SqlCommand(
                "UPDATE TblKhedma SET HospitalCashAmount = @cash, HospitalCardAmount = @card, " &
                "HospitalCardTreeID = @tree WHERE FatoraID = @fatoraID", connection, transaction)
                cmd.Parameters.AddWithValue("@cash", cashValue)
                cmd.Parameters.AddWithValue("@card", cardValue)
                ' A zero or negative tree ID is written as NULL, which ValidateSplit only lets
                ' through when the card amount is zero.
                If cardTreeID > 0 Then
                    cmd.Parameters.AddWithValue("@tree", cardTreeID)
                Else
                    cmd.Parameters.AddWithValue("@tree", DBNull.Value)
                End If
                cmd.Parameters.AddWithValue("@fatoraID", fatoraID)
                ' Any result other than exactly one updated row is reported as a failure. The
                ' statement has already run inside the caller's transaction, so rolling it back is
                ' left to the caller.
                If cmd.ExecuteNonQuery() <> 1 Then
                    Return "invoice row not found: " & fatoraID.ToString(System.Globalization.CultureInfo.InvariantCulture)
                End If
            End Using
        Catch ex As Exception
            Return ex.Message
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Checks signs first, then compares the amounts after rounding all three to three decimals.
    ''' Rounded values differ in steps of 0.001, so the 0.0005 tolerance in effect demands equality
    ''' at three decimals. For example, cash 10.0004 and card 5 against a paid total of 15 round to
    ''' 10.000 + 5.000 = 15.000 and pass, while 10 + 5 against 15.001 differs by 0.001 and fails.
    ''' </summary>
    Public Shared Function ValidateSplit(cashAmount As Decimal, cardAmount As Decimal, cardTreeID As Long,
                                         totalPaid As Decimal) As String
        If cashAmount < 0D Then Return "cash amount cannot be negative"
        If cardAmount < 0D Then Return "card amount cannot be negative"
        If totalPaid < 0D Then Return "paid total cannot be negative"

        Dim cashValue = Math.Round(cashAmount, 3, MidpointRounding.AwayFromZero)
        Dim cardValue = Math.Round(cardAmount, 3, MidpointRounding.AwayFromZero)
        Dim paidValue = Math.Round(totalPaid, 3, MidpointRounding.AwayFromZero)

        If Math.Abs((cashValue + cardValue) - paidValue) > 0.0005D Then
            Return "settlement split (" & cashValue.ToString(System.Globalization.CultureInfo.InvariantCulture) &
                   "+" & cardValue.ToString(System.Globalization.CultureInfo.InvariantCulture) &
                   ") does not match paid total " & paidValue.ToString(System.Globalization.CultureInfo.InvariantCulture)
        End If
        ' A card account is required only when the card portion is nonzero; a cash-only split is
        ' accepted whatever tree ID is passed.
        If cardValue > 0D AndAlso cardTreeID <= 0 Then Return "card amount requires a card account"
        Return ""
    End Function

    ''' <summary>
    ''' A failed query returns False and is not cached. The lock covers only the dictionary, so two
    ''' threads that both miss the cache may each run the query, and both then write the same value.
    ''' </summary>
    Public Shared Function SplitColumnsExist(connection As SqlClient.SqlConnection) As Boolean
        If connection Is Nothing Then Return False
        ' A Nothing connection string maps to the empty key, because a Dictionary cannot take a
        ' Nothing key.
        Dim cacheKey = If(connection.ConnectionString, String.Empty)
        SyncLock SplitColumnsCache
            Dim cached As Boolean
            If SplitColumnsCache.TryGetValue(cacheKey, cached) Then Return cached
        End SyncLock
        Try
            Using cmd As New SqlClient.SqlCommand(
                "SELECT COUNT(*) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblKhedma' " &
                "AND COLUMN_NAME IN ('HospitalCashAmount','HospitalCardAmount','HospitalCardTreeID')", connection)
                Dim exists = Convert.ToInt32(cmd.ExecuteScalar(), System.Globalization.CultureInfo.InvariantCulture) >= 3
                SyncLock SplitColumnsCache
                    If exists Then SplitColumnsCache(cacheKey) = True
                End SyncLock
                Return exists
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Pay method codes 0 and 2 share one label and 1 has another. Nothing, DBNull or any other
    ''' code gives "", and a non-numeric value makes Convert.ToInt32 throw.
    ''' </summary>
    Public Shared Function TransactionTypeName(payMethodValue As Object) As String
        If payMethodValue Is Nothing OrElse IsDBNull(payMethodValue) Then Return ""
        Select Case Convert.ToInt32(payMethodValue, System.Globalization.CultureInfo.InvariantCulture)
            Case 0, 2 : Return "نـقـدي"
            Case 1 : Return "آجــل"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' A non-null amount column switches to amount-based labels, as in ClassifyChannel. Unlike
    ''' ClassifyChannel, zero amounts fall through to the pay method check, so cash 0, card NULL and
    ''' pay method 2 still yield the same label as a positive card amount.
    ''' </summary>
    Public Shared Function ChannelNameFromRow(payMethodValue As Object, cashAmountValue As Object,
                                              cardAmountValue As Object) As String
        Dim hasCash = (cashAmountValue IsNot Nothing AndAlso Not IsDBNull(cashAmountValue))
        Dim hasCard = (cardAmountValue IsNot Nothing AndAlso Not IsDBNull(cardAmountValue))
        If hasCash OrElse hasCard Then
            Dim cashValue As Decimal = If(hasCash, Convert.ToDecimal(cashAmountValue, System.Globalization.CultureInfo.InvariantCulture), 0D)
            Dim cardValue As Decimal = If(hasCard, Convert.ToDecimal(cardAmountValue, System.Globalization.CultureInfo.InvariantCulture), 0D)
            If cashValue > 0D AndAlso cardValue > 0D Then Return "مـخـتـلـط"
            If cardValue > 0D Then Return "بـطـاقـة"
            If cashValue > 0D Then Return "نـقـدي"
        End If
        If payMethodValue IsNot Nothing AndAlso Not IsDBNull(payMethodValue) AndAlso
           Convert.ToInt32(payMethodValue, System.Globalization.CultureInfo.InvariantCulture) = 2 Then
            Return "بـطـاقـة"
        End If
        ' Returned when neither the amounts nor pay method 2 settle the channel.
        Return "غـيـر مـحـدّد"
    End Function

    Public Shared Function LoadSplit(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction,
                                     fatoraID As Long) As SettlementSplit
        Dim empty As New SettlementSplit With {
            .SplitKnown = False, .ReadError = "", .CashAmount = 0D,
            .CardAmount = 0D, .CardTreeID = 0
        }
        ' A non-positive invoice ID is reported with the same message as a missing connection.
        If connection Is Nothing OrElse fatoraID <= 0 Then
            empty.ReadError = "no database connection"
            Return empty
        End If
        Try
            Using cmd As New SqlClient.SqlCommand(
                "SELECT COUNT(*) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'TblKhedma' " &
                "AND COLUMN_NAME IN ('HospitalCashAmount','HospitalCardAmount','HospitalCardTreeID')", connection, transaction)
                ' Missing columns are not treated as an error: the result is an unknown split with
                ' an empty ReadError, so callers fall back to the pay method. The check passes the
                ' caller's transaction because SqlClient rejects commands on a connection with a
                ' pending transaction unless that transaction is attached.
                If Convert.ToInt32(cmd.ExecuteScalar(), System.Globalization.CultureInfo.InvariantCulture) < 3 Then
                    Return empty
                End If
            End Using
            Using cmd As New SqlClient.SqlCommand(
                "SELECT HospitalCashAmount, HospitalCardAmount, HospitalCardTreeID " &
                "FROM TblKhedma WHERE FatoraID = @fatoraID", connection, transaction)
                cmd.Parameters.AddWithValue("@fatoraID", fatoraID)
                Using rd As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    If Not rd.Read() Then
                        empty.ReadError = "invoice row not found: " & fatoraID.ToString(System.Globalization.CultureInfo.InvariantCulture)
                        Return empty
                    End If
                    ' A null in either amount column leaves SplitKnown False without an error. A
                    ' null tree ID alone is allowed and leaves CardTreeID at 0.
                    If rd.IsDBNull(0) OrElse rd.IsDBNull(1) Then Return empty
                    empty.SplitKnown = True
                    empty.CashAmount = Convert.ToDecimal(rd(0), System.Globalization.CultureInfo.InvariantCulture)
                    empty.CardAmount = Convert.ToDecimal(rd(1), System.Globalization.CultureInfo.InvariantCulture)
                    If Not rd.IsDBNull(2) Then empty.CardTreeID = Convert.ToInt64(rd(2), System.Globalization.CultureInfo.InvariantCulture)
                End Using
            End Using
        Catch ex As Exception
            ' Resets every field, because an exception raised after SplitKnown was set could
            ' otherwise return a half-filled split.
            empty.SplitKnown = False
            empty.CashAmount = 0D
            empty.CardAmount = 0D
            empty.CardTreeID = 0
            empty.ReadError = ex.Message
        End Try
        Return empty
    End Function

End Class
