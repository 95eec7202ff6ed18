' Stores, reads, checks and posts charge lines that belong to one document, identified by a sheet
' id (the DocumentType column) and an esal id, in dbo.TblCurrencyEsalCharge. TableExists caches,
' for each connection string, whether that table exists. Load and the connection-string Save use
' that result, so a database without the table reads as empty and rejects only non-empty saves.
' Both Save overloads replace all of a document's rows with a delete followed by inserts.
' IsForeign, RateOf and BaseAmountOf set the currency conversion that Validate and BuildLegs
' share, and BuildLegs turns the lines into base-currency debit/credit legs that must balance.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Linq

Public NotInheritable Class SilaCurrencyEsalChargeService
    ''' <summary>
    ''' Keyed by the trimmed connection string with ordinal comparison, so strings that differ in
    ''' case or inner spacing get separate entries. Only results of checks that succeeded are
    ''' stored. The lock below guards it because Dictionary is not thread-safe.
    ''' </summary>
    Private Shared ReadOnly _tableExistsCache As New Dictionary(Of String, Boolean)(StringComparer.Ordinal)
    Private Shared ReadOnly _tableExistsLock As New Object()

    Private Sub New()
    End Sub

    Public Shared Function TableExists(connectionString As String) As Boolean
        If String.IsNullOrWhiteSpace(connectionString) Then
            Return False
        End If

        ' The lock is released before the query, so two threads can check the same key at once;
        ' both then store the same answer.
        Dim key As String = connectionString.Trim()
        SyncLock _tableExistsLock
            If _tableExistsCache.ContainsKey(key) Then
                Return _tableExistsCache(key)
            End If
        End SyncLock

        Dim ok As Boolean
        Try
            Using conn As New SqlConnection(key)
                conn.Open()
                ' OBJECT_ID with type 'U' matches only a user table, so the scalar is 1 exactly
                ' when the table exists.
                Using cmd As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.TblCurrencyEsalCharge', N'U') IS NULL THEN 0 ELSE 1 END", conn)
                    ok = Convert.ToInt32(cmd.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
                End Using
            End Using
        Catch
            ' A failed connection or query returns False without caching it, so a later call tries
            ' again.
            Return False
        End Try

        SyncLock _tableExistsLock
            _tableExistsCache(key) = ok
        End SyncLock

        Return ok
    End Function

    ''' <summary>
    ''' Returns an empty list for non-positive ids or a missing table. A read error is passed on to
    ''' the caller.
    ''' </summary>
    Public Shared Function Load(connectionString As String, esalID As Long, sheetID As Long) As List(Of SilaCurrencyEsalChargeLine)
        Dim result As New List(Of SilaCurrencyEsalChargeLine)()

        If esalID <= 0 OrElse sheetID <= 0 Then Return result
        If Not TableExists(connectionString) Then Return result

        Try
            Using conn As New SqlConnection(connectionString)
                conn.Open()
                ' CurrID and CurrSarf come back as 0 when NULL; the name columns come from
                ' subqueries and are NULL when no matching currency or tree row exists. Ordering
                ' by ChargeID after SortOrder keeps rows with equal SortOrder in a stable order.
                Using cmd As New SqlCommand("SELECT c.SortOrder, c.Amount, c.TreeID, c.PayTreeID, c.LoadOnCost, c.Note, ISNULL(c.CurrID, 0) AS CurrID, ISNULL(c.CurrSarf, 0) AS CurrSarf, " +
                                            "(SELECT TOP(1) CurrName FROM dbo.TblCurrency WHERE CurrID = c.CurrID) AS CurrName, " +
                                            "(SELECT TreeNum + N' - ' + TreeName FROM dbo.TblTree WHERE TreeID = c.TreeID) AS TreeName, " +
                                            "(SELECT TreeNum + N' - ' + TreeName FROM dbo.TblTree WHERE TreeID = c.PayTreeID) AS PayTreeName " +
                                            "FROM dbo.TblCurrencyEsalCharge c " +
                                            "WHERE c.DocumentType = @sheet AND c.EsalID = @esal " +
                                            "ORDER BY c.SortOrder, c.ChargeID", conn)
                    cmd.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheetID
                    cmd.Parameters.Add("@esal", SqlDbType.BigInt).Value = esalID
                    cmd.CommandTimeout = 30
                    Using r = cmd.ExecuteReader()
                        While r.Read()
                            ' TreeID NULL maps to 0, the reverse of Save writing NULL for TreeID
                            ' <= 0. Text columns map NULL to an empty string, and CurrName is also
                            ' trimmed.
                            result.Add(New SilaCurrencyEsalChargeLine With {
                                .SortOrder = Convert.ToInt32(r("SortOrder"), CultureInfo.InvariantCulture),
                                .Amount = Convert.ToDecimal(r("Amount"), CultureInfo.InvariantCulture),
                                .TreeID = If(r("TreeID") Is DBNull.Value, 0L, Convert.ToInt64(r("TreeID"), CultureInfo.InvariantCulture)),
                                .PayTreeID = Convert.ToInt64(r("PayTreeID"), CultureInfo.InvariantCulture),
                                .LoadOnCost = Convert.ToInt32(r("LoadOnCost"), CultureInfo.InvariantCulture) <> 0,
                                .Note = If(r("Note") Is DBNull.Value, "", Convert.ToString(r("Note"), CultureInfo.InvariantCulture)),
                                .CurrID = Convert.ToInt64(r("CurrID"), CultureInfo.InvariantCulture),
                                .CurrSarf = Convert.ToDecimal(r("CurrSarf"), CultureInfo.InvariantCulture),
                                .CurrName = If(r("CurrName") Is DBNull.Value, "", Convert.ToString(r("CurrName"), CultureInfo.InvariantCulture).Trim()),
                                .TreeName = If(r("TreeName") Is DBNull.Value, "", Convert.ToString(r("TreeName"), CultureInfo.InvariantCulture)),
                                .PayTreeName = If(r("PayTreeName") Is DBNull.Value, "", Convert.ToString(r("PayTreeName"), CultureInfo.InvariantCulture))
                            })
                        End While
                    End Using
                End Using
            End Using
        Catch
            Throw
        End Try

        Return result
    End Function

    Public Shared Sub Save(connectionString As String, esalID As Long, sheetID As Long, lines As IEnumerable(Of SilaCurrencyEsalChargeLine), userNo As Long)
        ' The input is materialised once so the count check and the insert loop see the same
        ' items. A null input counts as empty, which deletes every existing row for the document.
        Dim items As List(Of SilaCurrencyEsalChargeLine) = If(lines Is Nothing, New List(Of SilaCurrencyEsalChargeLine)(), lines.ToList())
        SilaBranchMode.RequireChargeWrite(esalID, sheetID, items.Count, connectionString)
        ' Ids must be positive, so the parent document must already be saved ("charges are not
        ' saved before the document itself").
        If esalID <= 0 OrElse sheetID <= 0 Then
            Throw New InvalidOperationException("لا تُحفظ العمولات قبل حفظ الإذن نفسه.")
        End If

        ' Without the table an empty save does nothing, while a non-empty one throws and asks for
        ' a database update.
        If Not TableExists(connectionString) Then
            If items.Count <> 0 Then
                Throw New InvalidOperationException("حدّث قاعدة البيانات لاستخدام العمولات.")
            End If
            Return
        End If

        Using conn As New SqlConnection(connectionString)
            conn.Open()
            ' The delete and all inserts share one transaction, so readers never see a
            ' half-replaced set.
            Using tr = conn.BeginTransaction()
                Try
                    ' Saving is a full replace: every old row for this sheet/esal pair goes first,
                    ' and then the given lines are inserted.
                    Using del As New SqlCommand("DELETE FROM dbo.TblCurrencyEsalCharge WHERE DocumentType = @sheet AND EsalID = @esal", conn, tr)
                        del.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheetID
                        del.Parameters.Add("@esal", SqlDbType.BigInt).Value = esalID
                        del.CommandTimeout = 30
                        del.ExecuteNonQuery()
                    End Using

                    ' SortOrder is renumbered 1..n in list order, and each line's own SortOrder is
                    ' ignored. For three lines the values are 1, 2 and 3.
                    Dim nextOrder As Integer = 0
                    ' One timestamp serves every row and is split into separate date and time
                    ' columns.
                    Dim saveMoment As Date = Date.Now
                    For Each line In items
                        nextOrder += 1
                        Using ins As New SqlCommand("INSERT INTO dbo.TblCurrencyEsalCharge (EsalID, DocumentType, SortOrder, Amount, TreeID, PayTreeID, LoadOnCost, Note, CurrID, CurrSarf, SaveUser, SaveDate, SaveTime) VALUES (@esal, @sheet, @order, @amount, @tree, @pay, @load, @note, @curr, @rate, @user, @date, @time)", conn, tr)
                            ' CurrID <= 0 is written as NULL. CInt throws OverflowException for
                            ' values outside Int32, which rolls the whole save back.
                            ins.Parameters.Add("@curr", SqlDbType.Int).Value = If(line.CurrID > 0, CType(CInt(line.CurrID), Object), DBNull.Value)
                            With ins.Parameters.Add("@rate", SqlDbType.Decimal)
                                .Precision = 18
                                .Scale = 4
                                ' A rate is stored only with a currency and a positive rate,
                                ' rounded to 4 places away from zero: 3.67255 becomes 3.6726.
                                .Value = If(line.CurrID > 0 AndAlso line.CurrSarf > 0D, Decimal.Round(line.CurrSarf, 4, MidpointRounding.AwayFromZero), CType(DBNull.Value, Object))
                            End With
                            ins.Parameters.Add("@esal", SqlDbType.BigInt).Value = esalID
                            ins.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheetID
                            ins.Parameters.Add("@order", SqlDbType.Int).Value = nextOrder
                            ' The signed amount is kept, because the sign gives the direction
                            ' (negative out, positive in).
                            ins.Parameters.Add("@amount", SqlDbType.Decimal).Value = line.Amount
                            ins.Parameters.Add("@tree", SqlDbType.BigInt).Value = If(line.TreeID > 0, CType(line.TreeID, Object), CType(DBNull.Value, Object))
                            ins.Parameters.Add("@pay", SqlDbType.BigInt).Value = line.PayTreeID
                            ins.Parameters.Add("@load", SqlDbType.Bit).Value = line.LoadOnCost
                            ' Notes are trimmed, and a blank or whitespace-only note becomes NULL.
                            ins.Parameters.Add("@note", SqlDbType.NVarChar, 500).Value = If(Not String.IsNullOrWhiteSpace(line.Note), CType(line.Note.Trim(), Object), CType(DBNull.Value, Object))
                            ins.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
                            ins.Parameters.Add("@date", SqlDbType.[Date]).Value = saveMoment.Date
                            ins.Parameters.Add("@time", SqlDbType.Time).Value = saveMoment.TimeOfDay
                            ins.CommandTimeout = 30
                            ins.ExecuteNonQuery()
                        End Using
                    Next

                    tr.Commit()
                Catch
                    ' The rollback is wrapped so that an error during rollback cannot hide the
                    ' first exception, which Throw then rethrows.
                    Try
                        tr.Rollback()
                    Catch
                    End Try
                    Throw
                End Try
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Runs on the caller's open connection and transaction and never commits or rolls back; the
    ''' caller decides the outcome. It performs the same replace as the other overload.
    ''' </summary>
    Public Shared Sub Save(connection As SqlConnection, transaction As SqlTransaction, esalID As Long, sheetID As Long, lines As IEnumerable(Of SilaCurrencyEsalChargeLine), userNo As Long)
        If esalID <= 0 OrElse sheetID <= 0 Then
            Throw New InvalidOperationException("لا تُحفظ العمولات قبل حفظ الإذن نفسه.")
        End If
        Dim items As List(Of SilaCurrencyEsalChargeLine) = If(lines Is Nothing, New List(Of SilaCurrencyEsalChargeLine)(), lines.ToList())

        Dim hasTable As Boolean
        ' The table check runs on every call, inside the caller's transaction, and skips the
        ' shared cache.
        Using tableCheck As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.TblCurrencyEsalCharge', N'U') IS NULL THEN 0 ELSE 1 END", connection, transaction)
            hasTable = Convert.ToInt32(tableCheck.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
        End Using
        If Not hasTable Then
            If items.Count <> 0 Then
                Throw New InvalidOperationException("حدّث قاعدة البيانات لاستخدام العمولات.")
            End If
            Return
        End If

        Using del As New SqlCommand("DELETE FROM dbo.TblCurrencyEsalCharge WHERE DocumentType = @sheet AND EsalID = @esal", connection, transaction)
            del.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheetID
            del.Parameters.Add("@esal", SqlDbType.BigInt).Value = esalID
            del.CommandTimeout = 30
            del.ExecuteNonQuery()
        End Using

        Dim nextOrder As Integer = 0
        Dim saveMoment As Date = Date.Now
        For Each line In items
            nextOrder += 1
            Using ins As New SqlCommand("INSERT INTO dbo.TblCurrencyEsalCharge (EsalID, DocumentType, SortOrder, Amount, TreeID, PayTreeID, LoadOnCost, Note, CurrID, CurrSarf, SaveUser, SaveDate, SaveTime) VALUES (@esal, @sheet, @order, @amount, @tree, @pay, @load, @note, @curr, @rate, @user, @date, @time)", connection, transaction)
                ins.Parameters.Add("@curr", SqlDbType.Int).Value = If(line.CurrID > 0, CType(CInt(line.CurrID), Object), DBNull.Value)
                With ins.Parameters.Add("@rate", SqlDbType.Decimal)
                    .Precision = 18
                    .Scale = 4
                    .Value = If(line.CurrID > 0 AndAlso line.CurrSarf > 0D, Decimal.Round(line.CurrSarf, 4, MidpointRounding.AwayFromZero), CType(DBNull.Value, Object))
                End With
                ins.Parameters.Add("@esal", SqlDbType.BigInt).Value = esalID
                ins.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheetID
                ins.Parameters.Add("@order", SqlDbType.Int).Value = nextOrder
                ins.Parameters.Add("@amount", SqlDbType.Decimal).Value = line.Amount
                ins.Parameters.Add("@tree", SqlDbType.BigInt).Value = If(line.TreeID > 0, CType(line.TreeID, Object), CType(DBNull.Value, Object))
                ins.Parameters.Add("@pay", SqlDbType.BigInt).Value = line.PayTreeID
                ins.Parameters.Add("@load", SqlDbType.Bit).Value = line.LoadOnCost
                ins.Parameters.Add("@note", SqlDbType.NVarChar, 500).Value = If(Not String.IsNullOrWhiteSpace(line.Note), CType(line.Note.Trim(), Object), CType(DBNull.Value, Object))
                ins.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
                ins.Parameters.Add("@date", SqlDbType.[Date]).Value = saveMoment.Date
                ins.Parameters.Add("@time", SqlDbType.Time).Value = saveMoment.TimeOfDay
                ins.CommandTimeout = 30
                ins.ExecuteNonQuery()
            End Using
        Next
    End Sub

    ''' <summary>
    ''' A line is foreign when it has a currency that differs from the base one. With the default
    ''' baseCurrId of 0, any positive CurrID counts as foreign.
    ''' </summary>
    Public Shared Function IsForeign(line As SilaCurrencyEsalChargeLine, baseCurrId As Long) As Boolean
        Return line IsNot Nothing AndAlso line.CurrID > 0 AndAlso line.CurrID <> baseCurrId
    End Function

    ''' <summary>
    ''' Non-foreign lines use rate 1. Foreign lines use their stored rate rounded to 4 places, which
    ''' can be zero or negative unless Validate has rejected the line.
    ''' </summary>
    Public Shared Function RateOf(line As SilaCurrencyEsalChargeLine, baseCurrId As Long) As Decimal
        If Not IsForeign(line, baseCurrId) Then Return 1D
        Return Decimal.Round(line.CurrSarf, 4, MidpointRounding.AwayFromZero)
    End Function

    Public Shared Function BaseAmountOf(line As SilaCurrencyEsalChargeLine, baseCurrId As Long) As Decimal
        If line Is Nothing Then Return 0D
        ' The sign is dropped, and callers take the direction from line.Amount. For example,
        ' 12.345 at rate 3.6726 gives 45.338247, which rounds to 45.338.
        Return Decimal.Round(Math.Abs(line.Amount) * RateOf(line, baseCurrId), 3, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Returns the distinct foreign currency ids in the order they are first seen.
    ''' </summary>
    Public Shared Function ForeignCurrencyIds(lines As IEnumerable(Of SilaCurrencyEsalChargeLine), baseCurrId As Long) As List(Of Long)
        Dim result As New List(Of Long)()
        If lines Is Nothing Then Return result
        For Each line In lines
            If IsForeign(line, baseCurrId) AndAlso Not result.Contains(line.CurrID) Then
                result.Add(line.CurrID)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Returns the first problem as a message with a 1-based line position, or an empty string when
    ''' all lines pass. Null entries are skipped but still counted, so positions match the caller's
    ''' list.
    ''' </summary>
    Public Shared Function Validate(lines As IEnumerable(Of SilaCurrencyEsalChargeLine), isBuy As Boolean, Optional baseCurrId As Long = 0) As String
        If lines Is Nothing Then Return ""
        Dim position As Integer = 0
        For Each line In lines
            position += 1
            If line Is Nothing Then Continue For
            If line.Amount = 0D Then Return "السطر " & position.ToString(CultureInfo.InvariantCulture) & ": اكتب مبلغ العمولة أو المصروف؛ السالب خروج والموجب دخول."
            If IsForeign(line, baseCurrId) AndAlso line.CurrSarf <= 0D Then Return "السطر " & position.ToString(CultureInfo.InvariantCulture) & ": اكتب سعر صرف عملة السطر."
            ' A small amount can round to zero in base currency: 0.0004 at rate 1 gives 0.000.
            If BaseAmountOf(line, baseCurrId) = 0D Then Return "السطر " & position.ToString(CultureInfo.InvariantCulture) & ": مقابل المبلغ بعملة الشركة صفر؛ راجع المبلغ أو سعر الصرف."
            ' Load-on-cost is allowed only on a buy document.
            If line.LoadOnCost AndAlso Not isBuy Then Return "تحميل التكلفة متاح في إذن الشراء فقط؛ راجع السطر " & position.ToString(CultureInfo.InvariantCulture) & "."
            If line.PayTreeID <= 0 Then Return "السطر " & position.ToString(CultureInfo.InvariantCulture) & ": اختر حساب «يُدفع من / يُقبض في»."
            ' A load-on-cost line needs no account of its own, because BuildLegs posts only its
            ' pay account.
            If Not line.LoadOnCost AndAlso line.TreeID <= 0 Then Return "السطر " & position.ToString(CultureInfo.InvariantCulture) & ": اختر اسم الحساب أو فعّل «تحميل على تكلفة العملة»."
            ' An account equal to its pay account would debit and credit the same account.
            If line.TreeID > 0 AndAlso line.TreeID = line.PayTreeID Then Return "السطر " & position.ToString(CultureInfo.InvariantCulture) & ": لا يمكن أن يكون حساب السطر وحساب الدفع حسابًا واحدًا."
        Next
        Return ""
    End Function

    Public Shared Function BuildLegs(lines As IEnumerable(Of SilaCurrencyEsalChargeLine), isBuy As Boolean, Optional baseCurrId As Long = 0) As SilaCurrencyEsalChargeLegs
        Dim builtLegs As New SilaCurrencyEsalChargeLegs()

        If lines IsNot Nothing Then
            Dim position As Integer = 0
            For Each line In lines
                position += 1
                ' Position still advances for skipped entries, so default notes use the same
                ' numbering as Validate.
                If line Is Nothing OrElse line.Amount = 0D Then Continue For

                Dim baseAmount As Decimal = BaseAmountOf(line, baseCurrId)
                ' The line's absolute amount in its own currency, placed on the currency side that
                ' matches the leg's base side.
                Dim currDebit As Decimal = Math.Abs(line.Amount)
                Dim foreign As Boolean = IsForeign(line, baseCurrId)
                ' Non-foreign legs record currency 0 and rate 1 (from RateOf).
                Dim cId As Long = If(foreign, line.CurrID, 0L)
                Dim cRate As Decimal = RateOf(line, baseCurrId)
                ' Blank notes get a default text meaning "charge/expense of currency document
                ' number N".
                Dim cNote As String = If(String.IsNullOrWhiteSpace(line.Note), "عمولة/مصروف إذن عملة رقم " & position.ToString(CultureInfo.InvariantCulture), line.Note.Trim())

                ' Each factory builds one leg on the given account, with the base amount on one
                ' side and the original-currency amount on the matching currency side.
                Dim addDebit = Function(treeId As Long) New SilaCurrencyEsalChargeLeg() With {.TreeID = treeId, .Debit = baseAmount, .Credit = 0D, .Note = cNote, .CurrID = cId, .CurrSarf = cRate, .CurrDebit = currDebit, .CurrCredit = 0D}
                Dim addCredit = Function(treeId As Long) New SilaCurrencyEsalChargeLeg() With {.TreeID = treeId, .Debit = 0D, .Credit = baseAmount, .Note = cNote, .CurrID = cId, .CurrSarf = cRate, .CurrDebit = 0D, .CurrCredit = currDebit}

                ' On a buy, a load-on-cost line posts only its pay account, and the other side
                ' goes into LoadedAdjustment. Amount -100 (base 100) credits the pay account 100
                ' and adds 100 to the adjustment. Load-on-cost lines on a non-buy take the two-leg
                ' branch below.
                If line.LoadOnCost AndAlso isBuy Then
                    If line.Amount < 0D Then
                        builtLegs.LoadedAdjustment += baseAmount
                        builtLegs.Legs.Add(addCredit(line.PayTreeID))
                    Else
                        builtLegs.Legs.Add(addDebit(line.PayTreeID))
                        builtLegs.LoadedAdjustment -= baseAmount
                    End If
                Else
                    ' A negative (outgoing) amount debits the line's account and credits the pay
                    ' account, and a positive amount does the reverse.
                    If line.Amount < 0D Then
                        builtLegs.Legs.Add(addDebit(line.TreeID))
                        builtLegs.Legs.Add(addCredit(line.PayTreeID))
                    Else
                        builtLegs.Legs.Add(addDebit(line.PayTreeID))
                        builtLegs.Legs.Add(addCredit(line.TreeID))
                    End If
                End If
            Next
        End If

        Dim debitTotal As Decimal = 0D
        Dim creditTotal As Decimal = 0D
        For Each leg In builtLegs.Legs
            debitTotal += leg.Debit
            creditTotal += leg.Credit
        Next

        ' A positive adjustment counts as an extra debit and a negative one as an extra credit. In
        ' the -100 example, debits 0+100 equal credits 100+0.
        Dim totalDebits As Decimal = debitTotal + Math.Max(builtLegs.LoadedAdjustment, 0D)
        Dim totalCredits As Decimal = creditTotal + Math.Max(-builtLegs.LoadedAdjustment, 0D)
        ' Throws with the message "charge and expense entries are unbalanced".
        If totalDebits <> totalCredits Then
            Throw New InvalidOperationException("قيود العمولات والمصاريف غير متوازنة.")
        End If

        Return builtLegs
    End Function

End Class
