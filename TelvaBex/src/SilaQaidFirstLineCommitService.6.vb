' Builds and checks journal lines for foreign-currency revaluation and for opening balances
' against the TblQaid ledger. Revaluation reads grouped foreign balances under update locks and
' turns each nonzero gap between the rate-converted foreign balance and the recorded base balance
' into a balanced pair of draft lines. After saving, it compares the stored header, rows and
' number row against witnesses taken earlier. Opening entries first capture settings, accounts,
' currencies, stock and, in currency mode, per-currency balances into a DataSet, then build the
' draft lines from that snapshot without further reads. CoerceCurrencyProfileStorage runs a
' draft's amounts through the server's own column types so the in-memory values match what the
' columns store.
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Linq

Partial Friend NotInheritable Class SilaQaidFirstLineCommitService

    ''' <summary>
    ''' Sums each foreign-currency position per account, currency and cost center, with a null cost
    ''' center grouped as 0. Each group gets a foreign net Currma−Currda and a base net ma−da, which
    ''' BuildRevaluationLines compares. Waiting and deleted lines are left out, and only accounts
    ''' whose TreeType equals the literal in the filter are read. UPDLOCK,HOLDLOCK keep the rows
    ''' locked until the caller's transaction ends, so the balances cannot move between this read
    ''' and posting.
    ''' </summary>
    Private Shared Function ReadRevaluationBalances(
            connection As SqlConnection,
            transaction As SqlTransaction,
            baseCurrency As Long) As DataTable
        Using command As New SqlCommand(
            "SELECT q.TreeID,q.CurrID,ISNULL(q.TreeCostID,0) AS TreeCostID," &
            "SUM(q.Currma-q.Currda) AS ForeignBalance,SUM(q.ma-q.da) AS BaseBalance " &
            "FROM dbo.TblQaid q WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblTree t WITH(HOLDLOCK) " &
            "ON q.TreeID=t.TreeID " &
            "WHERE ISNULL(q.TreeID,0)<>0 AND ISNULL(q.CurrID,0)<>0 AND q.CurrID<>@base " &
            "AND q.DocumentWait<>1 AND q.Del<>1 AND t.TreeType=N'ميزانية' " &
            "GROUP BY q.TreeID,q.CurrID,ISNULL(q.TreeCostID,0) " &
            "ORDER BY q.CurrID,q.TreeID,ISNULL(q.TreeCostID,0)",
            connection, transaction)
            ' Lines in the base currency are excluded, so only foreign positions are revalued.
            command.Parameters.Add("@base", SqlDbType.BigInt).Value = baseCurrency
            Dim result As New DataTable()
            Using reader = command.ExecuteReader()
                result.Load(reader)
            End Using
            Return result
        End Using
    End Function

    ''' <summary>
    ''' Returns the individual ledger lines behind those balances. The header's SaveUser,
    ''' DocumentType and DocumentID are added under double-underscore aliases so they cannot clash
    ''' with TblQaid columns. The left join keeps lines that have no header; those three columns are
    ''' then DBNull. branchFilter is pasted verbatim between the exclusion and ORDER BY, so it must
    ''' be empty or a complete condition starting with AND.
    ''' </summary>
    Private Shared Function ReadRevaluationSources(
            connection As SqlConnection,
            transaction As SqlTransaction,
            baseCurrency As Long,
            excludedQaid As Long,
            Optional branchFilter As String = "") As DataTable
        Using command As New SqlCommand(
            "SELECT q.*,n.SaveUser AS __RevaluationOwner,n.DocumentType AS __RevaluationSheet," &
            "n.DocumentID AS __RevaluationDocument " &
            "FROM dbo.TblQaid q WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblTree t WITH(HOLDLOCK) " &
            "ON q.TreeID=t.TreeID LEFT JOIN dbo.TblQaidNo n WITH(HOLDLOCK) ON n.QaidID=q.QaidID " &
            "WHERE ISNULL(q.TreeID,0)<>0 AND ISNULL(q.CurrID,0)<>0 AND q.CurrID<>@base " &
            "AND q.DocumentWait<>1 AND q.Del<>1 AND t.TreeType=N'ميزانية' " &
            "AND q.QaidID<>@exclude " & branchFilter & " ORDER BY q.IDNumber",
            connection, transaction)
            command.Parameters.Add("@base", SqlDbType.BigInt).Value = baseCurrency
            command.Parameters.Add("@exclude", SqlDbType.BigInt).Value = excludedQaid
            Dim result As New DataTable()
            Using reader = command.ExecuteReader()
                result.Load(reader)
            End Using
            Return result
        End Using
    End Function

    ''' <summary>
    ''' For each group, variance = foreign balance × rate − base balance, rounded to 3 places.
    ''' Example: foreign 100 at rate 3.75 against base 370 gives 5.000, so the account line gets ma
    ''' 5 and the profit account gets da 5. A base of 380 gives −5.000, which puts da 5 on the
    ''' account and ma 5 on the loss account. Each pair nets to zero on ma−da.
    ''' </summary>
    Private Shared Function BuildRevaluationLines(
            balances As DataTable,
            rates As IDictionary(Of Long, Decimal),
            baseCurrency As Long,
            lossAccount As Long,
            profitAccount As Long) As List(Of VelratoQaidLineDraft)
        Dim result As New List(Of VelratoQaidLineDraft)()
        For Each row As DataRow In balances.Rows
            Dim currency As Long = Convert.ToInt64(row("CurrID"))
            Dim rate As Decimal
            ' A missing or non-positive rate for any currency abandons the whole batch with
            ' Nothing instead of a partial list. Callers must therefore tell Nothing apart from an
            ' empty list.
            If Not rates.TryGetValue(currency, rate) OrElse rate <= 0D Then Return Nothing
            Dim foreignBalance = If(row.IsNull("ForeignBalance"), 0D, Convert.ToDecimal(row("ForeignBalance")))
            Dim baseBalance = If(row.IsNull("BaseBalance"), 0D, Convert.ToDecimal(row("BaseBalance")))
            Dim variance = Math.Round(foreignBalance * rate - baseBalance, 3)
            ' A variance that rounds to zero emits no lines; if every position rounds to zero the
            ' result is an empty list.
            If variance = 0D Then Continue For
            Dim amount = Math.Abs(variance)
            Dim costCenter = Convert.ToInt64(row("TreeCostID"))
            Dim note = "قيد تسوية تقييم أرصدة العملات الأجنبية"
            ' Currma and Currda stay 0 so the foreign balance is untouched and only the base
            ' amount moves; CurrSarf records the rate that produced the variance.
            result.Add(New VelratoQaidLineDraft With {
                .TreeID = Convert.ToInt64(row("TreeID")),
                .TreeCostID = costCenter,
                .CurrID = currency,
                .CurrSarf = rate,
                .Currma = 0D,
                .Currda = 0D,
                .ma = If(variance > 0D, amount, 0D),
                .da = If(variance < 0D, amount, 0D),
                .Note = note
            })
            ' The counter line is in base currency at rate 1, so its foreign and base amounts are
            ' equal and sit on the side opposite the account line.
            result.Add(New VelratoQaidLineDraft With {
                .TreeID = If(variance > 0D, profitAccount, lossAccount),
                .TreeCostID = costCenter,
                .CurrID = baseCurrency,
                .CurrSarf = 1D,
                .Currma = If(variance < 0D, amount, 0D),
                .Currda = If(variance > 0D, amount, 0D),
                .ma = If(variance < 0D, amount, 0D),
                .da = If(variance > 0D, amount, 0D),
                .Note = note
            })
        Next
        Return result
    End Function

    ''' <summary>
    ''' Confirms after posting that the stored entry is the one that was written, returning False on
    ''' any difference rather than throwing. It requires one header and the witness's row count,
    ''' unchanged non-excluded columns, and EditUser equal to actor. Del and DocumentWait must be 0
    ''' on the header and every row, ma−da must sum to zero, and the number-table row must match its
    ''' witness.
    ''' </summary>
    Private Shared Function RevaluationPostedMatches(
            connection As SqlConnection,
            transaction As SqlTransaction,
            saved As SilaQaidBatchCommitResult,
            actor As Long) As Boolean
        Dim header = SilaQaidDocumentCommandService.ReadManualHeader(connection, transaction, saved.QaidID)
        Dim rows = ReadBatchRows(connection, transaction, saved.QaidID, 0L)
        If header.Rows.Count <> 1 OrElse rows.Rows.Count <> saved.RowsWitness.Rows.Count Then Return False
        ' Computed and rowversion columns are changed by the server, so they are left out of the
        ' comparison. So are the lifecycle columns that posting is expected to change (posting
        ' also fills an empty LineDate from the header's date).
        Dim headerColumns = RevaluationGeneratedColumns(connection, transaction, "TblQaidNo")
        headerColumns.UnionWith(New String() {
            "Del", "DocumentWait", "EditUser", "EditDate", "EditTime",
            "DeleteUser", "DeleteDate", "DeleteTime"})
        Dim rowColumns = RevaluationGeneratedColumns(connection, transaction, "TblQaid")
        rowColumns.UnionWith(New String() {"Del", "DocumentWait", "LineDate"})
        ' The single header row is compared by position; rows are paired by IDNumber, so a
        ' different read order does not fail the check.
        If Not RevaluationLifecycleTable(saved.HeaderWitness, header, headerColumns, Nothing) OrElse
           Not RevaluationLifecycleTable(saved.RowsWitness, rows, rowColumns, "IDNumber") OrElse
           Convert.ToInt64(header.Rows(0)("EditUser")) <> actor OrElse
           Convert.ToInt32(header.Rows(0)("DocumentWait")) <> 0 OrElse
           Convert.ToInt32(header.Rows(0)("Del")) <> 0 Then Return False
        ' The sum must be exactly zero, with no rounding tolerance.
        Dim balance As Decimal = 0D
        For Each row As DataRow In rows.Rows
            If Convert.ToInt32(row("DocumentWait")) <> 0 OrElse
               Convert.ToInt32(row("Del")) <> 0 Then Return False
            balance += Convert.ToDecimal(row("ma")) - Convert.ToDecimal(row("da"))
        Next
        Return balance = 0D AndAlso SameNativeCopyTable(
            saved.NumberRowWitness, ReadNativeNumberRow(
                connection, transaction, saved.NumberTableName, saved.QaidMalyID))
    End Function

    ''' <summary>
    ''' Collects columns the server writes itself: computed columns and system_type_id 189, the
    ''' timestamp/rowversion type. OBJECT_ID gives NULL for an unknown name, which yields an empty
    ''' set.
    ''' </summary>
    Private Shared Function RevaluationGeneratedColumns(
            connection As SqlConnection,
            transaction As SqlTransaction,
            tableName As String) As HashSet(Of String)
        Dim result As New HashSet(Of String)(StringComparer.Ordinal)
        Using command As New SqlCommand(
            "SELECT name FROM sys.columns WHERE object_id=OBJECT_ID(@table) " &
            "AND (is_computed=1 OR system_type_id=189)", connection, transaction)
            ' The dbo schema is prefixed here, so callers pass bare table names.
            command.Parameters.Add("@table", SqlDbType.NVarChar, 256).Value = "dbo." & tableName
            Using reader = command.ExecuteReader()
                While reader.Read()
                    result.Add(reader.GetString(0))
                End While
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Compares two snapshots cell by cell, skipping columns in allowed. Row and column counts must
    ''' match, and every before column must exist in after. With key Nothing, rows pair by position;
    ''' otherwise each before row is found in after by the Long value of key, and a duplicate key in
    ''' after fails. StructuralEqualityComparer compares arrays such as binary values by content,
    ''' and two DBNull cells compare equal.
    ''' </summary>
    Private Shared Function RevaluationLifecycleTable(
            before As DataTable,
            after As DataTable,
            allowed As HashSet(Of String),
            key As String) As Boolean
        If before Is Nothing OrElse after Is Nothing OrElse
           before.Rows.Count <> after.Rows.Count OrElse
           before.Columns.Count <> after.Columns.Count Then Return False
        Dim afterRows As New Dictionary(Of Long, DataRow)()
        If key IsNot Nothing Then
            For Each row As DataRow In after.Rows
                Dim identity As Long = Convert.ToInt64(row(key))
                If afterRows.ContainsKey(identity) Then Return False
                afterRows.Add(identity, row)
            Next
        End If
        For rowIndex As Integer = 0 To before.Rows.Count - 1
            ' Positional pairing is the default; when key is given, TryGetValue replaces it with
            ' the row that has the matching key.
            Dim afterRow = after.Rows(rowIndex)
            If key IsNot Nothing AndAlso
               Not afterRows.TryGetValue(Convert.ToInt64(before.Rows(rowIndex)(key)), afterRow) Then Return False
            For Each column As DataColumn In before.Columns
                If Not after.Columns.Contains(column.ColumnName) Then Return False
                If Not allowed.Contains(column.ColumnName) AndAlso
                   Not StructuralComparisons.StructuralEqualityComparer.Equals(before.Rows(rowIndex)(column), afterRow(column.ColumnName)) Then Return False
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' Accepts only money, smallmoney, or decimal/numeric with precision 1–28 and scale 0–8 not
    ''' above precision. Anything else, or a count other than five columns, returns False before any
    ''' field of line changes. The precision limit keeps converted values within Decimal's range.
    ''' </summary>
    Private Shared Function CoerceCurrencyProfileStorage(
            connection As SqlConnection,
            transaction As SqlTransaction,
            line As VelratoQaidLineDraft) As Boolean
        Dim definitions As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Using command As New SqlCommand(
            "SELECT c.name,TYPE_NAME(c.system_type_id) AS StorageType," &
            "c.precision,c.scale FROM sys.columns c " &
            "WHERE c.object_id=OBJECT_ID(N'dbo.TblQaid') AND c.name IN(N'ma',N'da',N'Currma',N'Currda',N'CurrSarf')",
            connection, transaction)
            Using reader = command.ExecuteReader()
                While reader.Read()
                    Dim columnName = Convert.ToString(reader("name"))
                    Dim storageType = Convert.ToString(reader("StorageType")).ToLowerInvariant()
                    Dim precision = Convert.ToInt32(reader("precision"))
                    Dim scale = Convert.ToInt32(reader("scale"))
                    If storageType = "money" OrElse storageType = "smallmoney" Then
                        definitions.Add(columnName, storageType)
                    ElseIf storageType = "decimal" OrElse storageType = "numeric" Then
                        If precision < 1 OrElse precision > 28 OrElse scale < 0 OrElse
                           scale > 8 OrElse scale > precision Then Return False
                        definitions.Add(columnName,
                                        storageType & "(" & precision.ToString(CultureInfo.InvariantCulture) &
                                        "," & scale.ToString(CultureInfo.InvariantCulture) & ")")
                    Else
                        Return False
                    End If
                End While
            End Using
        End Using
        If definitions.Count <> 5 Then Return False
        For Each columnName In New String() {"ma", "da", "Currma", "Currda", "CurrSarf"}
            Dim value As Decimal
            Select Case columnName
                Case "ma" : value = line.ma
                Case "da" : value = line.da
                Case "Currma" : value = line.Currma
                Case "Currda" : value = line.Currda
                Case Else : value = line.CurrSarf
            End Select
            ' Each value goes through CONVERT to the column's exact type and back, so the draft
            ' holds the server's rounding: 5.0005 into decimal(18,3) becomes 5.001. The type text
            ' comes from the catalog, not from callers. A value too large for the column makes the
            ' server raise an error. Because fields are written back one at a time, an error
            ' partway leaves the earlier fields already converted.
            Using command As New SqlCommand("SELECT CONVERT(" & definitions(columnName) & ",@value)",
                                            connection, transaction)
                command.Parameters.AddWithValue("@value", value)
                value = Convert.ToDecimal(command.ExecuteScalar())
            End Using
            Select Case columnName
                Case "ma" : line.ma = value
                Case "da" : line.da = value
                Case "Currma" : line.Currma = value
                Case "Currda" : line.Currda = value
                Case Else : line.CurrSarf = value
            End Select
        Next
        Return True
    End Function

    ''' <summary>
    ''' Snapshots everything BuildOpeningLines reads. Each table is named by the text before "|" in
    ''' its query. Lock hints are added only when a transaction is given, so the rows stay held
    ''' until it ends; without one, plain reads are used.
    ''' </summary>
    Friend Shared Function CaptureOpeningSource(
            connection As SqlConnection,
            transaction As SqlTransaction,
            currencyMode As Boolean) As DataSet
        Dim source As New DataSet()
        Dim locks As String = If(transaction Is Nothing, "", " WITH(UPDLOCK,HOLDLOCK)")
        Dim queries As String() = {
            "Prog|SELECT * FROM dbo.TblProgSetting" & locks,
            "Static|SELECT * FROM dbo.TblTreeStatic" & locks,
            "Accounts|SELECT * FROM dbo.TblTree" & locks &
            " WHERE ISNULL((SELECT TOP(1) TreeType FROM dbo.TblProgSetting),0)<>2 OR TreeType=N'ميزانية' ORDER BY TreeID",
            "Currency|SELECT * FROM dbo.TblCurrency" & locks & " ORDER BY CurrID",
            "Stock|SELECT ItemID,ItemMelsavel,ItemCost FROM dbo.TblItem" & locks & " ORDER BY ItemID"
        }
        For Each queryText In queries
            ' Splitting at the first "|" lets the SQL after it contain further "|" characters.
            Dim separator = queryText.IndexOf("|"c)
            Dim table = ReadRevaluationTable(connection, transaction, queryText.Substring(separator + 1))
            table.TableName = queryText.Substring(0, separator)
            source.Tables.Add(table)
        Next
        ' Balances exists only in currency mode, and BuildOpeningLines reads it only in that mode.
        If currencyMode Then
            Dim balances As DataTable = ReadRevaluationTable(
                connection, transaction,
                "SELECT * FROM dbo.TblTreeMelsavel" & locks & " ORDER BY TreeID,CurrID,TreeCostID")
            balances.TableName = "Balances"
            source.Tables.Add(balances)
        End If
        ' Amount is a string produced by FORMAT with 'n3' (grouped digits, 3 decimals), or NULL
        ' when TblItem has no rows. BuildOpeningLines parses it back, passing "n3".
        Dim total As DataTable = ReadRevaluationTable(
            connection, transaction,
            "SELECT FORMAT(SUM(ItemMelsavel*ItemCost),'n3') AS Amount FROM dbo.TblItem" & locks)
        total.TableName = "StockTotal"
        source.Tables.Add(total)
        Return source
    End Function

    ''' <summary>
    ''' Turns the snapshot into opening lines and throws InvalidOperationException OPENING_SETTINGS
    ''' unless Prog and Static each hold exactly one row. In currency mode it makes one line per
    ''' nonzero TblTreeMelsavel balance of each listed account. Otherwise it makes one line per
    ''' account with a nonzero MelsavelFirstMa or MelsavelFirstDa, using their absolute values. A
    ''' stock line follows, then shared note and rate handling.
    ''' </summary>
    Friend Shared Function BuildOpeningLines(
            source As DataSet,
            currencyMode As Boolean,
            defaultCurrency As Long,
            defaultCost As Long) As List(Of VelratoQaidLineDraft)
        If source Is Nothing OrElse source.Tables("Prog").Rows.Count <> 1 OrElse
           source.Tables("Static").Rows.Count <> 1 Then Throw New InvalidOperationException("OPENING_SETTINGS")
        Dim prog = source.Tables("Prog").Rows(0)
        Dim s = source.Tables("Static").Rows(0)
        Dim baseCurrency As Long = CLng(OBJ.ToDec(prog("CurrID"), Nothing))
        Dim treeType As Long = CLng(OBJ.ToDec(prog("TreeType"), Nothing))
        Dim customerCostCenter As Long = CLng(OBJ.ToDec(s("TreeID_TahtAltashgelCost"), Nothing))
        Dim result As New List(Of VelratoQaidLineDraft)()
        For Each account As DataRow In source.Tables("Accounts").Rows
            Dim treeID As Long = CLng(OBJ.ToDec(account("TreeID"), Nothing))
            ' Accounts with a non-positive TreeID produce no lines.
            If treeID <= 0 Then Continue For
            If currencyMode Then
                ' Balances is scanned in full for each account; balances whose TreeID matches no
                ' listed account are never used.
                For Each balance As DataRow In source.Tables("Balances").Rows
                    ' The sign picks the side: 250 becomes Currma 250, and −250 becomes Currda
                    ' 250.
                    Dim amount As Decimal = CDec(OBJ.ToDec(balance("TreeCurrMelsavel"), Nothing))
                    If CLng(OBJ.ToDec(balance("TreeID"), Nothing)) <> treeID OrElse amount = 0D Then Continue For
                    result.Add(New VelratoQaidLineDraft With {
                        .TreeID = treeID,
                        .TreeCostID = CLng(OBJ.ToDec(balance("TreeCostID"), Nothing)),
                        .CurrID = CLng(OBJ.ToDec(balance("CurrID"), Nothing)),
                        .Currma = If(amount > 0D, amount, 0D),
                        .Currda = If(amount < 0D, -amount, 0D),
                        .CurrSarf = CDec(OBJ.ToDec(balance("AvgCurrSarf"), Nothing))
                    })
                Next
            Else
                Dim debit As Decimal = CDec(OBJ.ToDec(account("MelsavelFirstMa"), Nothing))
                Dim credit As Decimal = CDec(OBJ.ToDec(account("MelsavelFirstDa"), Nothing))
                If debit <> 0D OrElse credit <> 0D Then
                    result.Add(New VelratoQaidLineDraft With {
                        .TreeID = treeID,
                        .TreeCostID = CLng(OBJ.ToDec(account("TreeCostID"), Nothing)),
                        .CurrID = CLng(OBJ.ToDec(account("TreeCurrID"), Nothing)),
                        .Currma = Math.Abs(debit),
                        .Currda = Math.Abs(credit)
                    })
                End If
            End If
        Next
        ' With no account lines the stock line is not added either, so an empty snapshot yields an
        ' empty list.
        If result.Count = 0 Then Return result
        ' Currency mode orders by net Currma−Currda, largest first: nets 50, −20 and 10 come out
        ' as 50, 10, −20. List.Sort is not stable, so lines with equal nets may swap.
        If currencyMode Then result.Sort(
            Function(left, right) (right.Currma - right.Currda).CompareTo(left.Currma - left.Currda))
        ' The stock line is appended after sorting, so it is always the last line.
        Dim stockID As Long = CLng(OBJ.ToDec(s("TreeID_MakhzonLast"), Nothing))
        If stockID > 0 Then
            Dim total As Decimal = CDec(OBJ.ToDec(source.Tables("StockTotal").Rows(0)("Amount"), "n3"))
            result.Add(New VelratoQaidLineDraft With {
                .TreeID = stockID,
                .TreeCostID = If(currencyMode, 0L, defaultCost),
                .CurrID = If(currencyMode, baseCurrency, defaultCurrency),
                .Currma = Math.Abs(total),
                .Currda = If(total < 0D, Math.Abs(total), 0D)
            })
            ' A negative stock total ends up on Currda alone. Both sides were
            ' first set to its absolute value, and here Currma is cleared.
            If total < 0D Then result(result.Count - 1).Currma = 0D
        End If
        ' This loop also covers the stock line. GarmetraAmalHarakaType becomes 1 for lines whose
        ' TreeID equals the TreeID_TahtAltashgelCost setting.
        For Each line In result
            If line.TreeID = customerCostCenter Then line.GarmetraAmalHarakaType = 1
            line.Note = "القيد الإفتتاحي"
            ' Base-currency lines always get rate 1. Outside currency mode, other currencies take
            ' CurrSarf from the Currency table; if several rows share a CurrID the last one wins,
            ' and no match leaves the value unchanged. In currency mode AvgCurrSarf is kept,
            ' except that exactly 1 becomes 0.
            If line.CurrID = baseCurrency Then
                line.CurrSarf = 1D
            ElseIf Not currencyMode Then
                For Each currency As DataRow In source.Tables("Currency").Rows
                    If CLng(OBJ.ToDec(currency("CurrID"), Nothing)) = line.CurrID Then
                        line.CurrSarf = CDec(OBJ.ToDec(currency("CurrSarf"), Nothing))
                    End If
                Next
            ElseIf line.CurrSarf = 1D Then
                line.CurrSarf = 0D
            End If
        Next
        Return result
    End Function

End Class
