' Keeps inventory and accounting cache columns in step with the movement and journal rows they
' sum, and saves item side data (gift rules, commission rows, recipes) in serializable
' transactions. Save methods open their own connection. They lock and check the parent rows, apply
' inserts, updates and deletes that must match rows the parent already owns, run an optional
' beforeCommit callback, and then commit. Refresh methods run inside a caller's connection and
' transaction and rebuild balances in TblTree/TblTreeMelsavel, TblCurrency, TblItem, TblStoreItem
' and TblSlahiaDate from TblQaid and movement rows. Account and single-item refresh batches defer
' to a SilaClassified stored procedure when one is installed. Schema probes that return 1 are
' cached in a shared set.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

''' <summary>
''' Holds only Shared members; the private constructor keeps it from being instantiated.
''' </summary>
Public NotInheritable Class SilaInventoryAtomicOperations
    ''' <summary>
    ''' Largest number of items handled by one set-based read and write in
    ''' RefreshStockScopeSetBased. For example 450 items run as chunks of 200, 200 and 50, and each
    ''' chunk gets its own read command and write command.
    ''' </summary>
    Private Const SetBasedItemChunk As Integer = 200
    Friend Const StoreBalanceCacheRepairSql As String =
        "IF (SELECT COUNT(*) FROM dbo.TblStoreItem WITH(UPDLOCK,HOLDLOCK) WHERE ItemID=@item AND StoreID=@store)>1 BEGIN " &
        "DECLARE @repairStoreCache nvarchar(max)=N';WITH duplicateCache AS (SELECT ROW_NUMBER() OVER(ORDER BY ' + " &
        "CASE WHEN COL_LENGTH(N'dbo.TblStoreItem',N'IDNumber') IS NOT NULL THEN N'IDNumber' ELSE N'(SELECT NULL)' END + " &
        "N') AS duplicateOrdinal FROM dbo.TblStoreItem WITH(UPDLOCK,HOLDLOCK) WHERE ItemID=@cacheItem AND StoreID=@cacheStore) " &
        "DELETE FROM duplicateCache WHERE duplicateOrdinal>1;'; " &
        "EXEC sys.sp_executesql @repairStoreCache,N'@cacheItem bigint,@cacheStore bigint',@cacheItem=@item,@cacheStore=@store; END; "
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Guard for every method that works in a caller's transaction. Both the connection and the
    ''' transaction must be given, and the transaction's Connection must be that same connection
    ''' object.
    ''' </summary>
    Private Shared Sub RequireTransaction(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction)
        If connection Is Nothing OrElse transaction Is Nothing OrElse transaction.Connection IsNot connection Then _
            Throw New InvalidOperationException("يلزم اتصال ومعاملة واحدة للعملية.")
    End Sub
    ''' <summary>
    ''' Probe keys that have already returned 1. Only positive answers are stored, so a missing
    ''' object is probed again on each call and is picked up once it is installed, while a present
    ''' object is not probed again for that server and database. Threads share the set, so access
    ''' goes through PositiveSchemaLock.
    ''' </summary>
    Private Shared ReadOnly PositiveSchemaProbes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly PositiveSchemaLock As New Object
    ''' <summary>
    ''' Runs a scalar probe that returns 1 or 0 and caches a 1 under a key of data source, database
    ''' and probe name. The lock is not held while the query runs, so two threads may both probe the
    ''' same key; adding the same key twice to a HashSet is harmless.
    ''' </summary>
    Private Shared Function SchemaProbePositive(ByVal connection As SqlConnection,
                                                ByVal transaction As SqlTransaction,
                                                ByVal probeName As String,
                                                ByVal sql As String) As Boolean
        Dim Key As String = Convert.ToString(connection.DataSource, CultureInfo.InvariantCulture) & "|" &
                            Convert.ToString(connection.Database, CultureInfo.InvariantCulture) & "|" & probeName
        SyncLock PositiveSchemaLock
            If PositiveSchemaProbes.Contains(Key) Then Return True
        End SyncLock
        Dim Result As Boolean
        Using Command As New SqlCommand(sql, connection, transaction)
            ' The probe runs inside the caller's transaction. A probe that returns no row gives
            ' Nothing, which converts to 0 and counts as negative.
            Result = Convert.ToInt32(Command.ExecuteScalar()) = 1
        End Using
        If Result Then
            SyncLock PositiveSchemaLock
                PositiveSchemaProbes.Add(Key)
            End SyncLock
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Inserts a gift rule when rowID is 0, or updates the rule when rowID is above 0, for itemID
    ''' in its own serializable transaction, and returns the row's IDNumber. beforeCommit runs after
    ''' the write and before commit. An exception thrown from it leaves the transaction uncommitted,
    ''' and disposing the transaction in the Using block rolls it back.
    ''' </summary>
    Public Shared Function SaveItemGift(ByVal connectionString As String, ByVal itemID As Long,
                                        ByVal rowID As Long, ByVal giftItemID As Long,
                                        ByVal threshold As Decimal, ByVal giftQuantity As Decimal,
                                        Optional ByVal beforeCommit As Action = Nothing) As Long
        ' The threshold must be a positive whole number within Long range, since it is bound as
        ' BigInt. The gift quantity must be positive, have at most three decimals and stay below
        ' 10^15, which matches the decimal(18,3) parameter. For example a quantity of 2.5 passes
        ' and 2.5001 fails; a threshold of 3.0 passes and 3.5 fails. rowID may be 0 for a new row
        ' but not negative.
        If itemID <= 0 OrElse rowID < 0 OrElse giftItemID <= 0 OrElse threshold <= 0 OrElse
           threshold <> Decimal.Truncate(threshold) OrElse threshold > 9223372036854775807D OrElse
           giftQuantity <= 0 OrElse giftQuantity <> Decimal.Round(giftQuantity, 3) OrElse
           giftQuantity >= 1000000000000000D Then _
            Throw New ArgumentException("كمية الهدية أو عدد الأصناف المطلوبة غير صالح.")
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                ' Locks both item rows with UPDLOCK,HOLDLOCK, so neither can be deleted or marked
                ' Del before commit. The count excludes items marked deleted.
                Using command As New SqlCommand("SELECT COUNT(*) FROM dbo.TblItem WITH(UPDLOCK,HOLDLOCK) " &
                                                 "WHERE ItemID IN(@item,@gift) AND ISNULL(Del,0)<>1", connection, transaction)
                    command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemID
                    command.Parameters.Add("@gift", SqlDbType.BigInt).Value = giftItemID
                    ' When the gift item is the item itself, the IN list names one row, so one
                    ' match is expected instead of two. Any other count means a missing or deleted
                    ' item.
                    Dim expectedItems As Integer = If(itemID = giftItemID, 1, 2)
                    If Convert.ToInt32(command.ExecuteScalar()) <> expectedItems Then Throw New InvalidOperationException("الصنف أو صنف الهدية غير موجود.")
                End Using

                Dim Sql As String
                ' Both statements return the row ID through OUTPUT. The update also requires
                ' ItemID=@item, so an ID owned by another item matches nothing and ExecuteScalar
                ' returns Nothing.
                Sql = If(rowID = 0,
                         "INSERT dbo.TblItemGift(ItemID,ItemIDGift,ItemKmiaToGift,ItemKmiaGift) " &
                         "OUTPUT INSERTED.IDNumber VALUES(@item,@gift,@threshold,@quantity)",
                         "UPDATE dbo.TblItemGift SET ItemIDGift=@gift,ItemKmiaToGift=@threshold,ItemKmiaGift=@quantity " &
                         "OUTPUT INSERTED.IDNumber WHERE IDNumber=@id AND ItemID=@item")
                Using command As New SqlCommand(Sql, connection, transaction)
                    ' @id is bound for the insert as well; the INSERT text simply does not use it.
                    command.Parameters.Add("@id", SqlDbType.BigInt).Value = rowID
                    command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemID
                    command.Parameters.Add("@gift", SqlDbType.BigInt).Value = giftItemID
                    ' The threshold was already checked to be whole and within Long range, so CLng
                    ' neither rounds nor overflows here.
                    command.Parameters.Add("@threshold", SqlDbType.BigInt).Value = CLng(threshold)
                    Dim qty As SqlParameter = command.Parameters.Add("@quantity", SqlDbType.Decimal)
                    qty.Precision = 18
                    qty.Scale = 3
                    qty.Value = giftQuantity
                    Dim savedID As Object = command.ExecuteScalar()
                    ' No OUTPUT row means the update found no row with this ID for this item. The
                    ' save stops before commit and nothing is kept.
                    If savedID Is Nothing OrElse savedID Is DBNull.Value Then _
                        Throw New InvalidOperationException("سطر الهدية تغير أو لا يخص هذا الصنف؛ أعد التحميل.")
                    rowID = Convert.ToInt64(savedID)
                End Using
                If beforeCommit IsNot Nothing Then beforeCommit()
                SilaStockMutationSql.Commit(transaction)
                Return rowID
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Deletes one gift row only when it belongs to itemID. rowID must be positive because 0 stands
    ''' for an unsaved row.
    ''' </summary>
    Public Shared Sub DeleteItemGift(ByVal connectionString As String, ByVal itemID As Long,
                                     ByVal rowID As Long, Optional ByVal beforeCommit As Action = Nothing)
        If itemID <= 0 OrElse rowID <= 0 Then Throw New ArgumentException("اختر سطر الهدية المطلوب حذفه.")
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Using command As New SqlCommand("DELETE dbo.TblItemGift WHERE IDNumber=@id AND ItemID=@item", connection, transaction)
                    command.Parameters.Add("@id", SqlDbType.BigInt).Value = rowID
                    command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemID
                    ' Exactly one deleted row is required. A row that is already gone, or that
                    ' belongs to another item, throws before commit.
                    If command.ExecuteNonQuery() <> 1 Then Throw New InvalidOperationException("سطر الهدية تغير أو لا يخص هذا الصنف؛ أعد التحميل.")
                End Using
                If beforeCommit IsNot Nothing Then beforeCommit()
                SilaStockMutationSql.Commit(transaction)
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Takes the exclusive application lock on Sila.Invoice.InventoryPosting, owned by the
    ''' transaction, so it is held until commit or rollback. It blocks both exclusive holders and
    ''' shared holders. When SilaPostingLocks reports the transaction as keyed, no lock is requested
    ''' here.
    ''' </summary>
    Public Shared Sub AcquireInvoicePostingLock(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction)
        RequireTransaction(connection, transaction)
        If SilaPostingLocks.IsKeyed(transaction) Then Exit Sub
        Using command As New SqlCommand("DECLARE @result int; EXEC @result=sys.sp_getapplock " &
                                        "@Resource=N'Sila.Invoice.InventoryPosting',@LockMode=N'Exclusive'," &
                                        "@LockOwner=N'Transaction',@LockTimeout=20000; IF @result<0 THROW 51000," &
                                        "N'تعذر بدء ترصيد الفاتورة؛ توجد عملية أخرى قيد الحفظ. أعد المحاولة بعد اكتمالها.',1;", connection, transaction)
            ' The lock waits at most 20000 ms, and the command timeout of 30 seconds is longer, so
            ' the lock timeout ends the wait. sp_getapplock then returns a negative result, which
            ' the batch turns into error 51000 with its own message.
            command.CommandTimeout = 30
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Uses the same resource as the exclusive lock but in Shared mode. Several readers can hold it
    ''' at once, and they wait for, and are waited on by, an exclusive holder. When TryEnterRead
    ''' returns True, no request is sent to the database.
    ''' </summary>
    Public Shared Sub AcquireInvoicePostingReadLock(ByVal connection As SqlConnection,
                                                    ByVal transaction As SqlTransaction)
        RequireTransaction(connection, transaction)
        If SilaPostingLocks.TryEnterRead(connection, transaction) Then Exit Sub
        Using command As New SqlCommand("DECLARE @result int; EXEC @result=sys.sp_getapplock " &
                                        "@Resource=N'Sila.Invoice.InventoryPosting',@LockMode=N'Shared'," &
                                        "@LockOwner=N'Transaction',@LockTimeout=20000; IF @result<0 THROW 51000," &
                                        "N'تعذر بدء ترصيد الفاتورة؛ توجد عملية أخرى قيد الحفظ. أعد المحاولة بعد اكتمالها.',1;", connection, transaction)
            command.CommandTimeout = 30
            command.ExecuteNonQuery()
        End Using
    End Sub
    ''' <summary>
    ''' Saves commission rows without writing the optional kind and cut columns, even when the table
    ''' has them.
    ''' </summary>
    Public Shared Sub SaveItemCommissions(ByVal connectionString As String,
                                          ByVal itemID As Long, ByVal rows As DataTable,
                                          Optional ByVal beforeCommit As Action = Nothing)
        SaveItemCommissionsCore(connectionString, itemID, rows, beforeCommit, False)
    End Sub

    ''' <summary>
    ''' Same as SaveItemCommissions, but also writes NisbaKind, CutUnit and CutEdges when both the
    ''' DataTable and dbo.TblItemNisba have those columns.
    ''' </summary>
    Public Shared Sub SaveItemCommissionsWithKind(ByVal connectionString As String,
                                                  ByVal itemID As Long, ByVal rows As DataTable,
                                                  Optional ByVal beforeCommit As Action = Nothing)
        SaveItemCommissionsCore(connectionString, itemID, rows, beforeCommit, True)
    End Sub

    ''' <summary>
    ''' Replaces the item's commission rows with the non-deleted rows of the table in one
    ''' serializable transaction. Rows with an IDNumber update that row, rows without one are
    ''' inserted, and existing rows that no input row names are deleted. Any exception leaves the
    ''' transaction uncommitted, so the stored rows stay as they were.
    ''' </summary>
    Private Shared Sub SaveItemCommissionsCore(ByVal connectionString As String, ByVal itemID As Long,
                                               ByVal rows As DataTable, ByVal beforeCommit As Action,
                                               ByVal writeKind As Boolean)
        If itemID <= 0 OrElse rows Is Nothing Then Throw New ArgumentException("بيانات عمولات الصنف غير صالحة.")
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Using command As New SqlCommand("SELECT ItemID FROM dbo.TblItem WITH(UPDLOCK,HOLDLOCK) " &
                                                "WHERE ItemID=@item AND ISNULL(Del,0)<>1", connection, transaction)
                    command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemID
                    ' The item row is locked until commit; a missing item or an item marked Del
                    ' stops the save.
                    If command.ExecuteScalar() Is Nothing Then Throw New InvalidOperationException("الصنف غير موجود.")
                End Using

                Dim hasKindColumn As Boolean = False
                ' The kind column is written only when writeKind is set, the input table has the
                ' column and the database table has it. If any of these is missing, the column is
                ' left out of the generated SQL.
                If writeKind AndAlso rows.Columns.Contains("NisbaKind") Then
                    Using command As New SqlCommand("SELECT CASE WHEN COL_LENGTH(N'dbo.TblItemNisba',N'NisbaKind') IS NULL THEN 0 ELSE 1 END", connection, transaction)
                        hasKindColumn = Convert.ToInt32(command.ExecuteScalar()) = 1
                    End Using
                End If
                Dim hasCutColumns As Boolean = False
                ' CutUnit and CutEdges are handled as a pair: both must exist in the input and in
                ' the table, otherwise neither is written.
                If writeKind AndAlso rows.Columns.Contains("CutUnit") AndAlso rows.Columns.Contains("CutEdges") Then
                    Using command As New SqlCommand("SELECT CASE WHEN COL_LENGTH(N'dbo.TblItemNisba',N'CutUnit') IS NULL OR COL_LENGTH(N'dbo.TblItemNisba',N'CutEdges') IS NULL THEN 0 ELSE 1 END", connection, transaction)
                        hasCutColumns = Convert.ToInt32(command.ExecuteScalar()) = 1
                    End Using
                End If

                Dim existingIDs As New HashSet(Of Long)
                ' Reads and locks every current row of the item. An input row may only update one
                ' of these IDs, and the IDs not kept by the end are deleted.
                Using command As New SqlCommand("SELECT IDNumber FROM dbo.TblItemNisba WITH(UPDLOCK,HOLDLOCK) " &
                                                "WHERE ItemID=@item", connection, transaction)
                    command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemID
                    Using reader As SqlDataReader = command.ExecuteReader()
                        While reader.Read() : existingIDs.Add(reader.GetInt64(0)) : End While
                    End Using
                End Using
                Dim keptIDs As New HashSet(Of Long)
                For Each row As DataRow In rows.Rows
                    If row.RowState = DataRowState.Deleted Then Continue For
                    ' A NULL TreeID reads as 0. A row with no account and an empty value is
                    ' treated as a blank grid row and skipped.
                    Dim treeID As Long = If(row.IsNull("TreeID"), 0, Convert.ToInt64(row("TreeID")))
                    Dim value As String = Convert.ToString(row("ItemNisbaQema")).Trim()
                    If treeID = 0 AndAlso value = "" Then Continue For
                    ' A percent sign is allowed once, and only as the last character. "12.5%"
                    ' passes, while "%12.5" and "12%%" throw. The stored text keeps the sign; only
                    ' the number without it is parsed.
                    If value.Contains("%") AndAlso
                            (Not value.EndsWith("%", StringComparison.Ordinal) OrElse
                             value.IndexOf("%"c) <> value.LastIndexOf("%"c)) Then _
                        Throw New ArgumentException("علامة النسبة يجب أن ترد مرة واحدة في نهاية القيمة.")
                    Dim numeric As Decimal
                    Dim plainValue As String = value.Replace("%", "").Trim()
                    ' No culture is given, so TryParse uses the current culture. An account of 0
                    ' with a non-blank value, text that does not parse, and an amount of 0 all
                    ' throw.
                    If treeID <= 0 OrElse Not Decimal.TryParse(plainValue, numeric) OrElse numeric = 0 Then _
                        Throw New ArgumentException("حساب العمولة أو قيمتها غير صالح.")
                    Dim nisbaID As Long = If(rows.Columns.Contains("IDNumber") AndAlso Not row.IsNull("IDNumber"),
                                             Convert.ToInt64(row("IDNumber")), 0)
                    ' An ID must belong to this item's existing rows and may appear only once in
                    ' the input; keptIDs.Add returns False for a second occurrence. A negative ID
                    ' is rejected outright.
                    If nisbaID < 0 OrElse (nisbaID > 0 AndAlso
                            (Not existingIDs.Contains(nisbaID) OrElse Not keptIDs.Add(nisbaID))) Then _
                        Throw New InvalidOperationException("سطر العمولة مكرر أو لا يخص هذا الصنف؛ أعد التحميل.")

                    ' Confirms that the account exists and holds a range lock on it until commit,
                    ' so it cannot be removed before the row that refers to it is saved.
                    Using accountCommand As New SqlCommand("SELECT TreeID FROM dbo.TblTree WITH(HOLDLOCK) WHERE TreeID=@account", connection, transaction)
                        accountCommand.Parameters.Add("@account", SqlDbType.BigInt).Value = treeID
                        If accountCommand.ExecuteScalar() Is Nothing Then _
                            Throw New InvalidOperationException("حساب العمولة غير موجود.")
                    End Using

                    ' The update checks @@ROWCOUNT inside the batch and throws 51000 if the row is
                    ' gone; the insert needs no such check.
                    Dim sql As String = If(nisbaID > 0,
                        "UPDATE dbo.TblItemNisba SET TreeID=@account,ItemNisbaQema=@value " &
                        "WHERE IDNumber=@id AND ItemID=@item; IF @@ROWCOUNT<>1 THROW 51000," &
                        "N'سطر العمولة غير موجود.',1;",
                        "INSERT dbo.TblItemNisba(ItemID,TreeID,ItemNisbaQema) " &
                        "VALUES(@item,@account,@value)")
                    ' Optional columns are added by rewriting the base statement, so the fragments
                    ' searched for here must match the strings above exactly. With both options
                    ' on, the insert becomes INSERT
                    ' dbo.TblItemNisba(ItemID,TreeID,ItemNisbaQema,NisbaKind,CutUnit,CutEdges)
                    ' VALUES(@item,@account,@value,@kind,@cutUnit,@cutEdges).
                    If hasKindColumn Then
                        sql = If(nisbaID > 0,
                                 sql.Replace("ItemNisbaQema=@value WHERE", "ItemNisbaQema=@value,NisbaKind=@kind WHERE"),
                                 sql.Replace("(ItemID,TreeID,ItemNisbaQema) VALUES(@item,@account,@value)",
                                             "(ItemID,TreeID,ItemNisbaQema,NisbaKind) VALUES(@item,@account,@value,@kind)"))
                    End If
                    ' The text searched for depends on whether NisbaKind was already added above,
                    ' which is why hasKindColumn appears inside the search and replacement
                    ' fragments.
                    If hasCutColumns Then
                        sql = If(nisbaID > 0,
                                 sql.Replace("ItemNisbaQema=@value" & If(hasKindColumn, ",NisbaKind=@kind", "") & " WHERE",
                                             "ItemNisbaQema=@value" & If(hasKindColumn, ",NisbaKind=@kind", "") & ",CutUnit=@cutUnit,CutEdges=@cutEdges WHERE"),
                                 sql.Replace(") VALUES(@item,@account,@value" & If(hasKindColumn, ",@kind", "") & ")",
                                             ",CutUnit,CutEdges) VALUES(@item,@account,@value" & If(hasKindColumn, ",@kind", "") & ",@cutUnit,@cutEdges)"))
                    End If
                    Using command As New SqlCommand(sql, connection, transaction)
                        command.Parameters.Add("@id", SqlDbType.BigInt).Value = nisbaID
                        command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemID
                        command.Parameters.Add("@account", SqlDbType.BigInt).Value = treeID
                        ' The trimmed text is stored as entered, including any trailing percent
                        ' sign; the parsed number is used only to validate it.
                        command.Parameters.Add("@value", SqlDbType.NVarChar, -1).Value = value
                        If hasKindColumn Then
                            ' Only kind 1 is stored as 1. Any other value, including a NULL cell,
                            ' is written as NULL.
                            Dim kindValue As Long = If(row.IsNull("NisbaKind"), 0, Convert.ToInt64(row("NisbaKind")))
                            command.Parameters.Add("@kind", SqlDbType.TinyInt).Value = If(kindValue = 1, CObj(1), DBNull.Value)
                        End If
                        If hasCutColumns Then
                            ' Cut values are stored only for kind 1 rows. For such a row CutUnit
                            ' defaults to 1 when the cell is NULL, and CutEdges is stored only
                            ' when it is above 0. For every other row both are NULL. Without the
                            ' kind column kindValue stays 0, so both are NULL.
                            Dim kindValue As Long = If(hasKindColumn AndAlso Not row.IsNull("NisbaKind"), Convert.ToInt64(row("NisbaKind")), 0)
                            Dim cutUnit As Integer = If(kindValue = 1 AndAlso Not row.IsNull("CutUnit"), Convert.ToInt32(row("CutUnit")), 1)
                            Dim cutEdges As Integer = If(kindValue = 1 AndAlso Not row.IsNull("CutEdges"), Convert.ToInt32(row("CutEdges")), 0)
                            command.Parameters.Add("@cutUnit", SqlDbType.TinyInt).Value = If(kindValue = 1, CObj(cutUnit), DBNull.Value)
                            command.Parameters.Add("@cutEdges", SqlDbType.TinyInt).Value = If(kindValue = 1 AndAlso cutEdges > 0, CObj(cutEdges), DBNull.Value)
                        End If
                        command.ExecuteNonQuery()
                    End Using
                Next

                ' Rows read at the start that no input row named are removed; the ItemID condition
                ' keeps the delete within this item.
                For Each nisbaID As Long In existingIDs
                    If keptIDs.Contains(nisbaID) Then Continue For
                    Using command As New SqlCommand("DELETE dbo.TblItemNisba WHERE IDNumber=@id AND ItemID=@item", connection, transaction)
                        command.Parameters.Add("@id", SqlDbType.BigInt).Value = nisbaID
                        command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemID
                        command.ExecuteNonQuery()
                    End Using
                Next
                If beforeCommit IsNot Nothing Then beforeCommit()
                SilaStockMutationSql.Commit(transaction)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Refreshes the cached balances of every account that appears in journal entry qaidID. A NULL
    ''' or non-positive account throws before any refresh. The whole account list goes to
    ''' EnsureAccounts before the first per-account refresh.
    ''' </summary>
    Public Shared Sub RefreshJournal(ByVal qaidID As Long,
                                     ByVal connection As SqlConnection,
                                     ByVal transaction As SqlTransaction)
        RequireTransaction(connection, transaction)
        Dim accounts As New List(Of Long)
        ' DISTINCT with ORDER BY gives each account once, in ascending order. That order is used
        ' both for EnsureAccounts and for the refresh loop.
        Using command As New SqlCommand("SELECT DISTINCT TreeID FROM dbo.TblQaid WHERE QaidID=@id ORDER BY TreeID",
                                         connection, transaction)
            command.Parameters.Add("@id", SqlDbType.BigInt).Value = qaidID
            Using reader As SqlDataReader = command.ExecuteReader()
                While reader.Read()
                    If reader.IsDBNull(0) OrElse Convert.ToInt64(reader(0)) <= 0 Then _
                        Throw New InvalidOperationException("حساب القيد غير صالح.")
                    accounts.Add(Convert.ToInt64(reader(0)))
                End While
            End Using
        End Using
        SilaPostingLocks.EnsureAccounts(connection, transaction, accounts)
        For Each account As Long In accounts
            RefreshAccount(account, connection, transaction)
        Next
    End Sub

    ''' <summary>
    ''' Returns the account balance from journal rows that are posted, not deleted and have a QaidID
    ''' other than 0; a NULL DocumentWait counts as waiting and is left out. When currencyID equals
    ''' baseCurrencyID it sums ma minus da over all currencies. Otherwise it sums Currma minus
    ''' Currda for that currency only. A non-positive treeID returns 0 without running a query.
    ''' </summary>
    Public Shared Function ReadAccountBalance(ByVal treeID As Long,
                                              ByVal currencyID As Long,
                                              ByVal baseCurrencyID As Long,
                                              ByVal connection As SqlConnection,
                                              ByVal transaction As SqlTransaction) As Decimal
        If treeID <= 0 Then Return 0D
        Dim baseAmount As Boolean = currencyID = baseCurrencyID
        Dim sql As String = "SELECT ISNULL(SUM(" &
            If(baseAmount, "ISNULL(ma,0)-ISNULL(da,0)", "ISNULL(Currma,0)-ISNULL(Currda,0)") &
            "),0) FROM dbo.TblQaid" & SilaPostingLocks.Versioned(transaction) &
            " WHERE TreeID=@tree AND QaidID<>0 AND ISNULL(DocumentWait,1)<>1 AND ISNULL(Del,0)<>1" &
            If(baseAmount, "", " AND CurrID=@currency")
        ' When dbo.SilaClassifiedReadAccountBalance exists, it answers instead of the inline
        ' query, and the base-currency flag is written into the text as 1 or 0. @currency is
        ' always bound, even though the base-currency inline query does not use it.
        sql = "IF OBJECT_ID(N'dbo.SilaClassifiedReadAccountBalance',N'P') IS NOT NULL " &
              "EXEC dbo.SilaClassifiedReadAccountBalance @TreeID=@tree,@CurrencyID=@currency,@BaseCurrency=" &
              If(baseAmount, "1", "0") & "; ELSE BEGIN " & sql & "; END;"
        Using command As New SqlCommand(sql, connection, transaction)
            command.Parameters.Add("@tree", SqlDbType.BigInt).Value = treeID
            command.Parameters.Add("@currency", SqlDbType.BigInt).Value = currencyID
            Return Convert.ToDecimal(command.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Opens its own connection and reads with no transaction. The transaction-based overload does
    ''' not call RequireTransaction, so passing Nothing is accepted there.
    ''' </summary>
    Public Shared Function ReadAccountBalance(ByVal connectionString As String,
                                              ByVal treeID As Long,
                                              ByVal currencyID As Long,
                                              ByVal baseCurrencyID As Long) As Decimal
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Return ReadAccountBalance(treeID, currencyID, baseCurrencyID, connection, Nothing)
        End Using
    End Function
    ''' <summary>
    ''' Recomputes TreeMelsavel and the per-currency and per-cost-center rows of one account.
    ''' </summary>
    Public Shared Sub RefreshAccount(ByVal treeID As Long,
                                     ByVal connection As SqlConnection,
                                     ByVal transaction As SqlTransaction)
        RequireTransaction(connection, transaction)
        ' Gives the account to EnsureAccounts before its cache rows are rewritten, as
        ' RefreshJournal and RefreshAccountsBatched do for their whole lists.
        SilaPostingLocks.EnsureAccounts(connection, transaction, {treeID})
        ' The keyed and versioned flags only add table hints to the generated text.
        Using command As New SqlCommand(RefreshAccountSql("@id", SilaPostingLocks.IsKeyed(transaction), SilaPostingLocks.UseVersionHints(transaction)), connection, transaction)
            command.Parameters.Add("@id", SqlDbType.BigInt).Value = treeID
            command.ExecuteNonQuery()
        End Using
    End Sub
    ''' <summary>
    ''' Refreshes many accounts with one command for every 25 accounts instead of one command per
    ''' account. Duplicates are not removed, so a repeated account gets its own block and is
    ''' refreshed again.
    ''' </summary>
    Public Shared Sub RefreshAccountsBatched(ByVal accounts As IEnumerable(Of Long),
                                             ByVal connection As SqlConnection,
                                             ByVal transaction As SqlTransaction)
        RequireTransaction(connection, transaction)
        Dim ordered As List(Of Long) = accounts.OrderBy(Function(value) value).ToList()
        For Each account As Long In ordered
            ' Every account is checked before anything runs, so one bad ID leaves all balances
            ' untouched.
            If account <= 0 Then Throw New InvalidOperationException("أحد حسابات القيد غير صحيح.")
        Next
        ' An empty list sends nothing to the database.
        If ordered.Count = 0 Then Exit Sub
        SilaPostingLocks.EnsureAccounts(connection, transaction, ordered)
        Dim keyed As Boolean = SilaPostingLocks.IsKeyed(transaction)
        Dim versioned As Boolean = SilaPostingLocks.UseVersionHints(transaction)
        ' Parameters are numbered by overall index. With 60 accounts the commands use @a0..@a24,
        ' @a25..@a49 and @a50..@a59. The numbering also gives each block in a batch its own temp
        ' table name in RefreshAccountSql.
        For offset As Integer = 0 To ordered.Count - 1 Step 25
            Dim sql As New StringBuilder
            Using command As New SqlCommand()
                command.Connection = connection : command.Transaction = transaction
                For index As Integer = offset To Math.Min(offset + 24, ordered.Count - 1)
                    Dim parameter As String = "@a" & index.ToString(CultureInfo.InvariantCulture)
                    sql.Append(RefreshAccountSql(parameter, keyed, versioned)).Append(" ")
                    command.Parameters.Add(parameter, SqlDbType.BigInt).Value = ordered(index)
                Next
                command.CommandText = sql.ToString()
                ' Up to 25 full recomputations run in one command, so the timeout is raised to 300
                ' seconds.
                command.CommandTimeout = 300
                command.ExecuteNonQuery()
            End Using
        Next
    End Sub

    Public Shared Function RefreshAccountSql(ByVal idParameter As String,
                                             Optional ByVal keyed As Boolean = False,
                                             Optional ByVal versioned As Boolean = False) As String
        If String.IsNullOrWhiteSpace(idParameter) OrElse
           Not idParameter.StartsWith("@", StringComparison.Ordinal) OrElse
           idParameter.IndexOfAny(" ;'[]()-".ToCharArray()) >= 0 Then _
            Throw New ArgumentException("idParameter")
        Const SharedPrefix As String = "#SilaAcct"
        Dim uniqueSuffix As String = idParameter.Substring(1)
        ' The temp table name is the parameter name with non-alphanumerics turned into
        ' underscores. For example @a7 gives #SilaAccta7 and @id gives #SilaAcctid, so blocks in
        ' one batch never create the same temp table.
        Dim tempName As String = SharedPrefix & New String(uniqueSuffix.Select(Function(ch) If(Char.IsLetterOrDigit(ch), ch, "_"c)).ToArray())
        Dim sql As String
        ' The temp table holds, per currency and cost center (a NULL cost center counts as 0), the
        ' currency balance bal and the local balance lbal. TreeMelsavel gets the total lbal, and
        ' an account that does not exist throws 51000. TblTreeMelsavel is then rebuilt for every
        ' currency crossed with every cost center plus 0, so pairs with no movement still get a 0
        ' row. AvgCurrSarf is the currency's total lbal divided by its total bal, and NULL when
        ' bal is 0; for example bal 100 and lbal 350 give 3.5.
        sql = "IF OBJECT_ID(N'tempdb..{T}') IS NOT NULL DROP TABLE {T}; " &
              "SELECT q.CurrID,ISNULL(q.TreeCostID,0) AS k,SUM(ISNULL(q.Currma,0)-ISNULL(q.Currda,0)) AS bal," &
              "SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) AS lbal INTO {T} " &
              "FROM dbo.TblQaid q WHERE q.TreeID=@id AND q.QaidID<>0 AND ISNULL(q.DocumentWait,1)<>1 AND " &
              "ISNULL(q.Del,0)<>1 GROUP BY q.CurrID,ISNULL(q.TreeCostID,0); " &
              "UPDATE dbo.TblTree WITH (UPDLOCK,HOLDLOCK) SET TreeMelsavel=ISNULL((SELECT SUM(lbal) FROM {T}),0) " &
              "WHERE TreeID=@id; IF @@ROWCOUNT<>1 THROW 51000,N'حساب القيد غير موجود.',1; " &
              "DELETE FROM dbo.TblTreeMelsavel WHERE TreeID=@id; " &
              "INSERT dbo.TblTreeMelsavel(TreeID,CurrID,TreeCostID,TreeCurrMelsavel,AvgCurrSarf) " &
              "SELECT @id,c.CurrID,k.TreeCostID,ISNULL(g.bal,0),CONVERT(decimal(28,6),r.lb/NULLIF(r.cb,0)) " &
              "FROM dbo.TblCurrency c CROSS JOIN (SELECT TreeCostID FROM dbo.TblTreeCost UNION SELECT CAST(0 AS bigint)) k " &
              "LEFT JOIN {T} g ON g.CurrID=c.CurrID AND g.k=k.TreeCostID " &
              "OUTER APPLY(SELECT SUM(bal) cb,SUM(lbal) lb FROM {T} x WHERE x.CurrID=c.CurrID) r; " &
              "DROP TABLE {T};"
        sql = sql.Replace("{T}", tempName)
        ' keyed adds REPEATABLEREAD to the TblTreeMelsavel delete, and versioned adds
        ' READCOMMITTED to the TblQaid read. Both work by replacing exact text, so these fragments
        ' must stay in step with the SQL above.
        If keyed Then sql = sql.Replace("DELETE FROM dbo.TblTreeMelsavel WHERE", "DELETE FROM dbo.TblTreeMelsavel WITH(REPEATABLEREAD) WHERE")
        If versioned Then sql = sql.Replace("FROM dbo.TblQaid q ", "FROM dbo.TblQaid q WITH(READCOMMITTED) ")
        Dim body As String = "IF OBJECT_ID(N'dbo.SilaClassifiedRefreshAccount',N'P') IS NOT NULL " &
                             "EXEC dbo.SilaClassifiedRefreshAccount @TreeID=@id; ELSE BEGIN " & sql & " END;"
        ' The default @id needs no renaming. Otherwise every @id in the body, including the
        ' procedure argument, is renamed.
        Return If(idParameter = "@id", body, body.Replace("@id", idParameter))
    End Function

    ''' <summary>
    ''' Recomputes CurrCost and CurrMelsavel for one currency from journal rows on accounts kept in
    ''' that currency.
    ''' </summary>
    Friend Shared Sub RefreshCurrencyCost(ByVal currID As Long, ByVal baseCurrencyID As Long, ByVal connection As SqlConnection, ByVal transaction As SqlTransaction)
        RequireTransaction(connection, transaction)
        ' Rows are loaded into a DataTable so that the reader and the classified read scope are
        ' closed before the UPDATE below runs on the same connection.
        Dim rowsTable As New DataTable
        Using classifiedReader = SilaClassifiedCostReadScope.Enter(connection, transaction, False)
            ' Uses only journal rows in this currency on accounts whose own currency is the same,
            ' ordered by document date so the running average follows the order of movements.
            ' b.DocumentWait<>1 has no ISNULL, so rows whose DocumentWait is NULL are not
            ' returned.
            Using command As New SqlCommand("SELECT s.DocumentType,Currma,Currda,CurrCost,CurrSarf FROM dbo.TblQaidNo a " &
                                            "JOIN dbo.TblQaid b ON a.QaidID=b.QaidID JOIN dbo.TblTree c ON b.TreeID=c.TreeID " &
                                            "JOIN dbo.TblSheet s ON a.DocumentType=s.SheetID " &
                                            "WHERE b.CurrID=@currency AND c.TreeCurrID=@currency AND b.DocumentWait<>1 AND ISNULL(b.Del,0)<>1 ORDER BY a.DocumentDate ASC", connection, transaction)
                command.Parameters.Add("@currency", SqlDbType.BigInt).Value = currID
                Using reader As SqlDataReader = command.ExecuteReader()
                    rowsTable.Load(reader)
                End Using
            End Using
        End Using

        ' For the base currency, the loop is skipped: the cost is 1 and CurrMelsavel is written as 0.
        Dim balance As Decimal = 0D, average As Decimal = 0D
        If currID = baseCurrencyID Then
            average = 1D
        Else
            ' Running average. A row with a debit adds its movement at its unit cost (CurrCost, or
            ' CurrSarf when CurrCost is 0), and the average becomes total value over the new
            ' balance. For example balance 100 at 3.5 plus a debit of 50 at 3.8 gives 350 + 190 =
            ' 540 over 150, an average of 3.6. When the balance before the row was not positive,
            ' the average restarts at the row's unit cost. A row with no debit lowers the balance
            ' by its credit and leaves the average unchanged.
            For Each row As DataRow In rowsTable.Rows
                Dim debit As Decimal = CurrencyCostDecimal(row("Currma")), credit As Decimal = CurrencyCostDecimal(row("Currda")), movement As Decimal = debit + credit
                Dim unitCost As Decimal = CurrencyCostDecimal(row("CurrCost"))
                If unitCost = 0 Then unitCost = CurrencyCostDecimal(row("CurrSarf"))
                If debit <> 0 Then
                    Dim previous As Decimal = balance
                    Dim value As Decimal = balance * average + movement * unitCost
                    balance += movement
                    If previous > 0 Then average = value / balance Else average = unitCost
                Else
                    balance += debit
                    balance -= credit
                End If
            Next
        End If
        Using command As New SqlCommand("UPDATE dbo.TblCurrency SET CurrCost=@cost,CurrMelsavel=@quantity WHERE CurrID=@currency", connection, transaction)
            command.Parameters.Add("@cost", SqlDbType.Decimal).Value = average
            command.Parameters.Add("@quantity", SqlDbType.Decimal).Value = balance
            command.Parameters.Add("@currency", SqlDbType.BigInt).Value = currID
            command.ExecuteNonQuery()
        End Using
    End Sub
    ''' <summary>
    ''' Treats Nothing and DBNull as 0, so blank amount or cost cells do not stop the calculation.
    ''' </summary>
    Private Shared Function CurrencyCostDecimal(ByVal value As Object) As Decimal
        If value IsNot Nothing AndAlso value IsNot DBNull.Value Then
            Return Convert.ToDecimal(value)
        Else
            Return 0D
        End If
    End Function
    ''' <summary>
    ''' Refreshes one item/store pair with 0 passed as the waiting invoice and sheet instead of a
    ''' real draft document. Item cost is refreshed by default.
    ''' </summary>
    Public Shared Sub RefreshStock(ByVal itemID As Long, ByVal storeID As Long,
                                   ByVal connection As SqlConnection,
                                   ByVal transaction As SqlTransaction,
                                   Optional ByVal refreshCost As Boolean = True)
        RefreshStockCore(itemID, storeID, connection, transaction, refreshCost, 0, 0)
    End Sub

    ''' <summary>
    ''' Refreshes item, store and expiry balances for every item named in candidates and returns
    ''' those item IDs in ascending order. Rows with a NULL or 0 ItemID are ignored, and a negative
    ''' ID throws. Stores come from cache rows, from movements with a valid store, from the
    ''' candidates themselves and, with allStores, from every store. A draft invoice and sheet are
    ''' counted only when includeDraft is True.
    ''' </summary>
    Public Shared Function RefreshStockScope(ByVal candidates As DataTable,
                                             ByVal connection As SqlConnection,
                                             ByVal transaction As SqlTransaction,
                                             Optional ByVal refreshCost As Boolean = False,
                                             Optional ByVal invoice As Long = 0,
                                             Optional ByVal sheet As Long = 0,
                                             Optional ByVal includeDraft As Boolean = False,
                                             Optional ByVal allStores As Boolean = False) As List(Of Long)
        RequireTransaction(connection, transaction)
        If candidates Is Nothing Then Throw New ArgumentNullException(NameOf(candidates))
        Dim changedItems As New SortedSet(Of Long)
        For Each row As DataRow In candidates.Rows
            Dim itemID As Long = If(row.IsNull("ItemID"), 0, Convert.ToInt64(row("ItemID")))
            If itemID = 0 Then Continue For
            If itemID < 0 Then Throw New InvalidOperationException(
                "أحد أصناف نطاق تحديث المخزون غير صالح؛ أعد تحميل المستند للمراجعة.")
            changedItems.Add(itemID)
        Next
        ' The whole item set goes to EnsureItems once, before any read. The movement source and
        ' the expiry probe are resolved once and reused for every item.
        SilaPostingLocks.EnsureItems(connection, transaction, changedItems)
        Dim movementSource As String = SilaInventoryEffectiveMovementProjection.ReadSource(connection, transaction)
        Dim expiryReady As Boolean = ExpiryStockReady(connection, transaction)
        ' For an empty set the classified-procedure probe is skipped. Both paths then do nothing,
        ' and an empty list is returned.
        Dim hasClassifiedStockOwner As Boolean = changedItems.Count > 0 AndAlso
                                                 ClassifiedStockInstalled(connection, transaction)

        ' The set-based path runs only when no classified stock procedure exists, the
        ' SetBasedStock switch is on, and the set-based routine does not find classified
        ' procedures. When that routine returns False it has written nothing yet, so the per-item
        ' loop below takes over.
        If changedItems.Count > 0 AndAlso Not hasClassifiedStockOwner AndAlso
           VelratoPostingPerformanceSwitches.SetBasedStock AndAlso
           RefreshStockScopeSetBased(changedItems, candidates, connection, transaction,
                                     invoice, sheet, includeDraft, allStores, movementSource, expiryReady) Then
            If refreshCost Then
                ' With BatchedCost, costs for all items are computed together. Otherwise each item
                ' is costed on its own, in ascending order.
                If VelratoPostingPerformanceSwitches.BatchedCost Then
                    RefreshStockCostBatch(changedItems, connection, transaction)
                Else
                    For Each item As Long In changedItems
                        RefreshStockCost(item, connection, transaction)
                    Next
                End If
            End If
            Return New List(Of Long)(changedItems)
        End If

        For Each item As Long In changedItems
            ' Each item is checked for counted movements that point at a store that does not exist
            ' before its balances are touched, which is why the calls below pass True for
            ' movementStoresValidated.
            ValidateStockMovementStores(item, connection, transaction,
                                        invoice, sheet, movementSource)
            Dim stores As New SortedSet(Of Long)
            ' {0} adds the cache-row hints chosen by SilaPostingLocks, {1} is the movement source,
            ' and {2} is the versioned hint for TblStore. Stores taken from movements must exist
            ' and be positive; @all=1 adds every store.
            Const StoreSql As String =
                "SELECT StoreID FROM dbo.TblStoreItem{0} WHERE ItemID=@item AND StoreID>0 " &
                "UNION SELECT h.StoreID FROM {1} h JOIN dbo.TblStore s{2} ON s.StoreID=h.StoreID AND " &
                "s.StoreID>0 WHERE h.ItemID=@item UNION SELECT StoreID FROM " &
                "dbo.TblStore WHERE @all=1 AND StoreID>0 ORDER BY StoreID"
            Dim sql As String = String.Format(StoreSql, SilaPostingLocks.OwnedRows(transaction, ""),
                                              movementSource, SilaPostingLocks.Versioned(transaction))
            ' An installed SilaClassifiedReadStockStores replaces the store-list query.
            sql = "IF OBJECT_ID(N'dbo.SilaClassifiedReadStockStores',N'P') IS NOT NULL " &
                  "EXEC dbo.SilaClassifiedReadStockStores @item,@all; ELSE " & sql
            Using storesReader As New SqlCommand(sql, connection, transaction)
                storesReader.Parameters.Add("@item", SqlDbType.BigInt).Value = item
                storesReader.Parameters.Add("@all", SqlDbType.Bit).Value = allStores
                Using reader As SqlDataReader = storesReader.ExecuteReader()
                    While reader.Read() : stores.Add(Convert.ToInt64(reader(0))) : End While
                End Using
            End Using
            ' Stores named in candidates are added even when there is no cache row or movement for
            ' them yet, so a store still gets a cache row when the item has never been stored
            ' there.
            For Each candidateRow As DataRow In candidates.Rows
                If Not candidateRow.IsNull("ItemID") AndAlso
                   Convert.ToInt64(candidateRow("ItemID")) = item AndAlso
                   Not candidateRow.IsNull("StoreID") AndAlso
                   Convert.ToInt64(candidateRow("StoreID")) > 0 Then stores.Add(Convert.ToInt64(candidateRow("StoreID")))
            Next
            ' Without includeDraft the draft pair is 0, so only posted documents count.
            Dim draftInvoice As Long = If(includeDraft, invoice, 0)
            Dim draftSheet As Long = If(includeDraft, sheet, 0)
            ' An item with no store at all only has its item total recomputed.
            If stores.Count = 0 Then RefreshGlobalStockBalance(item, connection, transaction, draftInvoice, draftSheet, movementSource)
            ' With several stores and no classified owner, one grouped command writes every store
            ' balance, and then expiry balances are refreshed store by store.
            If stores.Count > 1 AndAlso Not hasClassifiedStockOwner Then
                RefreshStoresGrouped(item, stores, connection, transaction, draftInvoice, draftSheet, movementSource)
                For Each store As Long In stores
                    RefreshExpiryStock(item, store, connection, transaction, draftInvoice, draftSheet, movementSource, expiryReady)
                Next
            Else
                ' Otherwise each store goes through RefreshStockCore. Only the first call
                ' recomputes ItemMelsavel; later calls pass itemTotalAlreadyRefreshed.
                Dim first As Boolean = True
                For Each store As Long In stores
                    RefreshStockCore(item, store, connection, transaction, False, draftInvoice, draftSheet, True, movementSource, expiryReady, Not first)
                    first = False
                Next
            End If
            ' Cost is refreshed once per item, after all of its stores.
            If refreshCost Then RefreshStockCost(item, connection, transaction)
        Next
        Return New List(Of Long)(changedItems)
    End Function
    ''' <summary>
    ''' Returns True once SilaClassifiedRefreshStockBalance exists. That positive answer is cached
    ''' and is not probed again.
    ''' </summary>
    Private Shared Function ClassifiedStockInstalled(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction) As Boolean
        Return SchemaProbePositive(connection, transaction, "ClassifiedStock",
            "SELECT CASE WHEN OBJECT_ID(N'dbo.SilaClassifiedRefreshStockBalance',N'P') IS NULL THEN 0 ELSE 1 END")
    End Function
    ''' <summary>
    ''' Writes ItemMelsavel and the StoreMelsavel of every given store for one item in a single
    ''' command. stores must hold at least one ID because First() supplies the first existence
    ''' check. Store IDs are pasted into the SQL as invariant digits. A store that does not exist,
    ''' or an item that is missing or deleted, throws 51000 and fails the whole batch inside the
    ''' caller's transaction.
    ''' </summary>
    Friend Shared Sub RefreshStoresGrouped(ByVal item As Long, ByVal stores As IEnumerable(Of Long),
                                           ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
                                           ByVal waitingInvoice As Long, ByVal waitingSheet As Long,
                                           ByVal movementSource As String)
        Dim csv As String = String.Join(",", stores.Select(Function(s) s.ToString(CultureInfo.InvariantCulture)))
        Dim storeCount As Integer = stores.Count()
        Dim movementScope As String = StockMovementScope(connection, transaction, movementSource)
        Dim firstStore As String = stores.First().ToString(CultureInfo.InvariantCulture)
        ' Order inside the batch: lock and check the first store, recompute the item total, check
        ' that all stores exist, sum per store into @balances (0 for stores with no movement and
        ' for ItemType 1 items), remove duplicate cache rows per store, then update existing
        ' TblStoreItem rows and insert the rest. For example, with stores 3 and 7 and movements
        ' only in 3, store 7 ends with a 0 row.
        Dim sql As String = "IF NOT EXISTS(SELECT 1 FROM dbo.TblStore WITH(UPDLOCK,HOLDLOCK) WHERE StoreID=" &
            firstStore & ") THROW 51000,N'المخزن غير موجود.',1; " &
            "UPDATE dbo.TblItem WITH(UPDLOCK,HOLDLOCK) SET ItemMelsavel=CASE WHEN ItemType=1 THEN 0 ELSE " &
            "ISNULL((SELECT SUM(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0))" & movementScope & "),0) END WHERE " &
            "ItemID=@item AND ISNULL(Del,0)<>1 OPTION (OPTIMIZE FOR (@item UNKNOWN)); IF @@ROWCOUNT<>1 " &
            "THROW 51000,N'الصنف غير موجود.',1; " &
            "IF (SELECT COUNT(*) FROM dbo.TblStore WITH(UPDLOCK,HOLDLOCK) WHERE StoreID IN(" & csv & "))<>" & storeCount.ToString(CultureInfo.InvariantCulture) &
            " THROW 51000,N'المخزن غير موجود.',1; " &
            "DECLARE @balances TABLE(StoreID bigint PRIMARY KEY,Balance decimal(18,3)); " &
            "INSERT @balances SELECT s.StoreID,0 FROM dbo.TblStore s WHERE s.StoreID IN(" & csv & "); " &
            "UPDATE b SET Balance=ISNULL(x.Balance,0) FROM @balances b JOIN " &
            "(SELECT h.StoreID,SUM(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0)) Balance" & movementScope &
            " AND h.StoreID IN(" & csv & ") GROUP BY h.StoreID) x ON x.StoreID=b.StoreID OPTION (OPTIMIZE FOR (@item UNKNOWN)); " &
            "IF EXISTS(SELECT 1 FROM dbo.TblItem WHERE ItemID=@item AND ItemType=1) UPDATE @balances SET Balance=0; " &
            "IF EXISTS(SELECT 1 FROM dbo.TblStoreItem WITH(UPDLOCK,HOLDLOCK) WHERE ItemID=@item AND StoreID IN(" & csv & ") GROUP BY StoreID HAVING COUNT(*)>1) BEGIN " &
            "DECLARE @repairStoreCaches nvarchar(max)=N';WITH duplicateCache AS (SELECT ROW_NUMBER() OVER(PARTITION BY StoreID ORDER BY ' + " &
            "CASE WHEN COL_LENGTH(N'dbo.TblStoreItem',N'IDNumber') IS NOT NULL THEN N'IDNumber' ELSE N'(SELECT NULL)' END + " &
            "N') AS duplicateOrdinal FROM dbo.TblStoreItem WITH(UPDLOCK,HOLDLOCK) WHERE ItemID=@cacheItem AND StoreID IN(" & csv & ")) " &
            "DELETE FROM duplicateCache WHERE duplicateOrdinal>1;'; EXEC sys.sp_executesql @repairStoreCaches,N'@cacheItem bigint',@cacheItem=@item; END; " &
            "UPDATE si SET StoreMelsavel=b.Balance FROM dbo.TblStoreItem si JOIN @balances b ON b.StoreID=si.StoreID " &
            "WHERE si.ItemID=@item; INSERT dbo.TblStoreItem(ItemID,StoreID,StoreMelsavel) SELECT @item,b.StoreID,b.Balance " &
            "FROM @balances b WHERE NOT EXISTS(SELECT 1 FROM dbo.TblStoreItem si WHERE si.ItemID=@item AND si.StoreID=b.StoreID);"
        ' @waitingInvoice and @waitingSheet feed the draft clause of the movement scope fragment.
        Using command As New SqlCommand(SilaPostingLocks.StockRefreshSql(transaction, sql), connection, transaction)
            command.Parameters.Add("@item", SqlDbType.BigInt).Value = item
            command.Parameters.Add("@waitingInvoice", SqlDbType.BigInt).Value = waitingInvoice
            command.Parameters.Add("@waitingSheet", SqlDbType.BigInt).Value = waitingSheet
            command.ExecuteNonQuery()
        End Using
    End Sub
    ''' <summary>
    ''' Comma list of IDs formatted with the invariant culture, for example 3 and 12 give "3,12". It
    ''' is used for the IN lists pasted into SQL.
    ''' </summary>
    Private Shared Function InvariantIdList(ByVal values As IEnumerable(Of Long)) As String
        Return String.Join(",", values.Select(Function(v) v.ToString(CultureInfo.InvariantCulture)))
    End Function

    ''' <summary>
    ''' Returns False only when the first chunk finds a classified procedure installed, before
    ''' anything has been written. True means every chunk was read and written.
    ''' </summary>
    Private Shared Function RefreshStockScopeSetBased(ByVal items As SortedSet(Of Long),
                                                      ByVal candidates As DataTable,
                                                      ByVal connection As SqlConnection,
                                                      ByVal transaction As SqlTransaction,
                                                      ByVal invoice As Long, ByVal sheet As Long,
                                                      ByVal includeDraft As Boolean, ByVal allStores As Boolean,
                                                      ByVal movementSource As String,
                                                      ByVal expiryReady As Boolean) As Boolean
        ' Groups candidate stores by item, keeping only positive stores of items in the set. Rows
        ' that lack either ID are skipped.
        Dim candidateStores As New Dictionary(Of Long, List(Of Long))
        For Each row As DataRow In candidates.Rows
            If row.IsNull("ItemID") OrElse row.IsNull("StoreID") Then Continue For
            Dim itemID As Long = Convert.ToInt64(row("ItemID"))
            Dim storeID As Long = Convert.ToInt64(row("StoreID"))
            If storeID <= 0 OrElse Not items.Contains(itemID) Then Continue For
            Dim values As List(Of Long) = Nothing
            If Not candidateStores.TryGetValue(itemID, values) Then
                values = New List(Of Long)
                candidateStores(itemID) = values
            End If
            values.Add(storeID)
        Next

        Dim ordered As List(Of Long) = items.ToList()
        For offset As Integer = 0 To ordered.Count - 1 Step SetBasedItemChunk
            Dim chunk As List(Of Long) = ordered.Skip(offset).Take(SetBasedItemChunk).ToList()
            Dim storesByItem As SortedDictionary(Of Long, SortedSet(Of Long)) = Nothing
            If Not ReadStockScopeSetBased(chunk, candidateStores, connection, transaction, invoice,
                                          sheet, allStores, movementSource, storesByItem) Then
                ' A False result on a later chunk cannot hand over to the per-item path, because
                ' earlier chunks are already written in this transaction, so it throws instead.
                If offset > 0 Then Throw New InvalidOperationException("تغير محرك المخزون أثناء الترصيد؛ أعد المحاولة.")
                Return False
            End If
            WriteStockScopeSetBased(chunk, storesByItem, connection, transaction,
                                    If(includeDraft, invoice, 0), If(includeDraft, sheet, 0),
                                    movementSource, expiryReady)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Runs one command with up to four result sets and fills map with the stores to refresh for
    ''' each item. Set 1 is 1 only when none of the three classified procedures exist; if it is 0
    ''' the method returns False and leaves map unset. Set 2 is the first counted movement, of an
    ''' item whose ItemType is not 1, that points at a store that does not exist; a row there
    ''' throws. Set 3 lists item/store pairs, and set 4 appears only with allStores.
    ''' </summary>
    Private Shared Function ReadStockScopeSetBased(ByVal chunk As List(Of Long),
                                                   ByVal candidateStores As Dictionary(Of Long, List(Of Long)),
                                                   ByVal connection As SqlConnection,
                                                   ByVal transaction As SqlTransaction,
                                                   ByVal invoice As Long, ByVal sheet As Long,
                                                   ByVal allStores As Boolean,
                                                   ByVal movementSource As String,
                                                   ByRef map As SortedDictionary(Of Long, SortedSet(Of Long))) As Boolean
        Dim inList As String = InvariantIdList(chunk)
        Dim versioned As String = SilaPostingLocks.Versioned(transaction)
        ' A quick scan of TblFatoraHaraka collects rows that have a quantity and no valid store.
        ' Only when it finds some does the full check run through the movement source and document
        ' filters. The ELSE branch returns an empty five-column set, so the result-set positions
        ' are the same either way.
        Dim sql As String = "SELECT CASE WHEN OBJECT_ID(N'dbo.SilaClassifiedReadStockStores',N'P') IS NULL " &
            "AND OBJECT_ID(N'dbo.SilaClassifiedRefreshStockBalance',N'P') IS NULL AND " &
            "OBJECT_ID(N'dbo.SilaClassifiedRefreshExpiryStock',N'P') IS NULL THEN 1 ELSE 0 END; " &
            "DECLARE @candidates TABLE(ItemID bigint NOT NULL,IDNumber bigint NOT NULL,PRIMARY KEY(ItemID,IDNumber)); " &
            "INSERT @candidates SELECT m.ItemID,m.IDNumber FROM dbo.TblFatoraHaraka m" & versioned &
            " WHERE m.ItemID IN(" & inList & ") AND (ISNULL(m.KmiaShra,0)<>0 OR ISNULL(m.KmiaPay,0)<>0) " &
            "AND NOT EXISTS(SELECT 1 FROM dbo.TblStore st" & versioned &
            " WHERE st.StoreID=m.StoreID AND st.StoreID>0); " &
            "IF EXISTS(SELECT 1 FROM @candidates) " &
            "SELECT TOP(1) h.IDNumber,h.FatoraID,h.DocumentType,ISNULL(h.StoreID,0) AS StoreID,h.ItemID FROM " & movementSource & " h JOIN dbo.TblFatora f" & versioned &
            " ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType JOIN dbo.TblSheet s" & versioned &
            " ON s.SheetID=h.DocumentType JOIN dbo.TblItem i" & versioned &
            " ON i.ItemID=h.ItemID LEFT JOIN dbo.TblStore st" & versioned &
            " ON st.StoreID=h.StoreID AND st.StoreID>0 WHERE h.ItemID IN(" & inList & ") AND " &
            "EXISTS(SELECT 1 FROM @candidates c WHERE c.ItemID=h.ItemID AND c.IDNumber=h.IDNumber) " &
            "AND ISNULL(i.ItemType,0)<>1 AND (ISNULL(f.DocumentWait,1)<>1 OR(f.FatoraID=@invoice AND " &
            "f.DocumentType=@sheet)) AND ISNULL(f.Del,0)<>1 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND " &
            "ISNULL(s.DocumentType,0) NOT IN(5,13,17,18) AND (ISNULL(h.KmiaShra,0)<>0 OR ISNULL(h.KmiaPay,0)<>0) " &
            "AND st.StoreID IS NULL ORDER BY h.ItemID,h.IDNumber ELSE SELECT CAST(NULL AS bigint)," &
            "CAST(NULL AS bigint),CAST(NULL AS bigint),CAST(NULL AS bigint),CAST(NULL AS bigint) WHERE 1=0; " &
            "SELECT ItemID,StoreID FROM dbo.TblStoreItem" & SilaPostingLocks.OwnedRows(transaction, "") &
            " WHERE ItemID IN(" & inList & ") AND StoreID>0 UNION " &
            "SELECT h.ItemID,h.StoreID FROM " & movementSource & " h JOIN dbo.TblStore s" & versioned &
            " ON s.StoreID=h.StoreID AND s.StoreID>0 WHERE h.ItemID IN(" & inList & ") " &
            "ORDER BY ItemID,StoreID" & If(allStores, "; SELECT StoreID FROM dbo.TblStore WHERE StoreID>0 ORDER BY StoreID", "")
        Dim storeMap As New SortedDictionary(Of Long, SortedSet(Of Long))
        ' Every chunk item gets an empty set up front, so items without stores still appear in the
        ' map. The set 3 lookup always finds a key because that query returns only chunk items.
        For Each item As Long In chunk : storeMap(item) = New SortedSet(Of Long) : Next
        Dim allGlobalStores As New List(Of Long)
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = 300
            command.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
            command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
            Using reader As SqlDataReader = command.ExecuteReader()
                reader.Read()
                If Convert.ToInt32(reader(0)) = 0 Then Return False
                reader.NextResult()
                If reader.Read() Then
                    Throw New InvalidOperationException("حركة المخزون رقم " & Convert.ToString(reader(0)) &
                        " للصنف " & Convert.ToString(reader(4)) & " في المستند " & Convert.ToString(reader(1)) &
                        " / الدفتر " & Convert.ToString(reader(2)) &
                        " مرتبطة بمخزن غير صالح (" & Convert.ToString(reader(3)) &
                        ")؛ صحح مخزن الحركة قبل الترصيد. لم يتم تغيير البيانات.")
                End If
                reader.NextResult()
                ' Set 3 pairs come from cache rows and from movements whose store exists.
                While reader.Read() : storeMap(Convert.ToInt64(reader(0))).Add(Convert.ToInt64(reader(1))) : End While
                If allStores Then
                    reader.NextResult()
                    While reader.Read() : allGlobalStores.Add(Convert.ToInt64(reader(0))) : End While
                End If
            End Using
        End Using
        ' Candidate stores and, with allStores, every store are merged in after the reads; the
        ' sorted sets drop duplicates.
        For Each item As Long In chunk
            Dim stores As List(Of Long) = Nothing
            If candidateStores.TryGetValue(item, stores) Then
                For Each store As Long In stores : storeMap(item).Add(store) : Next
            End If
            For Each store As Long In allGlobalStores : storeMap(item).Add(store) : Next
        Next
        map = storeMap
        Return True
    End Function

    ''' <summary>
    ''' Writes balances for one chunk in a single command. Every chunk item gets ItemMelsavel
    ''' recomputed. Item/store pairs from map get StoreMelsavel, and with expiryReady their expiry
    ''' balances too. The store checks and all pair work are emitted only when map holds at least
    ''' one pair.
    ''' </summary>
    Private Shared Sub WriteStockScopeSetBased(ByVal chunk As List(Of Long),
                                              ByVal map As SortedDictionary(Of Long, SortedSet(Of Long)),
                                              ByVal connection As SqlConnection,
                                              ByVal transaction As SqlTransaction,
                                              ByVal waitingInvoice As Long, ByVal waitingSheet As Long,
                                              ByVal movementSource As String,
                                              ByVal expiryReady As Boolean)
        Dim Culture As CultureInfo = CultureInfo.InvariantCulture
        Dim inList As String = InvariantIdList(chunk)
        ' itemsWithStores narrows the pair queries to items that have stores. storeUnion is the
        ' distinct store list for the existence check and the IN lists. mappingCount is the number
        ' of pairs.
        Dim itemsWithStores As List(Of Long) = (From pair In map Where pair.Value.Count > 0
                                                Select pair.Key).ToList()
        Dim storeUnion As New SortedSet(Of Long)
        Dim mappingCount As Integer = 0
        For Each pair In map
            For Each store As Long In pair.Value : storeUnion.Add(store) : mappingCount += 1 : Next
        Next

        Dim builder As New StringBuilder
        If mappingCount > 0 Then
            builder.Append("DECLARE @map TABLE(ItemID bigint NOT NULL,StoreID bigint NOT NULL,PRIMARY KEY(ItemID,StoreID)); ")
            Dim batch As Integer = 0
            For Each pair In map
                For Each store As Long In pair.Value
                    ' Pairs go into @map with at most 1000 rows per VALUES list, which is the
                    ' row-constructor limit in SQL Server. For example 2500 pairs give three
                    ' INSERTs of 1000, 1000 and 500 rows.
                    If batch = 0 Then builder.Append("INSERT @map(ItemID,StoreID) VALUES ") Else builder.Append(",")
                    builder.Append("(").Append(pair.Key.ToString(Culture)).Append(",").Append(store.ToString(Culture)).Append(")")
                    batch += 1
                    If batch = 1000 Then builder.Append("; ") : batch = 0
                Next
            Next
            If batch > 0 Then builder.Append("; ")
            ' Every store named by any pair is locked and counted. A count below storeUnion.Count
            ' means a store does not exist, and the batch throws.
            builder.Append("IF (SELECT COUNT(*) FROM dbo.TblStore WITH(UPDLOCK,HOLDLOCK) WHERE StoreID IN(").Append(InvariantIdList(storeUnion)).Append("))<>").Append(storeUnion.Count.ToString(Culture)).Append(" THROW 51000,N'المخزن غير موجود.',1; ")
        End If
        ' This scope covers every chunk item, including items that have no stores.
        Dim movementScope As String = StockMovementScopeFor(connection, transaction, movementSource, "h.ItemID IN(" & inList & ")")
        ' OUTPUT collects the updated items so the check below can tell when a chunk item is
        ' missing or marked deleted. For example, with 200 items and one deleted, @updated holds
        ' 199 rows and the batch throws.
        builder.Append("DECLARE @updated TABLE(ItemID bigint NOT NULL); ")
        builder.Append("UPDATE i SET ItemMelsavel=CASE WHEN i.ItemType=1 THEN 0 ELSE ISNULL(x.Balance,0) END " &
                       "OUTPUT inserted.ItemID INTO @updated ")
        ' The LEFT JOIN keeps items that have no counted movement and gives them 0. Items with no
        ' store mapping still get their ItemMelsavel recomputed here.
        builder.Append("FROM dbo.TblItem i WITH(UPDLOCK,HOLDLOCK) LEFT JOIN (SELECT h.ItemID,SUM(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0)) Balance").Append(movementScope).Append(" GROUP BY h.ItemID) x ON x.ItemID=i.ItemID ")
        builder.Append("WHERE i.ItemID IN(").Append(inList).Append(") AND ISNULL(i.Del,0)<>1; ")
        builder.Append("IF (SELECT COUNT(*) FROM @updated)<>").Append(chunk.Count.ToString(Culture)).Append(" OR (SELECT COUNT(DISTINCT ItemID) FROM @updated)<>").Append(chunk.Count.ToString(Culture)).Append(" THROW 51000,N'الصنف غير موجود.',1; ")

        If mappingCount > 0 Then
            Dim storesList As String = InvariantIdList(storeUnion)
            Dim itemsList As String = InvariantIdList(itemsWithStores)
            ' Pair balances are read using the narrower item list and only the stores in the
            ' union. Pairs with no movement keep the 0 inserted from @map, and pairs of ItemType 1
            ' items are reset to 0.
            Dim balanceMovementScope As String = StockMovementScopeFor(connection, transaction, movementSource, "h.ItemID IN(" & itemsList & ")")
            builder.Append("DECLARE @balances TABLE(ItemID bigint NOT NULL,StoreID bigint NOT NULL,Balance decimal(18,3),PRIMARY KEY(ItemID,StoreID)); ")
            builder.Append("INSERT @balances SELECT m.ItemID,m.StoreID,0 FROM @map m; ")
            builder.Append("UPDATE b SET Balance=ISNULL(x.Balance,0) FROM @balances b JOIN (SELECT h.ItemID,h.StoreID,SUM(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0)) Balance").Append(balanceMovementScope).Append(" AND h.StoreID IN(").Append(storesList).Append(") GROUP BY h.ItemID,h.StoreID) x ON x.ItemID=b.ItemID AND x.StoreID=b.StoreID OPTION (RECOMPILE); ")
            builder.Append("UPDATE b SET Balance=0 FROM @balances b WHERE EXISTS(SELECT 1 FROM dbo.TblItem t WHERE t.ItemID=b.ItemID AND t.ItemType=1); ")
            ' Duplicate cache rows are collapsed per item and store before the update, using the
            ' same repair as StoreBalanceCacheRepairSql but over the whole chunk. The dynamic
            ' statement repeats the literal IN lists because it cannot see the outer batch's
            ' variables.
            builder.Append("IF EXISTS(SELECT 1 FROM dbo.TblStoreItem WITH(UPDLOCK,HOLDLOCK) WHERE ItemID IN(").Append(itemsList).Append(") AND StoreID IN(").Append(storesList).Append(") GROUP BY ItemID,StoreID HAVING COUNT(*)>1) BEGIN ")
            builder.Append("DECLARE @repairStoreCaches nvarchar(max)=N';WITH duplicateCache AS (SELECT ROW_NUMBER() OVER(PARTITION BY ItemID,StoreID ORDER BY ' + ")
            builder.Append("CASE WHEN COL_LENGTH(N'dbo.TblStoreItem',N'IDNumber') IS NOT NULL THEN N'IDNumber' ELSE N'(SELECT NULL)' END + ")
            builder.Append("N') AS duplicateOrdinal FROM dbo.TblStoreItem WITH(UPDLOCK,HOLDLOCK) WHERE ItemID IN(").Append(itemsList).Append(") AND StoreID IN(").Append(storesList).Append(")) DELETE FROM duplicateCache WHERE duplicateOrdinal>1;'; ")
            builder.Append("EXEC sys.sp_executesql @repairStoreCaches; END; ")
            ' Existing pairs are updated first and the rest are inserted, so after the batch each
            ' mapped pair has one cache row.
            builder.Append("UPDATE si SET StoreMelsavel=b.Balance FROM dbo.TblStoreItem si JOIN @balances b ON b.ItemID=si.ItemID AND b.StoreID=si.StoreID; ")
            builder.Append("INSERT dbo.TblStoreItem(ItemID,StoreID,StoreMelsavel) SELECT b.ItemID,b.StoreID,b.Balance FROM @balances b WHERE NOT EXISTS(SELECT 1 FROM dbo.TblStoreItem si WHERE si.ItemID=b.ItemID AND si.StoreID=b.StoreID) ORDER BY b.ItemID,b.StoreID; ")

            If expiryReady Then
                ' Unlike store cache rows, duplicated expiry rows for a mapped pair and date are
                ' not repaired; the batch throws instead.
                builder.Append("IF EXISTS(SELECT 1 FROM dbo.TblSlahiaDate WITH(UPDLOCK,HOLDLOCK) WHERE ItemID IN(").Append(itemsList).Append(") AND StoreID IN(").Append(storesList).Append(") AND EXISTS(SELECT 1 FROM @map m WHERE m.ItemID=TblSlahiaDate.ItemID AND m.StoreID=TblSlahiaDate.StoreID) GROUP BY ItemID,StoreID,SlahiaDate HAVING COUNT(*)>1) THROW 51000,N'يوجد تكرار في رصيد صلاحية الصنف؛ يلزم مراجعته قبل الترحيل.',1; ")
                builder.Append("DECLARE @dates TABLE(ItemID bigint NOT NULL,StoreID bigint NOT NULL,SlahiaDate date NOT NULL,Balance decimal(18,3),PRIMARY KEY(ItemID,StoreID,SlahiaDate)); ")
                ' Dates come from existing expiry rows and from dated movements, limited to mapped
                ' pairs. A date with no counted movement gets 0, and ItemType 1 items get 0 on
                ' every date. The draft clause uses the same @waitingInvoice and @waitingSheet as
                ' the other sums.
                builder.Append("INSERT @dates SELECT d.ItemID,d.StoreID,d.SlahiaDate,CASE WHEN EXISTS(SELECT 1 FROM dbo.TblItem WHERE ItemID=d.ItemID AND ItemType=1) THEN 0 ELSE ISNULL(a.Balance,0) END FROM ")
                builder.Append("(SELECT ItemID,StoreID,SlahiaDate FROM dbo.TblSlahiaDate WHERE ItemID IN(").Append(itemsList).Append(") AND StoreID IN(").Append(storesList).Append(") AND SlahiaDate IS NOT NULL UNION SELECT ItemID,StoreID,SlahiaDate FROM ").Append(movementSource).Append(" d0 WHERE ItemID IN(").Append(itemsList).Append(") AND StoreID IN(").Append(storesList).Append(") AND SlahiaDate IS NOT NULL)d ")
                builder.Append("JOIN @map m ON m.ItemID=d.ItemID AND m.StoreID=d.StoreID ")
                builder.Append("LEFT JOIN (SELECT h.ItemID,h.StoreID,h.SlahiaDate,SUM(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0)) Balance FROM ").Append(movementSource).Append(" h JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType JOIN dbo.TblSheet s ON s.SheetID=h.DocumentType WHERE h.ItemID IN(").Append(itemsList).Append(") AND h.StoreID IN(").Append(storesList).Append(") AND h.SlahiaDate IS NOT NULL AND (ISNULL(f.DocumentWait,1)<>1 OR(f.FatoraID=@waitingInvoice AND f.DocumentType=@waitingSheet)) AND ISNULL(f.Del,0)<>1 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(s.DocumentType,0) NOT IN(5,13,17,18) ").Append("GROUP BY h.ItemID,h.StoreID,h.SlahiaDate)a ON a.ItemID=d.ItemID AND a.StoreID=d.StoreID AND a.SlahiaDate=d.SlahiaDate; ")
                builder.Append("UPDATE r SET SlahiaMelsavel=d.Balance FROM dbo.TblSlahiaDate r JOIN @dates d ON d.ItemID=r.ItemID AND d.StoreID=r.StoreID AND d.SlahiaDate=r.SlahiaDate; ")
                builder.Append("INSERT dbo.TblSlahiaDate(ItemID,StoreID,SlahiaDate,SlahiaMelsavel) SELECT d.ItemID,d.StoreID,d.SlahiaDate,d.Balance FROM @dates d WHERE NOT EXISTS(SELECT 1 FROM dbo.TblSlahiaDate r WHERE r.ItemID=d.ItemID AND r.StoreID=d.StoreID AND r.SlahiaDate=d.SlahiaDate) ORDER BY d.ItemID,d.StoreID,d.SlahiaDate;")
            End If
        End If

        Using command As New SqlCommand(SilaPostingLocks.StockRefreshSql(transaction, builder.ToString()), connection, transaction)
            command.CommandTimeout = 300
            command.Parameters.Add("@waitingInvoice", SqlDbType.BigInt).Value = waitingInvoice
            command.Parameters.Add("@waitingSheet", SqlDbType.BigInt).Value = waitingSheet
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Throws for the lowest-numbered counted movement of the item that has a quantity but no
    ''' existing positive store, and does nothing when there is none. A quick scan of
    ''' TblFatoraHaraka first collects suspect rows. Only if it finds some does the full check run
    ''' through the movement source with the same document filters as the balance sums, so movements
    ''' on uncounted documents or on ItemType 1 items do not block. invoice and sheet let the draft
    ''' being posted count.
    ''' </summary>
    Private Shared Sub ValidateStockMovementStores(ByVal item As Long, ByVal connection As SqlConnection,
                                                  ByVal transaction As SqlTransaction,
                                                  ByVal invoice As Long, ByVal sheet As Long,
                                                  Optional ByVal movementSource As String = Nothing)
        Dim versionedJoins As String = SilaPostingLocks.Versioned(transaction)
        Dim sql As String = "DECLARE @candidates TABLE(IDNumber bigint PRIMARY KEY); " &
                            "INSERT @candidates SELECT m.IDNumber " &
                            "FROM dbo.TblFatoraHaraka m" & versionedJoins &
                            " WHERE m.ItemID=@item AND (ISNULL(m.KmiaShra,0)<>0 OR ISNULL(m.KmiaPay,0)<>0) " &
                            "AND NOT EXISTS(SELECT 1 FROM dbo.TblStore st" & versionedJoins &
                            " WHERE st.StoreID=m.StoreID AND st.StoreID>0); " &
                            "IF EXISTS(SELECT 1 FROM @candidates) " &
                            "SELECT TOP(1) h.IDNumber,h.FatoraID,h.DocumentType,ISNULL(h.StoreID,0) AS StoreID " &
                            "FROM " & (If(movementSource, SilaInventoryEffectiveMovementProjection.ReadSource(connection, transaction))) & " h " &
                            "JOIN dbo.TblFatora f" & versionedJoins &
                            " ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType " &
                            "JOIN dbo.TblSheet s" & versionedJoins &
                            " ON s.SheetID=h.DocumentType " &
                            "JOIN dbo.TblItem i" & versionedJoins &
                            " ON i.ItemID=h.ItemID " &
                            "LEFT JOIN dbo.TblStore st" & versionedJoins &
                            " ON st.StoreID=h.StoreID AND st.StoreID>0 " &
                            "WHERE h.ItemID=@item AND h.IDNumber IN(SELECT IDNumber FROM @candidates) " &
                            "AND ISNULL(i.ItemType,0)<>1 " &
                            "AND (ISNULL(f.DocumentWait,1)<>1 OR(f.FatoraID=@invoice AND f.DocumentType=@sheet)) " &
                            "AND ISNULL(f.Del,0)<>1 AND ISNULL(s.StopFatoraHaraka,0)<>1 " &
                            "AND ISNULL(s.DocumentType,0) NOT IN(5,13,17,18) " &
                            "AND (ISNULL(h.KmiaShra,0)<>0 OR ISNULL(h.KmiaPay,0)<>0) " &
                            "AND st.StoreID IS NULL ORDER BY h.IDNumber"
        Using command As New SqlCommand(sql, connection, transaction)
            command.Parameters.Add("@item", SqlDbType.BigInt).Value = item
            command.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
            command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
            Using reader As SqlDataReader = command.ExecuteReader()
                If reader.Read() Then
                    Throw New InvalidOperationException("حركة المخزون رقم " & Convert.ToString(reader(0)) & " للصنف " & item.ToString() & " في المستند " & Convert.ToString(reader(1)) & " / الدفتر " & Convert.ToString(reader(2)) & " مرتبطة بمخزن غير صالح (" & Convert.ToString(reader(3)) & ")؛ صحح مخزن الحركة قبل الترصيد. لم يتم تغيير البيانات.")
                End If
            End Using
        End Using
    End Sub
    Private Shared Function StockMovementScope(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, Optional ByVal movementSource As String = Nothing) As String
        Return StockMovementScopeFor(connection, transaction, movementSource, "h.ItemID=@item")
    End Function

    Private Shared Function StockMovementScopeFor(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
                                                  ByVal movementSource As String,
                                                  ByVal itemPredicate As String) As String
        Dim versioned As String = SilaPostingLocks.Versioned(transaction)
        Return " FROM " & (If(movementSource, SilaInventoryEffectiveMovementProjection.ReadSource(connection, transaction))) & " h JOIN dbo.TblFatora f" & versioned &
                " ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType JOIN dbo.TblSheet s" & versioned &
                " ON s.SheetID=h.DocumentType WHERE " & itemPredicate &
                " AND (ISNULL(f.DocumentWait,1)<>1 OR(f.FatoraID=@waitingInvoice AND f.DocumentType=@waitingSheet)) AND " &
                "ISNULL(f.Del,0)<>1 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(s.DocumentType,0) NOT IN(5,13,17,18)"
    End Function
    ''' <summary>
    ''' Refreshes only ItemMelsavel for an item that has no stores.
    ''' </summary>
    Private Shared Sub RefreshGlobalStockBalance(ByVal item As Long, ByVal connection As SqlConnection,
                                                 ByVal transaction As SqlTransaction,
                                                 ByVal invoice As Long, ByVal sheet As Long,
                                                 Optional ByVal movementSource As String = Nothing)
        ' The classified procedure is called with store 0. Otherwise only TblItem is updated, and
        ' a missing or deleted item throws 51000.
        Using zero As New SqlCommand("IF OBJECT_ID(N'dbo.SilaClassifiedRefreshStockBalance',N'P') IS NOT NULL " &
                                      "EXEC dbo.SilaClassifiedRefreshStockBalance @item,0,@waitingInvoice,@waitingSheet; " &
                                      "ELSE BEGIN UPDATE dbo.TblItem WITH(UPDLOCK,HOLDLOCK) SET ItemMelsavel=CASE WHEN " &
                                      "ItemType=1 THEN 0 ELSE ISNULL((SELECT SUM(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0))" &
                                      StockMovementScope(connection, transaction, movementSource) & "),0) END WHERE ItemID=@item AND " &
                                      "ISNULL(Del,0)<>1 OPTION (OPTIMIZE FOR (@item UNKNOWN)); " &
                                      "IF @@ROWCOUNT<>1 THROW 51000,N'الصنف غير موجود.',1; END;", connection, transaction)
            zero.Parameters.Add("@item", SqlDbType.BigInt).Value = item
            zero.Parameters.Add("@waitingInvoice", SqlDbType.BigInt).Value = invoice
            zero.Parameters.Add("@waitingSheet", SqlDbType.BigInt).Value = sheet
            zero.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Counts one waiting document in the balances, so both its invoice and its sheet must be
    ''' positive. Item cost is not refreshed.
    ''' </summary>
    Public Shared Sub RefreshStockIncludingDraft(ByVal itemID As Long, ByVal storeID As Long,
                                                 ByVal connection As SqlConnection,
                                                 ByVal transaction As SqlTransaction,
                                                 ByVal invoice As Long, ByVal sheet As Long)
        If invoice <= 0 OrElse sheet <= 0 _
            Then Throw New ArgumentException("هوية المستند مطلوبة لحساب رصيده المؤقت.")
        RefreshStockCore(itemID, storeID, connection, transaction, False, invoice, sheet)
    End Sub

    ''' <summary>
    ''' Refreshes one item/store pair. It validates movement stores unless the caller already did,
    ''' and it updates ItemMelsavel unless itemTotalAlreadyRefreshed is set. It then writes the store
    ''' balance and the expiry balances, and finally the cost when asked. Both IDs must be positive.
    ''' </summary>
    Private Shared Sub RefreshStockCore(ByVal itemID As Long, ByVal storeID As Long,
                                        ByVal connection As SqlConnection,
                                        ByVal transaction As SqlTransaction, ByVal refreshCost As Boolean,
                                        ByVal waitingInvoice As Long, ByVal waitingSheet As Long,
                                        Optional ByVal movementStoresValidated As Boolean = False,
                                        Optional ByVal movementSource As String = Nothing,
                                        Optional ByVal expiryReady As Boolean? = Nothing,
                                        Optional ByVal itemTotalAlreadyRefreshed As Boolean = False)
        RequireTransaction(connection, transaction)
        If itemID <= 0 OrElse storeID <= 0 Then _
            Throw New ArgumentException("الصنف والمخزن مطلوبان لتحديث المخزون.")
        ' Resolves the movement source once when the caller did not, so validation, the balance
        ' batch and the expiry refresh all read the same source.
        If movementSource Is Nothing Then movementSource = SilaInventoryEffectiveMovementProjection.ReadSource(connection, transaction)
        If Not movementStoresValidated Then
            ValidateStockMovementStores(itemID, connection, transaction,
                                        waitingInvoice, waitingSheet, movementSource)
        End If
        ' Item-wide filter; the store balance appends AND h.StoreID=@store to it.
        Dim movementFilter As String = StockMovementScope(connection, transaction, movementSource)
        ' ItemType 1 items end with 0 in both ItemMelsavel and the store balance. After the
        ' duplicate repair the UPDATE hits at most one row, and when it hits none the pair is
        ' inserted. For example a new pair with 12 bought and 5 sold gets one row holding 7.
        Dim sql As String = "IF NOT EXISTS(SELECT 1 FROM dbo.TblStore WITH(UPDLOCK,HOLDLOCK) WHERE StoreID=@store) THROW 51000,N'المخزن غير موجود.',1; " &
                            If(itemTotalAlreadyRefreshed, "",
                               "UPDATE dbo.TblItem WITH(UPDLOCK,HOLDLOCK) SET ItemMelsavel=CASE WHEN ItemType=1 THEN 0 ELSE ISNULL((SELECT SUM(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0))" & movementFilter & "),0) END WHERE " &
                               "ItemID=@item AND ISNULL(Del,0)<>1 OPTION (OPTIMIZE FOR (@item UNKNOWN)); " &
                               "IF @@ROWCOUNT<>1 THROW 51000,N'الصنف غير موجود.',1; ") &
                            "DECLARE @balance decimal(18,3); SELECT @balance=ISNULL(SUM(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0)),0)" & movementFilter & " AND h.StoreID=@store OPTION (OPTIMIZE FOR (@item UNKNOWN)); " &
                            "IF EXISTS(SELECT 1 FROM dbo.TblItem WHERE ItemID=@item AND ItemType=1) SET @balance=0; " &
                            StoreBalanceCacheRepairSql &
                            "UPDATE dbo.TblStoreItem SET StoreMelsavel=@balance WHERE ItemID=@item AND StoreID=@store; " &
                            "IF @@ROWCOUNT=0 INSERT dbo.TblStoreItem(ItemID,StoreID,StoreMelsavel) VALUES(@item,@store,@balance);"
        ' An installed SilaClassifiedRefreshStockBalance replaces the whole inline batch. It is
        ' called even when itemTotalAlreadyRefreshed is set.
        sql = "IF OBJECT_ID(N'dbo.SilaClassifiedRefreshStockBalance',N'P') IS NOT NULL " &
              "EXEC dbo.SilaClassifiedRefreshStockBalance @item,@store,@waitingInvoice,@waitingSheet; ELSE BEGIN " & sql & " END;"
        Using command As New SqlCommand(SilaPostingLocks.StockRefreshSql(transaction, sql), connection, transaction)
            command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemID
            command.Parameters.Add("@store", SqlDbType.BigInt).Value = storeID
            command.Parameters.Add("@waitingInvoice", SqlDbType.BigInt).Value = waitingInvoice
            command.Parameters.Add("@waitingSheet", SqlDbType.BigInt).Value = waitingSheet
            command.ExecuteNonQuery()
        End Using
        ' Expiry balances follow the store balance and use the same draft pair. A Nothing
        ' expiryReady is resolved by the schema probe.
        RefreshExpiryStock(itemID, storeID, connection, transaction, waitingInvoice, waitingSheet, movementSource, expiryReady)
        If refreshCost Then RefreshStockCost(itemID, connection, transaction)
    End Sub
    Private Shared Sub RefreshStockCost(ByVal itemID As Long, ByVal connection As SqlConnection,
                                        ByVal transaction As SqlTransaction)
        Using serviceCostCommand As New SqlCommand("UPDATE dbo.TblItem SET ItemCost=0 WHERE ItemID=@item AND ItemType=1; " &
                                                   "SELECT @@ROWCOUNT", connection, transaction)
            serviceCostCommand.Parameters.Add("@item", SqlDbType.BigInt).Value = itemID
            If Convert.ToInt32(serviceCostCommand.ExecuteScalar()) > 0 Then Return
        End Using

        Dim costAsSarShra As Boolean = False
        ' The flag is read from the CostAsSarShra column of ProgDr when both the row and the
        ' column exist; any non-zero value turns it on. Otherwise it stays False.
        If ProgDr IsNot Nothing AndAlso
           ProgDr.Table.Columns.Contains("CostAsSarShra") Then _
            costAsSarShra = OBJ.ToDec(ProgDr("CostAsSarShra"), Nothing) <> 0
        Dim result As SilaItemCostCalculationResult = SilaItemCostService.Calculate(connection, transaction,
                                                   itemID, costAsSarShra)
        If Not result.Success Then Throw New InvalidOperationException(result.ErrorMessage)
        If Not result.HasCostSource Then Return

        ' The cost is bound as decimal(21,6).
        Using updateCommand As New SqlCommand("UPDATE dbo.TblItem SET ItemCost=@cost WHERE ItemID=@item", connection, transaction)
            updateCommand.Parameters.Add("@item", SqlDbType.BigInt).Value = itemID
            Dim parameter As SqlParameter = updateCommand.Parameters.Add("@cost", SqlDbType.Decimal)
            parameter.Precision = 21
            parameter.Scale = 6
            parameter.Value = result.Cost
            updateCommand.ExecuteNonQuery()
        End Using
    End Sub
    ''' <summary>
    ''' Batch form of RefreshStockCost. ItemType 1 items are zeroed in chunks of 2000 IDs, so 4500
    ''' items take three updates, and the remaining items are costed with one CalculateMany call.
    ''' Any failed result throws before the single batch write, so no calculated cost from this call
    ''' is written.
    ''' </summary>
    Private Shared Sub RefreshStockCostBatch(ByVal items As IEnumerable(Of Long),
                                             ByVal connection As SqlConnection,
                                             ByVal transaction As SqlTransaction)
        Dim ordered As List(Of Long) = items.Distinct().OrderBy(Function(i) i).ToList()
        If ordered.Count = 0 Then Return
        Dim serviceItems As New HashSet(Of Long)
        For offset As Integer = 0 To ordered.Count - 1 Step 2000
            Dim text As String = String.Join(",", ordered.Skip(offset).Take(2000).Select(Function(i) i.ToString(CultureInfo.InvariantCulture)))
            Using command As New SqlCommand("DECLARE @svc TABLE(ItemID bigint NOT NULL); " &
                                                   "UPDATE dbo.TblItem SET ItemCost=0 OUTPUT inserted.ItemID INTO @svc " &
                                                   "WHERE ItemID IN(" & text & ") AND ItemType=1; SELECT ItemID FROM @svc;", connection, transaction)
                Using reader As SqlDataReader = command.ExecuteReader()
                    While reader.Read() : serviceItems.Add(Convert.ToInt64(reader(0))) : End While
                End Using
            End Using
        Next
        Dim costAsSarShra As Boolean = False
        If ProgDr IsNot Nothing AndAlso
           ProgDr.Table.Columns.Contains("CostAsSarShra") Then _
            costAsSarShra = OBJ.ToDec(ProgDr("CostAsSarShra"), Nothing) <> 0
        ' Items zeroed above are excluded. When every item was ItemType 1, nothing more runs.
        Dim productionItems As List(Of Long) = ordered.Where(Function(i) Not serviceItems.Contains(i)).ToList()
        If productionItems.Count = 0 Then Return
        Dim results As Dictionary(Of Long, SilaItemCostCalculationResult) =
            SilaItemCostService.CalculateMany(connection, transaction, productionItems,
                                              costAsSarShra, Nothing)
        Dim values As New List(Of KeyValuePair(Of Long, Decimal))
        For Each item As Long In productionItems
            Dim result As SilaItemCostCalculationResult = Nothing
            If Not results.TryGetValue(item, result) Then Exit For
            If Not result.Success Then Throw New InvalidOperationException(result.ErrorMessage)
            If result.HasCostSource Then values.Add(New KeyValuePair(Of Long, Decimal)(item, result.Cost))
        Next
        If values.Count > 0 Then SilaItemCostService.WriteItemCostsBatch(connection, transaction, values, False)
    End Sub

    ''' <summary>
    ''' Returns True only when the expiry table exists and movement rows carry SlahiaDate. The
    ''' answer is cached once it is positive.
    ''' </summary>
    Private Shared Function ExpiryStockReady(ByVal connection As SqlConnection,
                                              ByVal transaction As SqlTransaction) As Boolean
        Return SchemaProbePositive(connection, transaction, "ExpiryStock",
            "SELECT CASE WHEN OBJECT_ID(N'dbo.TblSlahiaDate',N'U') IS NOT NULL AND " &
            "COL_LENGTH(N'dbo.TblFatoraHaraka',N'SlahiaDate') IS NOT NULL THEN 1 ELSE 0 END")
    End Function

    ''' <summary>
    ''' Rebuilds the per-date balances of one item/store pair, and throws instead of repairing when
    ''' a date has duplicate rows. Dates are the union of existing rows and dated movements, each
    ''' summed with the same document filters as the store balance. A date with no counted movement
    ''' gets 0: existing rows on two dates plus movements of +10 and -3 on the first give 7 and 0.
    ''' ItemType 1 items get 0 on every date.
    ''' </summary>
    Private Shared Sub RefreshExpiryStock(ByVal itemID As Long, ByVal storeID As Long,
                                          ByVal connection As SqlConnection,
                                          ByVal transaction As SqlTransaction,
                                          ByVal waitingInvoice As Long,
                                          ByVal waitingSheet As Long,
                                          Optional ByVal movementSource As String = Nothing,
                                          Optional ByVal expiryReady As Boolean? = Nothing)
        ' A Nothing expiryReady falls back to the cached schema probe. Without the expiry schema
        ' nothing is written.
        If Not (If(expiryReady, ExpiryStockReady(connection, transaction))) Then Exit Sub
        Dim movementTable As String = If(movementSource, SilaInventoryEffectiveMovementProjection.ReadSource(connection, transaction))
        Dim sql As String = "IF EXISTS(SELECT SlahiaDate FROM dbo.TblSlahiaDate WITH(UPDLOCK,HOLDLOCK) " &
                            "WHERE ItemID=@item AND StoreID=@store GROUP BY SlahiaDate HAVING " &
                            "COUNT(*)>1) THROW 51000,N'يوجد تكرار في رصيد صلاحية الصنف؛ يلزم مراجعته قبل الترحيل.',1; " &
                            "DECLARE @dates TABLE(SlahiaDate date PRIMARY KEY,Balance decimal(18,3)); " &
                            "INSERT @dates SELECT d.SlahiaDate,CASE WHEN EXISTS(SELECT 1 FROM dbo.TblItem WHERE ItemID=@item" &
                            " AND ItemType=1) THEN 0 ELSE ISNULL(a.Balance,0) END FROM " &
                            "(SELECT SlahiaDate FROM dbo.TblSlahiaDate WHERE ItemID=@item AND StoreID=@store " &
                            "AND SlahiaDate IS NOT NULL UNION SELECT SlahiaDate FROM " & movementTable &
                            " d0 WHERE ItemID=@item AND StoreID=@store " &
                            "AND SlahiaDate IS NOT NULL)d OUTER APPLY(SELECT SUM(ISNULL(h.KmiaShra,0)-" &
                            "ISNULL(h.KmiaPay,0)) Balance FROM " & movementTable & " h JOIN dbo.TblFatora f ON " &
                            "f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType JOIN dbo.TblSheet s ON " &
                            "s.SheetID=h.DocumentType WHERE h.ItemID=@item AND h.StoreID=@store AND " &
                            "h.SlahiaDate=d.SlahiaDate AND (ISNULL(f.DocumentWait,1)<>1 OR(f.FatoraID=@waitingInvoice " &
                            "AND f.DocumentType=@waitingSheet)) AND " &
                            "ISNULL(f.Del,0)<>1 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND " &
                            "ISNULL(s.DocumentType,0) NOT IN(5,13,17,18))a; " &
                            "UPDATE r SET SlahiaMelsavel=d.Balance FROM dbo.TblSlahiaDate r JOIN @dates d ON " &
                            "d.SlahiaDate=r.SlahiaDate WHERE r.ItemID=@item AND r.StoreID=@store; " &
                            "INSERT dbo.TblSlahiaDate(ItemID,StoreID,SlahiaDate,SlahiaMelsavel) SELECT @item,@store," &
                            "d.SlahiaDate,d.Balance FROM @dates d WHERE NOT EXISTS(SELECT 1 FROM dbo.TblSlahiaDate r " &
                            "WHERE r.ItemID=@item AND r.StoreID=@store AND r.SlahiaDate=d.SlahiaDate);"
        ' An installed SilaClassifiedRefreshExpiryStock replaces the inline batch and receives the
        ' same four values.
        sql = "IF OBJECT_ID(N'dbo.SilaClassifiedRefreshExpiryStock',N'P') IS NOT NULL " &
              "EXEC dbo.SilaClassifiedRefreshExpiryStock @item,@store,@waitingInvoice,@waitingSheet; ELSE BEGIN " & sql & " END;"
        Using command As New SqlCommand(SilaPostingLocks.StockRefreshSql(transaction, sql), connection, transaction)
            command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemID
            command.Parameters.Add("@store", SqlDbType.BigInt).Value = storeID
            command.Parameters.Add("@waitingInvoice", SqlDbType.BigInt).Value = waitingInvoice
            command.Parameters.Add("@waitingSheet", SqlDbType.BigInt).Value = waitingSheet
            command.ExecuteNonQuery()
        End Using
    End Sub
    ''' <summary>
    ''' Rounds to four decimals away from zero, then requires a value in (0, 99999999999999.9999],
    ''' which fits the decimal(18,4) parameters. caption names the field in the error message. For
    ''' example 1.23455 becomes 1.2346, while 0.00004 rounds to 0 and throws.
    ''' </summary>
    Private Shared Function RecipeQuantity(ByVal value As Decimal, ByVal caption As String) As Decimal
        Dim result As Decimal = Decimal.Round(value, 4, MidpointRounding.AwayFromZero)
        If result <= 0 OrElse result > 99999999999999.9999D _
            Then Throw New ArgumentException(caption & " يجب أن تكون موجبة وفي حدود دقة الكمية.")
        Return result
    End Function

    ''' <summary>
    ''' Returns the unit's factor for the item and passes the item's ItemType back through itemType.
    ''' The unit and item rows are locked until commit. A unit of another item, a deleted item or a
    ''' NULL factor throws, and so does a factor of 0 or less, since SaveRecipe divides and
    ''' multiplies by it.
    ''' </summary>
    Private Shared Function RecipeUnitFactor(ByVal connection As SqlConnection,
                                             ByVal transaction As SqlTransaction, ByVal itemID As Long,
                                             ByVal unitID As Long, ByRef itemType As Long) As Decimal
        Using command As New SqlCommand("SELECT u.UnitKmia,ISNULL(i.ItemType,0) FROM dbo.TblUnity u WITH(UPDLOCK,HOLDLOCK) " &
                                        "JOIN dbo.TblItem i WITH(UPDLOCK,HOLDLOCK) ON i.ItemID=u.ItemID " &
                                        "WHERE u.ItemID=@item AND u.UnitID=@unit AND ISNULL(i.Del,0)<>1", connection, transaction)
            command.Parameters.Add("@item", SqlDbType.BigInt).Value = itemID
            command.Parameters.Add("@unit", SqlDbType.BigInt).Value = unitID
            Using reader As SqlDataReader = command.ExecuteReader()
                If Not reader.Read() OrElse reader.IsDBNull(0) Then _
                    Throw New ArgumentException("الوحدة لا تخص الصنف أو الصنف غير متاح.")
                Dim factor As Decimal = Convert.ToDecimal(reader(0))
                If factor <= 0 Then Throw New ArgumentException("معامل تحويل الوحدة يجب أن يكون أكبر من صفر.")
                itemType = Convert.ToInt64(reader(1))
                Return factor
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Binds a decimal(18,4) parameter, matching the range that RecipeQuantity enforces.
    ''' </summary>
    Private Shared Sub RecipeDecimal(ByVal command As SqlCommand, ByVal name As String, ByVal value As Decimal)
        Dim parameter As SqlParameter = command.Parameters.Add(name, SqlDbType.Decimal)
        parameter.Precision = 18
        parameter.Scale = 4
        parameter.Value = value
    End Sub

    ''' <summary>
    ''' Replaces the component list of productID in one serializable transaction. Each input row
    ''' needs ItemID, UnitID and EnterKmia, may carry IDNumber, and must name a distinct item whose
    ''' type is not 1. Rows matched to stored ones are updated, the rest are inserted, and stored
    ''' rows no longer named are deleted. beforeCommit runs last, inside the transaction.
    ''' </summary>
    Public Shared Sub SaveRecipe(ByVal connectionString As String, ByVal productID As Long,
                                 ByVal productUnitID As Long, ByVal productQuantity As Decimal,
                                 ByVal rows As DataTable, Optional ByVal beforeCommit As Action = Nothing)
        If productID <= 0 OrElse productUnitID <= 0 OrElse rows Is Nothing _
            Then Throw New ArgumentException("بيانات التركيبة غير صالحة.")
        productQuantity = RecipeQuantity(productQuantity, "كمية المنتج")
        For Each columnName As String In {"ItemID", "UnitID", "EnterKmia"}
            If Not rows.Columns.Contains(columnName) Then Throw New ArgumentException("عمود التركيبة غير موجود: " & columnName)
        Next
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Dim productType As Long
                Dim productFactor As Decimal = RecipeUnitFactor(connection, transaction, productID, productUnitID, productType)
                ' The product item must have ItemType 3; any other type throws before anything is
                ' written.
                If productType <> 3 Then Throw New ArgumentException("يجب أن يكون صنف التركيبة من نوع منتج.")
                ' Quantities are per product unit. productQuantity 12 with a product factor of 6
                ' gives 2. A component entered as 3 with a unit factor of 4 then gets ItemQuantity
                ' 3 / 2 = 1.5 and BaseQuantity 1.5 * 4 = 6.
                Dim productUnitQuantity As Decimal = productQuantity / productFactor

                Dim existing As New DataTable
                Using command As New SqlCommand("SELECT IDNumber,ItemID,UnitID FROM dbo.TblTarkeba WITH(UPDLOCK,HOLDLOCK) " &
                                                "WHERE MontajID=@product", connection, transaction)
                    command.Parameters.Add("@product", SqlDbType.BigInt).Value = productID
                    Using adapter As New SqlDataAdapter(command) : adapter.Fill(existing) : End Using
                End Using
                Dim existingByID As New Dictionary(Of Long, DataRow)
                Dim existingByItem As New Dictionary(Of Long, DataRow)
                For Each row As DataRow In existing.Rows
                    Dim id As Long = Convert.ToInt64(row("IDNumber"))
                    Dim item As Long = Convert.ToInt64(row("ItemID"))
                    ' Stored rows are indexed by ID and by item. Two stored rows for one item
                    ' would make matching by item ambiguous, so the save stops.
                    If existingByItem.ContainsKey(item) Then _
                        Throw New InvalidOperationException("التركيبة الحالية تحتوي على صنف مكرر؛ يلزم مراجعته قبل تعديلها.")
                    existingByID.Add(id, row) : existingByItem.Add(item, row)
                Next

                Dim lines As New List(Of RecipeLine)
                Dim seenItems As New HashSet(Of Long)
                Dim keptIDs As New HashSet(Of Long)
                For Each row As DataRow In rows.Rows
                    If row.RowState = DataRowState.Deleted Then Continue For
                    Dim line As New RecipeLine With {
                        .ItemID = Convert.ToInt64(row("ItemID")),
                        .UnitID = Convert.ToInt64(row("UnitID")),
                        .Entered = RecipeQuantity(Convert.ToDecimal(row("EnterKmia")), "كمية مكون التركيبة")}
                    ' seenItems rejects a second input row for the same item, which keeps the
                    ' by-item matching below one-to-one.
                    If line.ItemID <= 0 OrElse line.UnitID <= 0 OrElse
                       Not seenItems.Add(line.ItemID) Then _
                        Throw New ArgumentException("صنف التركيبة غير صالح أو مكرر.")
                    Dim unitFactor As Decimal = RecipeUnitFactor(connection, transaction, line.ItemID, line.UnitID, line.ItemType)
                    If line.ItemType = 1 Then Throw New ArgumentException("لا يمكن إضافة صنف خدمي إلى التركيبة.")
                    line.ItemQuantity = RecipeQuantity(line.Entered / productUnitQuantity, "نسبة مكون التركيبة")
                    line.BaseQuantity = RecipeQuantity((line.Entered / productUnitQuantity) * unitFactor, "كمية المكون الأساسية")

                    Dim current As DataRow = Nothing
                    ' An input ID must be a stored row of this product with the same item. An
                    ' input row without an ID that names an item already in the recipe takes that
                    ' row's ID, so the stored row is updated instead of a second one being added.
                    If rows.Columns.Contains("IDNumber") AndAlso Not row.IsNull("IDNumber") AndAlso
                       Convert.ToInt64(row("IDNumber")) > 0 Then
                        line.ID = Convert.ToInt64(row("IDNumber"))
                        If Not existingByID.TryGetValue(line.ID, current) OrElse
                           Convert.ToInt64(current("ItemID")) <> line.ItemID Then _
                            Throw New InvalidOperationException("سطر التركيبة تغير أو لا يخص هذا المنتج؛ أعد تحميل التركيبة.")
                    ElseIf existingByItem.TryGetValue(line.ItemID, current) Then
                        line.ID = Convert.ToInt64(current("IDNumber"))
                    End If
                    If line.ID > 0 Then keptIDs.Add(line.ID)
                    lines.Add(line)
                Next
                ' This is checked after the loop, so a table whose rows are all deleted is
                ' rejected too.
                If lines.Count = 0 Then Throw New ArgumentException("التركيبة لا تحتوي على أصناف.")

                For Each line As RecipeLine In lines
                    ' Updates also require the stored ItemID to match and throw 51000 when no row
                    ' changed. Every line is written with the product quantity and product unit,
                    ' so those values change on all rows together.
                    Dim sql As String = If(line.ID > 0,
                        "UPDATE dbo.TblTarkeba SET MontajKmia=@quantity,MontajUnitID=@productUnit,UnitID=@unit," &
                        "EnterKmia=@entered,ItemKmia=@itemQuantity,Kmia=@baseQuantity,ItemType=@type " &
                        "WHERE IDNumber=@id AND MontajID=@product AND ItemID=@item; " &
                        "IF @@ROWCOUNT<>1 THROW 51000,N'سطر التركيبة غير موجود.',1;",
                        "INSERT dbo.TblTarkeba(MontajID,MontajKmia,MontajUnitID,ItemID,UnitID,EnterKmia,ItemKmia,Kmia,ItemType) " &
                        "VALUES(@product,@quantity,@productUnit,@item,@unit,@entered,@itemQuantity,@baseQuantity,@type)")
                    Using command As New SqlCommand(sql, connection, transaction)
                        command.Parameters.Add("@id", SqlDbType.BigInt).Value = line.ID
                        command.Parameters.Add("@product", SqlDbType.BigInt).Value = productID
                        command.Parameters.Add("@productUnit", SqlDbType.BigInt).Value = productUnitID
                        command.Parameters.Add("@item", SqlDbType.BigInt).Value = line.ItemID
                        command.Parameters.Add("@unit", SqlDbType.BigInt).Value = line.UnitID
                        command.Parameters.Add("@type", SqlDbType.BigInt).Value = line.ItemType
                        RecipeDecimal(command, "@quantity", productQuantity)
                        RecipeDecimal(command, "@entered", line.Entered)
                        RecipeDecimal(command, "@itemQuantity", line.ItemQuantity)
                        RecipeDecimal(command, "@baseQuantity", line.BaseQuantity)
                        command.ExecuteNonQuery()
                    End Using
                Next
                ' Stored rows that no input line kept are removed.
                For Each id As Long In existingByID.Keys
                    If keptIDs.Contains(id) Then Continue For
                    Using command As New SqlCommand("DELETE dbo.TblTarkeba WHERE IDNumber=@id AND MontajID=@product", connection, transaction)
                        command.Parameters.Add("@id", SqlDbType.BigInt).Value = id
                        command.Parameters.Add("@product", SqlDbType.BigInt).Value = productID
                        command.ExecuteNonQuery()
                    End Using
                Next
                If beforeCommit IsNot Nothing Then beforeCommit()
                transaction.Commit()
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' One validated input row. ID is 0 for a new row, ItemType is filled in by RecipeUnitFactor,
    ''' and the quantities are already rounded by RecipeQuantity.
    ''' </summary>
    Private NotInheritable Class RecipeLine
        Public ID As Long, ItemID As Long, UnitID As Long, Entered As Decimal,
               ItemQuantity As Decimal, BaseQuantity As Decimal, ItemType As Long
    End Class
End Class
