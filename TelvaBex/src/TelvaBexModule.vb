' Holds application-wide state and helpers; as a VB module, its members are reachable without
' qualification. These include settings fields, user and branch properties that forward to
' SilaExecutionUserContext.Current, and routines that recompute account totals from TblQaid
' journal lines. The public balance wrappers copy OBJ's connection string on the calling thread
' and queue the work with Task.Run. That work ends in RefreshAccountOneFormula or the batched
' RefreshAccountsOneFormula, both of which retry deadlocks, and failures in queued work reach the
' user only through ShowMessage. Other helpers build currency-balance SQL, resolve exchange rates,
' post currency-difference settlement lines, log user history, describe grid filters and read
' BioTime payroll totals from SQL Server or PostgreSQL.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Management
Imports System.Text.RegularExpressions
Imports DevExpress.XtraCharts.Native
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports MessagingToolkit.QRCode.Codec
Imports Newtonsoft.Json
Imports System.Globalization

Module TelvaBexModule

    ''' <summary>
    ''' Product-facing company name for Telvabex.
    ''' </summary>
    Public Const VelratoCompanyName As String = "شركة سيلا للتكنولوجيا"

    ''' <summary>
    ''' Formal identity used on Telvabex/report covers.
    ''' </summary>
    Public Const VelratoReportIdentityText As String = "نظام سيلا لإدارة الحسابات - شركة سيلا للتكنولوجيا"

    Private myCulture As Object

    ''' <summary>
    ''' Read once from Application.ProductVersion when the module is first used; SetUserHistory and
    ''' CaptureUserHistoryEntry stamp it as the version number on every history row they build.
    ''' </summary>
    Public TelvaBexVersion As String = Application.ProductVersion
    Public TelvaBexVersionDate As String = "2026-09-02"

    Public VelratoName = "Velrato"
    Public PelvatixName = "Pelvatix"
    Public SystemTypeName = ""
    Public SystemTypeText = ""
    Public SystemTypeText2 = ""
    Public ServerConnectionString = ""
    Public ServerName = ""
    Public UserID = ""
    Public UserPassword = ""
    Public DataBaseName = ""

    ''' <summary>
    ''' These fields copy My.Settings values once, when the module initializes, so later changes to
    ''' the settings are not seen unless code assigns the fields again. Like the fields above that
    ''' are declared without an As clause, they are typed Object.
    ''' </summary>
    Public AccessPort = My.Settings.AccessPort
    Public SharingPath = My.Settings.SharingPath ' مسار الملفات التي سيتم رفعها الى مجلد المشاركة على الخادمات
    Public Company_db = My.Settings.Company_db 'اسم الشركة
    Public SkipUpdate = My.Settings.SkipUpdate
    Public IsMainServer = My.Settings.IsMainServer

    Public Property CurrentBranchID As Long
        Get
            ' These properties hold no state of their own; they read and write
            ' SilaExecutionUserContext.Current.
            Return SilaExecutionUserContext.Current.CurrentBranchID
        End Get
        Set(value As Long)
            SilaExecutionUserContext.Current.CurrentBranchID = value
        End Set
    End Property

    Public Property CurrentBranchName As String
        Get
            Return SilaExecutionUserContext.Current.CurrentBranchName
        End Get
        Set(value As String)
            ' A Nothing branch name is stored as an empty string, so a value set through this
            ' property never reads back as Nothing.
            SilaExecutionUserContext.Current.CurrentBranchName = If(value, "")
        End Set
    End Property

    Public DefultDataBaseName = ""

    ''' <summary>
    ''' Shared data-access object. The Queue and Sync balance wrappers only copy its connection
    ''' string and give each background job its own SilaDataAccess or SqlConnection, while the
    ''' Select and currency query helpers run directly on OBJ.
    ''' </summary>
    Public OBJ As New SilaDataAccess
    Public ERR As String = "" 'رسالة الخطأ
    Public ProgSerialNo As Object = ""
    Public IsOldDataBase = False
    Public IsUpdated As Boolean = False
    Public TreeDr As DataRow
    Public TreeDt As New DataTable

    Public AllowSkipAgreament = False
    ''' <summary>
    ''' Taken from the current culture's short date pattern when the module initializes; it is not
    ''' re-read if the culture changes later.
    ''' </summary>
    Public SysDateFormat = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern

    ''' <summary>
    ''' Typed Object because it has no As clause; IsSystemCurrency, settlement posting and
    ''' CalcCurrCost pass it through OBJ.ToDec before comparing or storing it.
    ''' </summary>
    Public SysCurrID = 0
    Public SysCurrName = ""
    Public SysDefultUnity = ""
    Public IsSysMultiCurr = False
    Public UserDefultLanguage As Object = ""

    Public Sheet_FatoraID_QRCode As String = ""

    Public SysCompanyName As String = ""
    Public SelectedVisitFatra As String = ""
    Public KeyTimers As New Dictionary(Of String, (System.Windows.Forms.Timer, DateTime))

    ''' <summary>
    ''' Posts the message box with BeginInvoke onto the thread that owns the first open form, so
    ''' background tasks can call it; the call returns at once without waiting for the box to close.
    ''' With no open form the message is dropped silently. The icon is always Error, whatever the
    ''' title says.
    ''' </summary>
    Sub ShowMessage(text As String, title As String)
        If Application.OpenForms.Count > 0 Then
            Application.OpenForms(0).BeginInvoke(Sub()
                                                     XtraMessageBox.Show(text, title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                                 End Sub)
        End If
    End Sub

    ''' <summary>
    ''' Deletes bottom-up: files in this folder first, then each subfolder recursively, and the
    ''' folder itself last, because Directory.Delete without the recursive flag fails on a folder
    ''' that is not empty. A path that does not exist is a no-op. An exception from a locked or
    ''' read-only file propagates and leaves the tree partly deleted.
    ''' </summary>
    Sub DeleteDirectory(ByVal path As String)
        If Directory.Exists(path) Then
            Dim files() As String = Directory.GetFiles(path)
            For Each filePath As String In files
                File.Delete(filePath)
            Next
            Dim directories() As String = Directory.GetDirectories(path)
            For Each subDirectory As String In directories
                DeleteDirectory(subDirectory)
            Next
            Directory.Delete(path)
        End If
    End Sub

    ''' <summary>
    ''' Refreshes one account balance through SilaInventoryAtomicOperations.RefreshAccount, retrying on deadlocks.
    ''' </summary>
    Friend Sub RefreshAccountOneFormula(treeID As Long, operationConnectionString As String)
        ' Ids of zero or below are ignored, which lets callers such as SetTreeMelsavelByQaid_Core
        ' pass a zero TreeID without raising an error.
        If treeID > 0 Then
            Dim attempt As Integer = 0
            ' Retry loop for SQL Server deadlocks (error 1205). The filter accepts the error while
            ' attempt is 3 or less, so attempts 1, 2 and 3 sleep 100 ms and retry, and a deadlock
            ' on attempt 4 propagates to the caller. Each attempt opens a fresh connection and
            ' transaction, so nothing from a failed attempt carries over.
            Do
                attempt += 1
                Try
                    Using connection As New SqlConnection(operationConnectionString)
                        connection.Open()
                        ' The refresh runs inside one ReadCommitted transaction that is committed
                        ' only after RefreshAccount returns. If any other exception escapes,
                        ' disposing the uncommitted transaction rolls it back.
                        Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                            Try
                                SilaInventoryAtomicOperations.RefreshAccount(treeID, connection, transaction)
                                transaction.Commit()
                            Catch ex As SqlException When ex.Number = 51000
                                transaction.Rollback()
                            End Try
                        End Using
                    End Using
                Catch ex As SqlException When ex.Number = 1205 AndAlso Not attempt > 3
                    Threading.Thread.Sleep(100)
                    Continue Do
                End Try
                ' Reached after a commit or a handled 51000; only the retried deadlock path skips
                ' it, through Continue Do.
                Exit Do
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Refreshes many account balances in chunks of 500 accounts.
    ''' </summary>
    Friend Sub RefreshAccountsOneFormulaChunked(accounts As IEnumerable(Of Long), operationConnectionString As String)
        If accounts IsNot Nothing Then
            ' The SortedSet drops duplicates and ids of zero or below and yields the rest in
            ' ascending order, so an input of 7, 3, 7, 0 becomes 3, 7.
            Dim uniqueAccounts As New SortedSet(Of Long)
            For Each account As Long In accounts
                If account > 0 Then uniqueAccounts.Add(account)
            Next

            ' Each chunk becomes one command with one parameter per account, so 500 keeps every
            ' batch well below SQL Server's limit of 2,100 parameters per request. For 1,203
            ' distinct accounts this makes calls of 500, 500 and 203. Each call is its own
            ' transaction, so a failure in a later chunk leaves the earlier chunks committed.
            Dim chunk As New List(Of Long)(500)
            For Each account As Long In uniqueAccounts
                chunk.Add(account)
                If chunk.Count = 500 Then
                    RefreshAccountsOneFormula(chunk, operationConnectionString)
                    chunk.Clear()
                End If
            Next

            ' Sends the last partial chunk. When the count is an exact multiple of 500, the chunk
            ' is already empty here and nothing extra is sent.
            If chunk.Count > 0 Then
                RefreshAccountsOneFormula(chunk, operationConnectionString)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Refreshes several account balances in one batch and one transaction, retrying on deadlocks.
    ''' </summary>
    Friend Sub RefreshAccountsOneFormula(accounts As IEnumerable(Of Long), operationConnectionString As String)
        If accounts IsNot Nothing Then
            ' Applies the same normalization as the chunked caller, so direct callers may pass
            ' unsorted or repeated ids; an input with no positive id sends nothing to the server.
            Dim uniqueAccounts As New SortedSet(Of Long)
            For Each account As Long In accounts
                If account > 0 Then uniqueAccounts.Add(account)
            Next

            If uniqueAccounts.Count <> 0 Then
                Dim attempt As Integer = 0
                Do
                    attempt += 1
                    Try
                        Using connection As New SqlConnection(operationConnectionString)
                            connection.Open()
                            Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                                Using command As SqlCommand = connection.CreateCommand()
                                    command.Transaction = transaction
                                    ' Builds one T-SQL batch with a TRY/CATCH block per account,
                                    ' each bound to its own parameter @a0, @a1 and so on; for
                                    ' accounts 5 and 9 the batch holds two blocks with @a0=5 and
                                    ' @a1=9. Each CATCH swallows error 51000 so the next account
                                    ' still runs. Any other error is rethrown, which aborts the
                                    ' batch before Commit and rolls back every account in it.
                                    Dim batch As New System.Text.StringBuilder
                                    Dim index As Integer = 0
                                    For Each account As Long In uniqueAccounts
                                        batch.Append("BEGIN TRY " + SilaInventoryAtomicOperations.RefreshAccountSql("@a" & index, False, False) + " END TRY BEGIN CATCH IF ERROR_NUMBER()<>51000 THROW; END CATCH; ")
                                        command.Parameters.Add("@a" & index, SqlDbType.BigInt).Value = account
                                        index += 1
                                    Next
                                    command.CommandText = batch.ToString()
                                    command.ExecuteNonQuery()
                                End Using
                                transaction.Commit()
                            End Using
                        End Using
                    Catch ex As SqlException When ex.Number = 1205 AndAlso Not attempt > 3
                        Threading.Thread.Sleep(100)
                        Continue Do
                    End Try
                    Exit Do
                Loop
            End If
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the authoritative account balance through SilaInventoryAtomicOperations.RefreshAccount (S-C310).
    ''' </summary>
    Friend Sub SetTreeMelsavel_Core(TreeID As Long, operationConnectionString As String, Optional requireSuccessfulSql As Boolean = False)
        ' Delegates to RefreshAccountOneFormula, so ids of zero or below do nothing and deadlocks
        ' are retried there.
        RefreshAccountOneFormula(TreeID, operationConnectionString)
    End Sub

    <Obsolete("S-C310: use RefreshAccountOneFormula (VelratoInventoryAtomicOperations.RefreshAccount).")>
    Friend Sub SetTreeMelsavel_Legacy(TreeID As Long, operationConnectionString As String, Optional requireSuccessfulSql As Boolean = False)
        ' Works on its own SilaDataAccess bound to the given connection string, disposed in
        ' Finally, instead of the shared OBJ.
        Dim _OBJ As New SilaDataAccess
        _OBJ.SQLconn.ConnectionString = operationConnectionString

        Try
            Dim sql As String = ""

            Dim retryCount As Integer = 0
            Const maxRetries As Integer = 3

            Dim sqlResult As String = ""

            Do
                Try
                    retryCount += 1
                    sqlResult = ""

                    ' --- Step 1: Update the total balance in TblTree based on the total from TblQaid
                    Dim updateTreeMelsavelSql As String = "UPDATE TblTree WITH (ROWLOCK, UPDLOCK) SET TreeMelsavel=(SELECT SUM(ma-da) AS TreeMelsavel FROM TblQaid WHERE QaidID<>0 AND TreeID=" & TreeID & " AND DocumentWait<>1 AND Del<>1) WHERE TreeID=" & TreeID

                    ' --- Step 2: Set any NULL values in TreeMelsavel to 0
                    Const updateNullMelsavelSql As String = "UPDATE TblTree SET TreeMelsavel=0 WHERE TreeMelsavel IS NULL"

                    ' With requireSuccessfulSql, both statements go in one SqlCommandBatch, and
                    ' any returned text becomes the error that the final check throws. Otherwise
                    ' each statement runs through SqlCommand with False, and the returned text
                    ' collects in sqlResult only; in that mode it does not reach the final check.
                    If requireSuccessfulSql Then
                        sqlResult = _OBJ.SqlCommandBatch({updateTreeMelsavelSql, updateNullMelsavelSql})
                    Else
                        sqlResult += _OBJ.SqlCommand(updateTreeMelsavelSql, False)
                        sqlResult += vbNewLine + _OBJ.SqlCommand(updateNullMelsavelSql, False)
                    End If

                    If requireSuccessfulSql Then sql = sqlResult

                    Exit Do

                Catch ex As SqlException
                    ' retryCount is incremented before each attempt, so deadlocks on attempts 1 to
                    ' 3 sleep 100 ms and loop again. A fourth deadlock, or any other SqlException,
                    ' is rethrown.
                    If ex.Number = 1205 AndAlso retryCount <= maxRetries Then
                        Threading.Thread.Sleep(100)
                    Else
                        sql = sqlResult
                        Throw
                    End If
                End Try
            Loop

            ' --- Final Check ---
            ' We check if the `sql` variable contains any error message from the SqlCommand function.
            If sql.Trim <> "" Then
                Throw New Exception(sql)
            End If

            Return ' Success

        Catch ex As Exception
            ' Every failure, including the final-check text and any SqlException, leaves the
            ' method as a plain Exception that carries only the original message.
            Throw New Exception(ex.Message)
        Finally
            _OBJ.SQLconn.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Sets the account balance (TblTree) in a separate task.
    ''' </summary>
    Sub SetTreeMelsavel(_TreeID As Long)
        ' The returned Task is discarded, so the caller continues while the refresh runs. The
        ' connection string is read from OBJ now, on the calling thread, so later changes to OBJ
        ' do not affect the queued work.
        QueueTreeMelsavelForConnection(_TreeID, OBJ.SQLconn.ConnectionString)
    End Sub

    Friend Function QueueTreeMelsavelForConnection(treeID As Long,
                                                 operationConnectionString As String) As Task

        ' The task body catches everything and reports it through ShowMessage, so the returned
        ' Task always completes without a fault. Awaiting it, as SetTreeMelsavel_Async does, waits
        ' for the refresh but never observes its errors.
        Return Task.Run(Sub()
                            Try
                                SetTreeMelsavel_Core(treeID, operationConnectionString)
                            Catch ex As Exception
                                ShowMessage(ex.Message, "خطأ في دالة ترصيد الحسابات")
                            End Try

                        End Sub)
    End Function
    ''' <summary>
    ''' Sets both account balance (TblTree) and journal balance (TblQaid) in a separate task.
    ''' </summary>
    Public Sub SetTreeMelsavelByQaid(_QaidID As Long)
        ' The returned Task is discarded here as well. The queued core runs with waitForUpdates
        ' False, so it starts one further task per account instead of refreshing the accounts
        ' itself.
        QueueTreeMelsavelByQaidForConnection(_QaidID, OBJ.SQLconn.ConnectionString)
    End Sub

    Friend Function QueueTreeMelsavelByQaidForConnection(qaidID As Long,
                                                       operationConnectionString As String) As Task

        Return Task.Run(Sub()
                            Try
                                ' With waitForUpdates False, this task ends once it has read the
                                ' journal's accounts and queued their refreshes, before those
                                ' refreshes have finished.
                                SetTreeMelsavelByQaid_Core(qaidID, False, operationConnectionString)
                            Catch ex As Exception
                                ShowMessage(ex.Message, "خطأ في دالة ترصيد الحسابات والقيود")
                            End Try

                        End Sub)
    End Function
    ''' <summary>
    ''' Sets both account balance (TblTree) and journal balance (TblQaid) and waits for completion.
    ''' </summary>
    Public Sub SetTreeMelsavelByQaidSync(_QaidID As Long)
        ' Runs on the calling thread with waitForUpdates True. Every account of the journal is
        ' refreshed in one batch before the method returns, and exceptions reach the caller
        ' instead of a message box.
        SetTreeMelsavelByQaid_Core(_QaidID, True, OBJ.SQLconn.ConnectionString)
    End Sub

    ''' <summary>
    ''' This overload joins the caller's open connection and transaction. The journal refresh
    ''' commits or rolls back with the caller's work, and no retry or message handling happens here.
    ''' </summary>
    Public Sub SetTreeMelsavelByQaidSync(qaidID As Long,
                                      connection As SqlConnection,
                                      transaction As SqlTransaction)
        SilaInventoryAtomicOperations.RefreshJournal(qaidID, connection, transaction)
    End Sub

    ''' <summary>
    ''' Refreshes one account inside the caller's transaction, without the deadlock retry of
    ''' RefreshAccountOneFormula; the caller owns commit and rollback.
    ''' </summary>
    Public Sub RecalculateTreeBalanceInTransaction(treeID As Long,
                                                   connection As SqlConnection,
                                                   transaction As SqlTransaction)
        SilaInventoryAtomicOperations.RefreshAccount(treeID, connection, transaction)
    End Sub

    ''' <summary>
    ''' Same pattern for an item's stock in one store; the trailing True is passed to RefreshStock
    ''' unchanged.
    ''' </summary>
    Public Sub RefreshInventoryItemInTransaction(itemID As Long,
                                                 storeID As Long,
                                                 connection As SqlConnection,
                                                 transaction As SqlTransaction)
        SilaInventoryAtomicOperations.RefreshStock(itemID, storeID, connection, transaction, True)
    End Sub

    Friend Sub SetTreeMelsavelByQaid_Core(_QaidID As Long,
                                       waitForUpdates As Boolean,
                                       operationConnectionString As String,
                                       Optional requireSuccessfulSql As Boolean = False)
        ' Uses a private SilaDataAccess bound to the given connection string. The Using block
        ' disposes that connection when the method ends, including on an exception.
        Dim _OBJ As New SilaDataAccess
        _OBJ.SQLconn.ConnectionString = operationConnectionString

        Using _OBJ.SQLconn
            Dim ErrCount As Integer = 0
            ' Reads one TreeID per journal line of the QaidID. A Nothing table is treated as a
            ' read failure and thrown before any refresh starts.
            Dim ProjectedTreeMelsavel As System.Data.DataTable = _OBJ.GetDataTable("SELECT TreeID FROM TblQaid WHERE QaidID= " & _QaidID)
            If IsNothing(ProjectedTreeMelsavel) Then Throw New Exception("خـطـأ فـي تـعـديـل رصـيد الـحسـاب")

            Dim affectedTreeIDs As New HashSet(Of Long)
            Dim pollutionFreeTreeIDs As New List(Of Long)
            ' Each distinct TreeID is handled once, because HashSet.Add returns False for repeats.
            ' A zero TreeID sets ErrCount but still reaches the refresh routines, which skip ids
            ' of zero or below. For lines with TreeIDs 12, 40, 12 and 0, the accounts 12, 40 and 0
            ' are collected and the warning below is raised.
            For i As Integer = 0 To ProjectedTreeMelsavel.Rows.Count - 1
                Dim treeID As Long = _OBJ.ToDec(ProjectedTreeMelsavel.Rows(i).Item("TreeID"))
                If treeID = 0 Then ErrCount = 1
                If affectedTreeIDs.Add(treeID) Then
                    If waitForUpdates Then
                        pollutionFreeTreeIDs.Add(treeID)
                    Else
                        ' In the non-waiting mode each account gets its own background task and
                        ' transaction. Their completion order is not fixed, and this method
                        ' returns before they finish.
                        QueueTreeMelsavelForConnection(treeID, operationConnectionString)
                    End If
                End If
            Next

            ' In the waiting mode, all collected accounts go through one RefreshAccountsOneFormula
            ' call, meaning one batch and one transaction, with the same deadlock retry.
            If waitForUpdates Then
                RefreshAccountsOneFormula(pollutionFreeTreeIDs, operationConnectionString)
            End If

            ' The warning about a zero TreeID is shown only when User converts to a non-zero
            ' number. It is posted through ShowMessage and does not stop the method.
            If OBJ.ToDec(User) <> 0 Then
                If IsNothing(ProjectedTreeMelsavel) OrElse ErrCount = 1 Then
                    ShowMessage("يوجد خطأ في ملف الحسابات, يجب الإتصال بمسـؤول النظـام", "خـطـأ")
                End If
            End If
        End Using

    End Sub

    Private Sub SetTreeCurrSarf_Core(SelectedTreeID As Integer,
                                     operationConnectionString As String,
                                     Optional requireSuccessfulSql As Boolean = False)
        ' A non-zero id refreshes just that account through RefreshAccountOneFormula and returns.
        If SelectedTreeID <> 0 Then
            RefreshAccountOneFormula(SelectedTreeID, operationConnectionString)
            Return
        End If

        Dim treeIDs As New List(Of Long)

        ' For id 0, the TreeIDs of every TblTree row are read first, in ascending order and
        ' skipping NULLs. The reader's connection is closed before any refresh starts.
        Using connection As New SqlConnection(operationConnectionString)
            connection.Open()
            Using command As New SqlCommand("SELECT TreeID FROM dbo.TblTree ORDER BY TreeID", connection)
                Using reader As SqlDataReader = command.ExecuteReader
                    While reader.Read
                        If Not reader.IsDBNull(0) Then treeIDs.Add(Convert.ToInt64(reader(0)))
                    End While
                End Using
            End Using
        End Using

        ' Each account then gets its own connection, transaction and deadlock retry. An exception
        ' stops the loop, leaving the accounts already processed committed and the rest untouched.
        For Each treeID As Long In treeIDs
            RefreshAccountOneFormula(treeID, operationConnectionString)
        Next
    End Sub

    <Obsolete("S-C310: use RefreshAccountOneFormula (VelratoInventoryAtomicOperations.RefreshAccount).")>
    Private Sub SetTreeCurrSarf_Legacy(SelectedTreeID As Integer,
                                       operationConnectionString As String,
                                       Optional requireSuccessfulSql As Boolean = False)
        Dim _OBJ As New SilaDataAccess
        _OBJ.SQLconn.ConnectionString = operationConnectionString
        Using _OBJ.SQLconn

            Dim Qry = ""
            ' Qry is appended as-is to both the TblTree select and the DELETE built later, so an
            ' id of 0 selects and deletes across all accounts.
            If SelectedTreeID <> 0 Then Qry = " AND TreeID=" & SelectedTreeID


            ' OPTIMIZATION: Batch SQL queries 
            Dim dataSets() As String = {
                "SELECT TreeID FROM TblTree WHERE TreeID=TreeID " & Qry,
                "SELECT * FROM TblCurrency",
                "SELECT TreeCostID FROM TblTreeCost"
            }

            ' Only the requireSuccessfulSql path loads the three result sets in one round trip
            ' through VelratoReadOnlyDataLoader. Otherwise ds is Nothing and each table is read
            ' separately through _OBJ.GetDataTable; a Using block over Nothing simply skips
            ' disposal.
            Using ds = If(requireSuccessfulSql,
                          VelratoReadOnlyDataLoader.ExecuteDataSetBatchWithConnection(dataSets, 0, operationConnectionString, Nothing),
                          Nothing)
                Dim treeTable = If(ds Is Nothing, _OBJ.GetDataTable(dataSets(0)), ds.Tables(0))
                Dim CurrencyDT = If(ds Is Nothing, _OBJ.GetDataTable(dataSets(1)), ds.Tables(1))
                Dim TreeCostDT = If(ds Is Nothing, _OBJ.GetDataTable(dataSets(2)), ds.Tables(2))

                ' Adds a row whose only column, TreeCostID, is 0, so every account and currency
                ' also gets a row covering lines without a cost center.
                If Not IsNothing(TreeCostDT) Then TreeCostDT.Rows.Add(0)

                Dim treeCurrencyStatements = BuildTreeCurrencyStatements(_OBJ,
                                                                         SelectedTreeID,
                                                                         Qry,
                                                                         treeTable,
                                                                         CurrencyDT,
                                                                         TreeCostDT)

                Dim sResult = ""
                ' The statements come lazily from the iterator below, so they are built while
                ' SqlCommandBatch or this loop enumerates them. With requireSuccessfulSql they all
                ' go through one batch; otherwise they run one command at a time, with error texts
                ' joined by newlines.
                If requireSuccessfulSql Then
                    sResult = _OBJ.SqlCommandBatch(treeCurrencyStatements)
                Else
                    Dim firstStatement As Boolean = True
                    For Each statement In treeCurrencyStatements
                        sResult += If(firstStatement, "", vbNewLine) & _OBJ.SqlCommand(statement, False)
                        firstStatement = False
                    Next
                End If
                ' In strict mode any collected error text is thrown; otherwise the same text is
                ' reported through ShowMessage.
                If requireSuccessfulSql AndAlso sResult.Trim <> "" Then
                    Throw New Exception(sResult.Trim)
                End If
                If sResult.Trim <> "" Then
                    TelvaBexModule.ShowMessage(sResult, "خطأ في دالة سعر الصرف")
                End If
                If sResult.Trim <> "" Then ShowMessage(sResult, "خطأ في دالة سعر الصرف")
                Return
            End Using

        End Using

    End Sub

    ''' <summary>
    ''' Builds every statement needed to rebuild the TblTreeMelsavel table for one account or all accounts.
    ''' </summary>
    Private Iterator Function BuildTreeCurrencyStatements(_OBJ As SilaDataAccess,
                                                          SelectedTreeID As Integer,
                                                          Query As String,
                                                          treeTable As DataTable,
                                                          CurrencyDT As DataTable,
                                                          TreeCostDT As DataTable) As IEnumerable(Of String)
        ' The first statement clears TblTreeMelsavel for the scope. CurrID=CurrID only gives the
        ' appended Query a place to start with AND, so an empty Query deletes every row whose
        ' CurrID is not NULL.
        Yield "DELETE FROM TblTreeMelsavel WHERE CurrID=CurrID" & Query

        ' Yields one INSERT per account, currency and cost-center row. With 2 accounts, 3
        ' currencies and 4 cost rows (three from TblTreeCost plus the added 0), this gives 24
        ' INSERTs; with the DELETE and the final UPDATE, that makes 26 statements in all.
        For i = 0 To treeTable.Rows.Count - 1
            Dim TreeID = _OBJ.ToDec(treeTable.Rows(i).Item("TreeID"))

            For j = 0 To CurrencyDT.Rows.Count - 1
                Dim CurrID = _OBJ.ToDec(CurrencyDT.Rows(j).Item("CurrID"))

                For z = 0 To TreeCostDT.Rows.Count - 1
                    Dim TreeCostID = _OBJ.ToDec(TreeCostDT.Rows(z).Item("TreeCostID"))
                    ' The currency total is filtered by TreeCostID, but the average-rate subquery
                    ' below is not, so every cost-center row of one account and currency gets the
                    ' same AvgCurrSarf. Both subqueries return no row, and so NULL, when no
                    ' matching journal line exists.
                    Dim TreeCurrMelsavel As String = "(SELECT SUM(Currma-Currda) AS TreeCurrMelsavel FROM TblQaid a WHERE TreeID=" & TreeID & "  AND CurrID=" & CurrID & "  AND TreeCostID=" & TreeCostID & " AND a.DocumentWait<>1 AND a.Del<>1 GROUP BY CurrID)"
                    ' The rate is the ratio SUM(ma-da) / SUM(Currma-Currda). NULLIF turns a zero
                    ' currency total into NULL, so the division yields NULL instead of a
                    ' divide-by-zero error.
                    Dim AvgCurrSarf As String = "(SELECT  CONVERT(decimal, SUM(ma - da) / NULLIF(SUM(Currma - Currda), 0)) AS AvgCurrSarf FROM TblQaid a WHERE TreeID=" & TreeID & "  AND CurrID=" & CurrID & " AND a.DocumentWait<>1 AND a.Del<>1 GROUP BY CurrID)"
                    Dim SqlCommand As String = "INSERT INTO TblTreeMelsavel (TreeID, CurrID, TreeCostID, TreeCurrMelsavel, AvgCurrSarf) VALUES (" & TreeID & ", " & CurrID & ", " & TreeCostID & ", " & TreeCurrMelsavel & ",   " & AvgCurrSarf & " )"
                    Yield SqlCommand
                Next
            Next
        Next

        ' Runs after all inserts and turns NULL currency totals into 0; AvgCurrSarf keeps its
        ' NULL.
        Yield "UPDATE TblTreeMelsavel SET TreeCurrMelsavel=0 WHERE TreeCurrMelsavel IS NULL"
    End Function

    ''' <summary>
    ''' Sets the currency rates (TblTreeMelsavel) in a separate task.
    ''' </summary>
    Public Sub SetTreeCurrSarf(Optional SelectedTreeID As Integer = 0)
        ' The returned Task is discarded, as in SetTreeMelsavel; the default 0 queues a refresh of
        ' every account in TblTree.
        QueueTreeCurrSarfForConnection(SelectedTreeID, OBJ.SQLconn.ConnectionString)
    End Sub

    Friend Function QueueTreeCurrSarfForConnection(treeID As Integer,
                                                    operationConnectionString As String) As Task

        Return Task.Run(Sub()
                            Try
                                SetTreeCurrSarf_Core(treeID, operationConnectionString)
                            Catch ex As Exception
                                ShowMessage(ex.Message, "خطأ في دالة سعر الصرف")
                            End Try

                        End Sub)
    End Function

    Function SelectTreeMelsavelByTreeCost(SelectedTreeID As Long, Optional Query As String = "") As String
        ' When the logged-in user's row has a non-zero TreeCostID, only journal lines of that cost
        ' center are summed.
        Dim _CostQuery As String = ""
        If Not IsNothing(UserDr) Then
            If UserDr.Item("TreeCostID") <> 0 Then
                _CostQuery &= " AND a.TreeCostID=" & OBJ.ToDec(UserDr.Item("TreeCostID"))
            End If
        End If

        '=======================================هذا الكود هو الذي يحسب رصيد الحساب عند اظهار شاشة الفواتير وما سواه من باقي الشاشات فقط
        Dim SqlCommand As String = "Select SUM(ma - da) As TreeMelsavel FROM TblQaid a JOIN TblQaidNo b On a.QaidID=b.QaidID WHERE TreeID=" & SelectedTreeID & " " & Query + _CostQuery & " AND a.DocumentWait<>1 AND a.Del<>1 "

        ' In the query above, the JOIN to TblQaidNo counts only lines that have a matching
        ' TblQaidNo row. Query is inserted right after the TreeID filter and must start with AND.
        ' The sum is returned as the String that OBJ.ToDec produces with the "n3" argument.
        Dim ProjectedTreeMelsavel = OBJ.GetValue(SqlCommand, "TreeMelsavel")
        Return OBJ.ToDec(ProjectedTreeMelsavel, "n3")
    End Function

    Public Property UserDt As DataTable
        Get
            Return SilaExecutionUserContext.Current.UserDt
        End Get
        Set(value As DataTable)
            SilaExecutionUserContext.Current.UserDt = value
        End Set
    End Property

    Public Property UserDr As DataRow
        Get
            Return SilaExecutionUserContext.Current.UserDr
        End Get
        Set(value As DataRow)
            SilaExecutionUserContext.Current.UserDr = value
        End Set
    End Property

    Public Property ProgDt As DataTable
        Get
            Return SilaExecutionUserContext.Current.ProgDt
        End Get
        Set(value As DataTable)
            SilaExecutionUserContext.Current.ProgDt = value
        End Set
    End Property

    Public Property ProgDr As DataRow
        Get
            Return SilaExecutionUserContext.Current.ProgDr
        End Get
        Set(value As DataRow)
            SilaExecutionUserContext.Current.ProgDr = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as a string. The history routines and the journal warning convert it with ToDec, and
    ''' in the history routines a failed conversion becomes user number 0.
    ''' </summary>
    Public Property User As String
        Get
            Return SilaExecutionUserContext.Current.User
        End Get
        Set(value As String)
            SilaExecutionUserContext.Current.User = value
        End Set
    End Property

    Public Property UserCaption As String
        Get
            Return SilaExecutionUserContext.Current.UserCaption
        End Get
        Set(value As String)
            SilaExecutionUserContext.Current.UserCaption = value
        End Set
    End Property

    Public Sub SetUserHistory(DocumentType_Number As Long,
                              DocumentID As Long,
                              HarakaType As String,
                              HarakaWasf As String)
        ' Nothing is logged while SilaReferenceMode is active.
        If Not SilaReferenceMode.Active Then
            Dim historyOBJ As New SilaDataAccess
            historyOBJ.SQLconn.ConnectionString = OBJ.SQLconn.ConnectionString

            ' The user number is converted on the calling thread, before Task.Run, so the
            ' background work uses the value current at the call; a value that cannot be converted
            ' is logged as 0.
            Dim userDec As Decimal = 0
            Try
                userDec = historyOBJ.ToDec(User)
            Catch
                userDec = 0
            End Try

            Task.Run(Sub()
                         Try
                             ' Commas and apostrophes are removed from the description before it
                             ' is stored.
                             HarakaWasf = HarakaWasf.Replace(",", "").Replace("'", "")
                             ' Date, weekday name and time are taken when the task runs, not when
                             ' SetUserHistory was called. The time keeps whole seconds only, and
                             ' the day name follows the current culture.
                             Dim dayName As String = Now.Date.ToString("dddd")
                             Dim eventDate As Date = Now.Date
                             Dim eventMoment As Date = Now
                             Dim eventTime As New TimeSpan(eventMoment.Hour, eventMoment.Minute, eventMoment.Second)
                             Dim versionNumber As String = TelvaBexVersion
                             historyOBJ.AddUserHistoryRow(DocumentType_Number, DocumentID, HarakaType, eventDate, eventTime, dayName, HarakaWasf, Convert.ToInt64(userDec), Environment.MachineName, versionNumber)
                         Catch ex As Exception
                         Finally
                             ' Failures are swallowed; the task's own connection is disposed
                             ' whether or not the insert worked.
                             historyOBJ.SQLconn.Dispose()
                         End Try
                     End Sub)
        End If
    End Sub

    ''' <summary>
    ''' Captures everything at call time, on the caller's thread, for later insertion through
    ''' SetUserHistoryBatch. Nothing texts become empty strings, and the description gets the same
    ''' comma and apostrophe stripping as in SetUserHistory.
    ''' </summary>
    Public Function CaptureUserHistoryEntry(DocumentType_Number As Long,
                                            DocumentID As Long,
                                            HarakaType As String,
                                            HarakaWasf As String) As VelratoUserHistoryBatchEntry
        Dim eventMoment = Now

        ' ToDec's result is narrowed to Long, and a conversion error gives 0.
        Dim userDec As Long = 0
        Try
            userDec = OBJ.ToDec(User)
        Catch
            userDec = 0
        End Try

        Return New VelratoUserHistoryBatchEntry With {
            .DocumentType = DocumentType_Number,
            .DocumentID = DocumentID,
            .MovementType = If(HarakaType, ""),
            .EventDate = eventMoment.Date,
            .EventTime = New TimeSpan(eventMoment.Hour, eventMoment.Minute, eventMoment.Second),
            .DayName = eventMoment.Date.ToString("dddd"),
            .MovementDescription = (If(HarakaWasf, "")).Replace(",", "").Replace("'", ""),
            .UserNumber = userDec,
            .ComputerName = Environment.MachineName,
            .VersionNumber = TelvaBexVersion
        }
    End Function

    ''' <summary>
    ''' Captures history data on the UI thread and persists it through batched inserts.
    ''' </summary>
    Public Sub SetUserHistoryBatch(entries As IEnumerable(Of VelratoUserHistoryBatchEntry))
        ' Does nothing in reference mode or for a Nothing sequence.
        If SilaReferenceMode.Active OrElse entries Is Nothing Then Return

        ' ToArray enumerates the sequence here, on the calling thread, so a lazily built sequence
        ' is not read later inside the task; Nothing entries are dropped first.
        Dim validEntries = entries.Where(Function(entry) entry IsNot Nothing).ToArray()
        If validEntries.Length = 0 Then Return

        Dim operationConnectionString = OBJ.SQLconn.ConnectionString

        ' A fresh SilaDataAccess bound to the copied connection string performs the insert. Any
        ' failure is swallowed, and the connection is disposed in Finally.
        Task.Run(Sub()
                     Dim batchOBJ As New SilaDataAccess
                     Try
                         batchOBJ.SQLconn.ConnectionString = operationConnectionString
                         batchOBJ.AddUserHistoryRows(validEntries)
                     Catch
                     Finally
                         batchOBJ.SQLconn.Dispose()
                     End Try
                 End Sub)
    End Sub

    ''' <summary>
    ''' S-C304: currency-balance source for a tree.
    ''' Unrestricted sessions read TblQaid; cost-restricted sessions read fnVelratoClassifiedCurrencyAmounts.
    ''' </summary>
    Private Function CurrencyBalanceSourceSql(treeID As Long) As String
        ' Unrestricted sessions get the plain table name. Restricted sessions get a call to the
        ' table-valued function with the tree id written in invariant culture, so id 1234 becomes
        ' dbo.fnVelratoClassifiedCurrencyAmounts(1234) with no group separators. Callers alias
        ' either form as a.
        If Not SilaDocumentClassification.IsRestrictedSession Then Return "TblQaid"
        Return "dbo.fnVelratoClassifiedCurrencyAmounts(" & treeID.ToString(Globalization.CultureInfo.InvariantCulture) & ")"
    End Function

    ''' <summary>
    ''' Builds the details grid query by the grouping the rows by the CurrID
    ''' </summary>

    Public Function GridTreeMelsavelByCurrencySql(TreeID As Long, Optional Query As String = "") As String
        ' Query goes after the fixed filters and before GROUP BY, so it must start with AND.
        ' CurrMelsavel is text from Format(...,'n3'), so numeric totals need the display variant.
        Return "SELECT (SELECT CurrName FROM TblCurrency WHERE CurrID=a.CurrID) AS CurrName, Format(SUM(Currma-Currda), 'n3') AS CurrMelsavel FROM " + CurrencyBalanceSourceSql(TreeID) + " a WHERE TreeID=" & TreeID & " AND a.DocumentWait<>1 AND a.Del<>1 " + Query + " GROUP BY CurrID "
    End Function

    ''' <summary>
    ''' Display grid query: CurrMelsavel stays numeric so localized DevExpress summaries can reparse it safely.
    ''' </summary>
    Public Function GridTreeMelsavelByCurrencyDisplaySql(TreeID As Long, Optional Query As String = "") As String
        ' CurrMelsavel stays numeric, and the formatted text is kept under __LegacyCurrMelsavel.
        Return "SELECT (SELECT CurrName FROM TblCurrency WHERE CurrID=a.CurrID) AS CurrName, SUM(Currma-Currda) AS CurrMelsavel, Format(SUM(Currma-Currda), 'n3') AS __LegacyCurrMelsavel FROM " + CurrencyBalanceSourceSql(TreeID) + " a WHERE TreeID=" & TreeID & " AND a.DocumentWait<>1 AND a.Del<>1 " + Query + " GROUP BY CurrID "
    End Function

    ''' <summary>
    ''' Returns the currency balances of an account with numeric balance values for display.
    ''' </summary>
    Public Function SelectGridTreeMelsavelByCurrencyDisplay(TreeID As Long, Optional Query As String = "") As DataTable
        ' Returns one row per currency with CurrName, the numeric CurrMelsavel and the
        ' n3-formatted text. Like the other currency queries, it reads the function source when
        ' SilaDocumentClassification reports a restricted session.
        Return OBJ.GetDataTable(GridTreeMelsavelByCurrencyDisplaySql(TreeID, Query))
    End Function
    ''' <summary>
    ''' Returns the currency balance of an account for one currency.
    ''' Unrestricted sessions use TblQaid; cost-restricted sessions use fnVelratoClassifiedCurrencyAmounts.
    ''' </summary>
    Public Function TreeMelsavelByCurrencySql(TreeID As Long, CurrID As Long, Optional Query As String = "") As String
        ' Grouped by CurrID with a single CurrID in the filter, the query yields at most one row;
        ' an account with no counted lines in that currency yields none.
        Return "SELECT SUM(Currma-Currda) AS TreeCurrMelsavel FROM " + CurrencyBalanceSourceSql(TreeID) + " a WHERE TreeID=" & TreeID & "  AND CurrID=" & CurrID & " AND a.DocumentWait<>1 AND a.Del<>1 " + Query + " GROUP BY CurrID "
    End Function

    ''' <summary>
    ''' Fetches the currency balance of an account, grouped by currency.
    ''' Enforces cost-center restrictions through the shared balance source.
    ''' </summary>
    Public Function SelectGridTreeMelsavelByCurrency(TreeID As Long, Optional Query As String = "") As DataTable
        Dim DT As New DataTable
        ' Goes through GridTreeMelsavelByCurrencySql, so CurrMelsavel arrives as formatted text;
        ' SelectGridTreeMelsavelByCurrencyDisplay returns the numeric form.
        Dim SqlCommand = GridTreeMelsavelByCurrencySql(TreeID, Query)
        Return OBJ.GetDataTable(SqlCommand)
    End Function
    ''' <summary>
    ''' ترجع ارصدة الحساب بعملة معينة
    ''' </summary>
    Public Function SelectTreeMelsavelByCurrency(TreeID As Long, CurrID As Long, Optional Query As String = "") As Decimal
        Dim SqlCommand = TreeMelsavelByCurrencySql(TreeID, CurrID, Query)

        ' Reads the TreeCurrMelsavel column of the single row and converts it with ToDec.
        Return OBJ.ToDec(OBJ.GetValue(SqlCommand, "TreeCurrMelsavel"))
    End Function


    Public Function IsSystemCurrency(currId As Object) As Boolean
        ' After ToDec, an id of 0 is never the system currency. A currency counts as system when
        ' it equals SysCurrID or the CurrID column of ProgDr: with SysCurrID 1 and a ProgDr CurrID
        ' of 3, ids 1 and 3 return True and 2 returns False.
        Dim currencyId As Decimal = OBJ.ToDec(currId)
        If currencyId = 0D Then Return False
        If currencyId = OBJ.ToDec(SysCurrID) Then Return True

        Try
            ' Any exception while reading ProgDr is swallowed, and the check falls through to
            ' False.
            If ProgDr IsNot Nothing AndAlso ProgDr.Table IsNot Nothing AndAlso
               ProgDr.Table.Columns.Contains("CurrID") AndAlso
               currencyId = OBJ.ToDec(ProgDr("CurrID")) Then
                Return True
            End If
        Catch
        End Try

        Return False
    End Function

    Public Function CurrencyRateOrOne(currId As Object, storedRate As Object) As Object
        ' Returns Decimal 1 for the system currency; otherwise the stored value is passed back
        ' untouched, whatever its type, DBNull included.
        If IsSystemCurrency(currId) Then Return 1D
        Return storedRate
    End Function

    Public Function StoredCurrencyRateOrOne(currId As Object) As Decimal
        ' A zero id or the system currency gives 1. Otherwise TblCurrency.CurrSarf is used, and a
        ' stored rate of zero or below also falls back to 1.
        If OBJ.ToDec(currId) = 0 OrElse IsSystemCurrency(currId) Then Return 1

        Dim rate As Decimal = OBJ.ToDec(OBJ.GetValue("SELECT CurrSarf FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(currId), "CurrSarf"))
        Return If(rate > 0, rate, 1)
    End Function

    Public Function ResolveDocumentCurrencyRate(owner As IWin32Window,
                                                currId As Object,
                                                currName As String,
                                                currentRate As Decimal,
                                                forcePrompt As Boolean) As Decimal?
        ' Returns Nothing only when the user cancels or leaves the box empty, so callers must tell
        ' Nothing apart from a rate.
        If IsSystemCurrency(currId) Then Return 1

        Dim storedRate As Decimal = OBJ.ToDec(OBJ.GetValue("SELECT CurrSarf FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(currId), "CurrSarf"))
        ' Without forcePrompt, with the AskCurrencyRate setting off and a positive stored rate,
        ' the stored rate is returned with no prompt; any other combination asks the user.
        If Not forcePrompt AndAlso Not AskCurrencyRateEnabled() AndAlso storedRate > 0 Then Return storedRate

        ' The prompt starts from currentRate when it is positive, otherwise from the stored rate,
        ' shown through ToDec with "n4". When neither is positive the box starts empty.
        Dim initialRate As Decimal = If(currentRate > 0, currentRate, storedRate)
        Dim initialValue As String = If(initialRate > 0, OBJ.ToDec(initialRate, "n4").ToString, "")
        Do
            Dim userRate As String = XtraInputBox.Show("الـرجـاء إدخـال سعر الصـرف لـ [ " & currName & " ] للمتابعة...",
                                                       "سعر الصـرف",
                                                       initialValue)
            If IsNothing(userRate) OrElse userRate.ToString.Trim = "" Then Return Nothing

            ' Input goes through CalcQema, so expressions such as 3.75*2 are accepted. The result
            ' is rounded to 4 decimals, so 3.756789 becomes 3.7568. A result of zero or below
            ' shows a warning, and the prompt repeats.
            Dim parsedRate As Decimal = OBJ.ToDec(CalcQema(userRate))
            If parsedRate > 0 Then Return Math.Round(parsedRate, 4)
            XtraMessageBox.Show(owner, "اكتب سعر صرف أكبر من صفر.", "سعر الصرف", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Loop
    End Function

    Public Function AskCurrencyRateEnabled() As Boolean
        Try
            ' A missing row, table or column, or a NULL value, reads as False; a value that
            ' Convert.ToBoolean rejects also returns False through the Catch.
            If ProgDr Is Nothing OrElse ProgDr.Table Is Nothing Then Return False
            If Not ProgDr.Table.Columns.Contains("AskCurrencyRate") Then Return False

            Dim value = ProgDr("AskCurrencyRate")
            If IsNothing(value) OrElse IsDBNull(value) Then Return False
            Return Convert.ToBoolean(value)
        Catch
            Return False
        End Try
    End Function

    Public Function AddReceiptCurrencyDifferenceSettlementByCost(qaidID As Long,
                                                       documentType As Long,
                                                       documentID As Long,
                                                       treeID As Long,
                                                       currID As Long,
                                                       currSarf As Decimal,
                                                       garmetraAmalID As Long,
                                                       noteText As String,
                                                       Optional extraQaidValues As String = "") As String
        ' Returns an empty string when there is nothing to post and error text otherwise; zero ids
        ' and the system currency never produce settlement lines.
        If qaidID = 0 OrElse treeID = 0 OrElse currID = 0 OrElse currID = OBJ.ToDec(SysCurrID) Then Return ""

        Dim settlementOBJ As New SilaDataAccess
        ' settlementOBJ uses the same connection object as OBJ, so its reads and inserts share
        ' OBJ's connection.
        settlementOBJ.SQLconn = OBJ.SQLconn

        ' Only accounts whose TreeType equals the literal in this query are settled; any other
        ' account returns an empty string.
        Dim isBudgetTree As Decimal = settlementOBJ.ToDec(settlementOBJ.GetValue("SELECT COUNT(*) AS TreeCount FROM TblTree WHERE TreeID=" & treeID & " AND TreeType=N'ميزانية'", "TreeCount"))
        If isBudgetTree = 0 Then Return ""
        If IsNothing(TreeDr) Then Return "خطـأ في إعدادات دليل الحسـبات"

        ' Both adjustment accounts come from the TreeDr settings row. If either is zero, the
        ' method returns the settings error text instead of posting.
        Dim profitTreeID As Long = settlementOBJ.ToDec(TreeDr.Item("TreeID_CurrencyKhasara"))
        Dim lossTreeID As Long = settlementOBJ.ToDec(TreeDr.Item("TreeID_CurrencyRebah"))

        If profitTreeID = 0 OrElse lossTreeID = 0 Then
            Return "خطـأ في إعدادات دليل الحسـبات: الرجاء تحديد حساب ربح وخسارة العملة"
        End If

        ' The rate falls back from the argument to TblCurrency.CurrSarf, and then to 1 when both
        ' are zero.
        If currSarf = 0 Then
            currSarf = settlementOBJ.ToDec(settlementOBJ.GetValue("SELECT CurrSarf FROM TblCurrency WHERE CurrID=" & currID, "CurrSarf"))
        End If
        If currSarf = 0 Then currSarf = 1

        Dim note = If(noteText, "").Trim.Replace(",", " ").Replace("'", " ")
        If note = "" Then note = "تسوية فرق عملة"
        note = note + " - تسوية فرق عملة"

        ' Sums the account's counted lines in this currency per cost center, with a NULL
        ' TreeCostID folded into 0 so that such lines form one group.
        Dim groupQuery As String = "SELECT ISNULL(TreeCostID,0) AS TreeCostID, SUM(Currma-Currda) AS TreeCurrMelsavel, SUM(ma-da) AS TreeBaseMelsavel FROM TblQaid a WHERE TreeID=" & treeID & " AND CurrID=" & currID & " AND a.DocumentWait<>1 AND a.Del<>1 GROUP BY ISNULL(TreeCostID,0)"

        Dim groupDT = settlementOBJ.GetDataTable(groupQuery)
        If IsNothing(groupDT) Then Return "خطـأ في قراءة أرصدة العملة حسب مركز التكلفة"
        If groupDT.Rows.Count = 0 Then Return ""

        Dim ErrText As String = ""

        For i As Integer = 0 To groupDT.Rows.Count - 1
            Dim treeCostID As Long = settlementOBJ.ToDec(groupDT.Rows(i).Item("TreeCostID"), Nothing)
            ' نعالج كل مركز تكلفة لحاله بحساب المفارقة الخاصة به.
            Dim currMelsavelValue As Decimal = Math.Round(settlementOBJ.ToDec(groupDT.Rows(i).Item("TreeCurrMelsavel")), 3)
            Dim baseMelsavelValue As Decimal = Math.Round(settlementOBJ.ToDec(groupDT.Rows(i).Item("TreeBaseMelsavel")), 3)

            ' A group is settled only when its currency total rounds to zero at 3 decimals while
            ' its base total does not. A currency total of 0.0004 with a base total of 12.5
            ' qualifies; a group with currency left, or with no base residue, is skipped.
            If currMelsavelValue <> 0 OrElse baseMelsavelValue = 0 Then
                Continue For
            End If

            Dim absDiff As Decimal = Math.Abs(baseMelsavelValue)
            Dim ma As Decimal = 0
            Dim da As Decimal = 0
            Dim currMa As Decimal = 0
            Dim currDa As Decimal = 0
            Dim adjustmentTreeID As Long = 0

            ' A positive residue of 12.5 is cleared with two lines. The first credits da 12.5 on
            ' the account in its own currency, with Currma and Currda at 0. The second debits ma
            ' and Currma 12.5 on the account read from TreeID_CurrencyKhasara, in system currency
            ' at rate 1. A negative residue mirrors this against TreeID_CurrencyRebah, and both
            ' lines share the QaidID, TreeCostID and note.
            If baseMelsavelValue > 0 Then
                da = absDiff
                currMa = absDiff
                adjustmentTreeID = profitTreeID
            Else
                ma = absDiff
                currDa = absDiff
                adjustmentTreeID = lossTreeID
            End If

            ' AddFieldRow returns text, and a non-empty return is treated as an error message. The
            ' field map passes through WithNumericDimensionFields together with extraQaidValues.
            Dim baseSqlCommand As String = settlementOBJ.AddFieldRow("TblQaid",
                                                                     SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                                                         {"QaidID", qaidID},
                                                                         {"DocumentType", documentType},
                                                                         {"DocumentID", documentID},
                                                                         {"TreeID", treeID},
                                                                         {"TreeCostID", treeCostID},
                                                                         {"GarmetraAmalID", garmetraAmalID},
                                                                         {"Currma", 0},
                                                                         {"Currda", 0},
                                                                         {"ma", settlementOBJ.ToDec(ma)},
                                                                         {"da", settlementOBJ.ToDec(da)},
                                                                         {"DocumentWait", 0},
                                                                         {"Note", note},
                                                                         {"CurrID", currID},
                                                                         {"CurrSarf", settlementOBJ.ToDec(currSarf)},
                                                                         {"Del", 0}
                                                                     }, extraQaidValues))

            ' If the first line fails, the balancing second line is not inserted for that cost
            ' center, and the loop moves on to the next group. All error texts are joined by
            ' newlines and returned trimmed.
            If baseSqlCommand.Trim <> "" Then
                ErrText += vbNewLine + baseSqlCommand
            Else
                ' الحساب الثاني يسجل جانب المفارقة بالعملة.
                Dim currSqlCommand As String = settlementOBJ.AddFieldRow("TblQaid",
                                                                         SilaDataAccess.WithNumericDimensionFields(New Dictionary(Of String, Object) From {
                                                                             {"QaidID", qaidID},
                                                                             {"DocumentType", documentType},
                                                                             {"DocumentID", documentID},
                                                                             {"TreeID", adjustmentTreeID},
                                                                             {"TreeCostID", treeCostID},
                                                                             {"GarmetraAmalID", garmetraAmalID},
                                                                             {"Currma", settlementOBJ.ToDec(currMa)},
                                                                             {"Currda", settlementOBJ.ToDec(currDa)},
                                                                             {"ma", settlementOBJ.ToDec(currMa)},
                                                                             {"da", settlementOBJ.ToDec(currDa)},
                                                                             {"DocumentWait", 0},
                                                                             {"Note", note},
                                                                             {"CurrID", OBJ.ToDec(SysCurrID)},
                                                                             {"CurrSarf", 1},
                                                                             {"Del", 0}
                                                                         }, extraQaidValues))

                If currSqlCommand.Trim <> "" Then
                    ErrText += vbNewLine + currSqlCommand
                End If
            End If
        Next

        Return ErrText.Trim
    End Function


    Public Function CalcQema(CalcText As String) As Double
        ' Only text containing an operator character is evaluated as an expression; other text
        ' goes to OBJ.ToDec and is returned as Double. A leading minus also counts, so "-5" takes
        ' the expression path and still gives -5.
        If CalcText.Contains("*") OrElse CalcText.Contains("+") OrElse CalcText.Contains("-") OrElse CalcText.Contains("/") OrElse CalcText.Contains("\") Then

            ' Thousands separators are removed first, so "1,000+5" evaluates to 1005.
            CalcText = CalcText.Replace(",", "")

            ' A backslash means division rounded down: "7\2" gives 3, "-7\2" gives -4 and "7\0"
            ' gives 0, while text with two or more backslashes gives 0. Each side is read with
            ' Val, which stops at the first character it cannot parse.
            If CalcText.Contains("\") Then
                Dim result As Double = 0
                Try
                    Dim parts As String() = CalcText.Split("\"c)
                    If parts.Length = 2 Then
                        Dim val1 As Double = Val(parts(0).Trim())
                        Dim val2 As Double = Val(parts(1).Trim())
                        If val2 = 0 Then
                            result = 0
                        Else
                            result = Math.Floor(val1 / val2)
                        End If
                    Else
                        result = 0
                    End If
                Catch ex As Exception
                    result = 0
                End Try
                Return result
            Else
                Dim input As String = CalcText
                ' The first run of digits, dots, operators, parentheses and spaces is evaluated,
                ' and anything before or after it is ignored. For example, "x 10*2" matches "
                ' 10*2", which is trimmed to 10*2 and gives 20. DataTable.Compute does the
                ' arithmetic, and an invalid fragment returns 0.
                Dim pattern As String = "[\d\.\+\-\*/\(\)\s]+"
                Dim regex As New Regex(pattern)
                Dim match As Match = regex.Match(input)

                ' If a valid expression is found...
                If match.Success Then
                    ' ...get the expression and trim any extra whitespace.
                    Dim mathExpression As String = match.Value.Trim()


                    Try
                        ' Use the DataTable.Compute method to calculate the result.
                        Return Convert.ToDouble(New DataTable().Compute(mathExpression, Nothing))
                    Catch ex As Exception
                        ' Handle cases where the extracted part is still not a valid expression.
                        Return 0
                    End Try
                Else
                    ' If no valid numbers/ops are found, return 0.
                    Return 0
                End If
            End If
        Else
            Return OBJ.ToDec(CalcText)
        End If
    End Function

    Public Function NormalizeArabicText(input As String) As String
        ' Returns its argument unchanged in every case, Nothing and empty strings included.
        If String.IsNullOrEmpty(input) Then Return input
        Return input
    End Function

    Public Function GetNextSerial(serial As String) As String
        ' Increments the rightmost digit and carries leftward over 9s, skipping non-digit
        ' characters, which never change. "A19" gives "A20", and "A9B9" gives "1A0B0" because each
        ' 9 rolls to 0 and the final carry prefixes "1". Text with no digits, such as "AB",
        ' becomes "1AB", and blank text returns "".
        If serial.Trim = "" Then Return ""
        Dim charArray As Char() = serial.ToCharArray()

        For i As Integer = charArray.Length - 1 To 0 Step -1
            Dim currentChar As Char = charArray(i)

            If Char.IsDigit(currentChar) Then

                If currentChar = "9"c Then

                    charArray(i) = "0"c
                Else

                    charArray(i) = Chr(Asc(currentChar) + 1)
                    Return New String(charArray)
                End If
            End If
        Next
        Return "1" & New String(charArray)
    End Function

    Public Function CalcItemCost(itemId As Integer) As Decimal
        Dim connectionString = If(OBJ.SQLconn Is Nothing, "", OBJ.SQLconn.ConnectionString)
        ' Receipt costs are included only when ProgDr exists and its CostAsSarShra value is
        ' non-zero. A missing connection object gives the service an empty connection string.
        Dim includeReceiptCosts = Not ProgDr Is Nothing AndAlso OBJ.ToDec(ProgDr("CostAsSarShra")) <> 0

        Dim result As SilaItemCostCalculationResult = _
            SilaItemCostService.Calculate(connectionString, itemId, includeReceiptCosts)

        ' A failed calculation throws InvalidOperationException naming the item id. A successful
        ' result without a cost source returns 0 instead of result.Cost.
        If Not result.Success Then
            Throw New InvalidOperationException(
                "تعذر حساب تكلفة الصنف رقم " & itemId & ": " & result.ErrorMessage)
        End If

        If Not result.HasCostSource Then
            ' لا يحدث تكلفة من رصيد صفري من دون مصدر تكلفة حقيقي.
            Return 0
        End If

        Return result.Cost
    End Function

    Public Sub CalcCurrCost(CurrId As Integer)
        Try
            ' Uses its own connection and ReadCommitted transaction. The commit happens only after
            ' RecalculateCurrencyCost returns, and disposing an uncommitted transaction rolls it
            ' back.
            Using _OBJ As New SqlClient.SqlConnection(OBJ.SQLconn.ConnectionString)
                _OBJ.Open()

                Using transaction As SqlClient.SqlTransaction = _
                    _OBJ.BeginTransaction(IsolationLevel.ReadCommitted)

                    SilaReceiptEntryService.RecalculateCurrencyCost(
                        _OBJ,
                        transaction,
                        CurrId,
                        OBJ.ToDec(SysCurrID))

                    transaction.Commit()
                End Using
            End Using
        Catch ex As Exception
            ' Errors are shown through FrmVelratoErrorDetails and not rethrown, so the call
            ' returns normally whether or not the recalculation committed.
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                        "خطأ في تعديل تكلفـة العمـلة.",
                        ex,
                        "TelvaBexModule.CalcCurrCost",
                        Nothing,
                        "خطأ في تعديل تكلفـة العمـلة" & vbCrLf & ex.Message,
                        MessageBoxIcon.Error,
                        ""
                    )
        End Try
    End Sub


    Public Function GetGridFilterText(view As GridView) As String
        ' Returns an empty string when there is no view or no active filter. Otherwise each leaf
        ' condition becomes one fragment, and fragments are joined by " , ". A filter of [Price] >
        ' 10 And Contains([Name], 'x') gives "Price > 10" and a Name fragment with the Arabic
        ' contains wording. And and Or groups flatten the same way, so the text does not show
        ' which one joined them.
        If view Is Nothing Then Return ""
        If view.ActiveFilterCriteria Is Nothing Then Return ""

        Dim result As New List(Of String)
        ParseCriteria(view.ActiveFilterCriteria, view, result)

        Return String.Join(" , ", result)
    End Function

    ''' <summary>
    ''' Improved recursive criteria parser with better nested condition handling
    ''' </summary>
    Private Sub ParseCriteria(criteria As DevExpress.Data.Filtering.CriteriaOperator, view As GridView, result As List(Of String))
        ' Recurses through groups and renders binary criteria, two-operand functions, negated
        ' functions, In and Between; any other criterion falls back to its own ToString text.
        If criteria Is Nothing Then Exit Sub

        If TypeOf criteria Is DevExpress.Data.Filtering.GroupOperator Then
            Dim group = CType(criteria, DevExpress.Data.Filtering.GroupOperator)
            For Each operand In group.Operands
                ParseCriteria(operand, view, result)
            Next

        ElseIf TypeOf criteria Is DevExpress.Data.Filtering.BinaryOperator Then
            Dim binary = CType(criteria, DevExpress.Data.Filtering.BinaryOperator)
            Dim fieldName = GetOperandCaption(view, binary.LeftOperand)
            Dim value = GetOperandValue(binary.RightOperand)
            Dim op = ""

            ' The six comparison types get symbols; any other binary type, such as Like, is
            ' printed by its enum name.
            Select Case binary.OperatorType
                Case DevExpress.Data.Filtering.BinaryOperatorType.Equal : op = "="
                Case DevExpress.Data.Filtering.BinaryOperatorType.NotEqual : op = "<>"
                Case DevExpress.Data.Filtering.BinaryOperatorType.Greater : op = ">"
                Case DevExpress.Data.Filtering.BinaryOperatorType.GreaterOrEqual : op = ">="
                Case DevExpress.Data.Filtering.BinaryOperatorType.Less : op = "<"
                Case DevExpress.Data.Filtering.BinaryOperatorType.LessOrEqual : op = "<="
                Case Else : op = binary.OperatorType.ToString()
            End Select

            result.Add($"{fieldName} {op} {value}")

        ElseIf TypeOf criteria Is DevExpress.Data.Filtering.FunctionOperator Then
            Dim func = CType(criteria, DevExpress.Data.Filtering.FunctionOperator)
            ' Functions with fewer than two operands, such as an IsNullOrEmpty check, produce no
            ' fragment at all.
            If func.Operands.Count < 2 Then Exit Sub

            Dim fieldName = GetOperandCaption(view, func.Operands(0))
            Dim value = GetOperandValue(func.Operands(1))

            Select Case func.OperatorType
                Case DevExpress.Data.Filtering.FunctionOperatorType.Contains
                    result.Add($"{fieldName} يحتوي على {value}")
                Case DevExpress.Data.Filtering.FunctionOperatorType.StartsWith
                    result.Add($"{fieldName} يبدأ بـ {value}")
                Case DevExpress.Data.Filtering.FunctionOperatorType.EndsWith
                    result.Add($"{fieldName} ينتهي بـ {value}")
                Case Else
                    result.Add($"{fieldName} {func.OperatorType} {value}")
            End Select

        ElseIf TypeOf criteria Is DevExpress.Data.Filtering.UnaryOperator Then
            Dim unary = CType(criteria, DevExpress.Data.Filtering.UnaryOperator)

            ' Only Not over a function gets negated Arabic wording; other unary criteria,
            ' including Not over a comparison, fall back to ToString.
            If unary.OperatorType = DevExpress.Data.Filtering.UnaryOperatorType.Not AndAlso
               TypeOf unary.Operand Is DevExpress.Data.Filtering.FunctionOperator Then

                ' تحسين معالجة العوامل المنفية
                Dim func = DirectCast(unary.Operand, DevExpress.Data.Filtering.FunctionOperator)
                If func.Operands.Count < 2 Then Exit Sub

                Dim fieldName = GetOperandCaption(view, func.Operands(0))
                Dim value = GetOperandValue(func.Operands(1))

                Select Case func.OperatorType
                    Case DevExpress.Data.Filtering.FunctionOperatorType.Contains
                        result.Add($"{fieldName} لا يحتوي على {value}")
                    Case DevExpress.Data.Filtering.FunctionOperatorType.StartsWith
                        result.Add($"{fieldName} لا يبدأ بـ {value}")
                    Case DevExpress.Data.Filtering.FunctionOperatorType.EndsWith
                        result.Add($"{fieldName} لا ينتهي بـ {value}")
                    Case Else
                        result.Add($"ليس ({fieldName} {func.OperatorType} {value})")
                End Select
            Else
                result.Add(unary.ToString())
            End If

        ElseIf TypeOf criteria Is DevExpress.Data.Filtering.InOperator Then
            Dim inOp = CType(criteria, DevExpress.Data.Filtering.InOperator)
            Dim fieldName = GetOperandCaption(view, inOp.LeftOperand)

            Dim valueList As New List(Of String)
            For Each operand In inOp.Operands
                valueList.Add(GetOperandValue(operand))
            Next

            ' The values of an In list are joined with " , " inside parentheses, after an Arabic
            ' keyword.
            result.Add($"{fieldName} ضمن ({String.Join(" , ", valueList)})")

        ElseIf TypeOf criteria Is DevExpress.Data.Filtering.BetweenOperator Then
            Dim between = CType(criteria, DevExpress.Data.Filtering.BetweenOperator)
            Dim fieldName = GetOperandCaption(view, between.TestExpression)
            Dim beginValue = GetOperandValue(between.BeginExpression)
            Dim endValue = GetOperandValue(between.EndExpression)

            result.Add($"{fieldName} بين {beginValue} و {endValue}")

        Else
            result.Add(criteria.ToString())
        End If
    End Sub

    ''' <summary>
    ''' Gets the operand's label (column caption)
    ''' </summary>
    Private Function GetOperandCaption(view As GridView, op As DevExpress.Data.Filtering.CriteriaOperator) As String
        ' Property operands are shown by their column caption; any other operand is shown by its
        ' criteria text.
        If TypeOf op Is DevExpress.Data.Filtering.OperandProperty Then
            Dim propOp = CType(op, DevExpress.Data.Filtering.OperandProperty)
            Return GetColumnCaption(view, propOp.PropertyName)
        Else
            Return op.ToString()
        End If
    End Function

    ''' <summary>
    ''' Gets the text representation of the operand value
    ''' </summary>
    Private Function GetOperandValue(op As DevExpress.Data.Filtering.CriteriaOperator) As String
        ' Nothing and DBNull values show a fixed Arabic word, DateTime values use yyyy-MM-dd
        ' HH:mm, and other values use their own ToString. Non-value operands have apostrophes
        ' removed from their criteria text.
        If op Is Nothing Then Return ""

        If TypeOf op Is DevExpress.Data.Filtering.OperandValue Then
            Dim valOp = CType(op, DevExpress.Data.Filtering.OperandValue)

            If valOp.Value Is Nothing OrElse IsDBNull(valOp.Value) Then
                Return "فارغ"
            End If

            ' تحسين التعامل مع أنواع البيانات المختلفة
            If TypeOf valOp.Value Is DateTime OrElse TypeOf valOp.Value Is DateTime Then
                Return CDate(valOp.Value).ToString("yyyy-MM-dd HH:mm")
            End If

            Return valOp.Value.ToString()

        Else
            Return op.ToString().Replace("'", "")
        End If
    End Function


    Private Function GetColumnCaption(view As GridView, fieldName As String) As String
        ' Falls back to the raw field name when there is no view, no column for the field, or a
        ' blank caption.
        If view Is Nothing OrElse String.IsNullOrWhiteSpace(fieldName) Then Return fieldName

        Dim col = view.Columns.ColumnByFieldName(fieldName)
        If col IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(col.Caption) Then
            Return col.Caption
        End If
        Return fieldName
    End Function

    Private Function GetProgSettingText(FieldName As String) As String
        ' A missing row, table or column, or a NULL value, yields ""; other values come back
        ' trimmed.
        If IsNothing(ProgDr) OrElse IsNothing(ProgDr.Table) Then Return ""
        If Not ProgDr.Table.Columns.Contains(FieldName) Then Return ""
        If IsDBNull(ProgDr(FieldName)) Then Return ""
        Return ProgDr(FieldName).ToString.Trim
    End Function

    Private Function GetBioTimeServerTypeValue() As Integer
        ' "PostgreSQL" maps to 1 and "SQL Server" to 0, ignoring case, and any other text is
        ' converted numerically. Only 1 selects the Npgsql path in GetAttendanceSummary; every
        ' other result uses SQL Server.
        Dim serverTypeText = GetProgSettingText("BioTimeServerType")
        If String.Equals(serverTypeText, "PostgreSQL", StringComparison.OrdinalIgnoreCase) Then Return 1
        If String.Equals(serverTypeText, "SQL Server", StringComparison.OrdinalIgnoreCase) Then Return 0

        Return OBJ.ToDec(serverTypeText)
    End Function

    Private Function GetBioTimeVersionValue() As String
        Dim version = GetProgSettingText("BioTimeVersion")
        ' An empty setting or "0" falls back to "9.0.4".
        If version = "" OrElse version = "0" Then Return "9.0.4"
        Return version
    End Function

    Private Sub SplitBioTimePostgreServer(ServerName As String, ByRef Host As String, ByRef Port As Integer)
        ' Host defaults to the whole trimmed setting and Port to 7496, and a trailing number after
        ' a colon is split off as the port. "srv:5433" gives srv and 5433, and "a:b:5432" splits
        ' at the last colon. A colon at the start or end, or a non-numeric suffix such as "srv:x",
        ' leaves the host unchanged with port 7496.
        Host = ServerName.Trim
        Port = 7496

        Dim i = Host.LastIndexOf(":"c)
        If i <= 0 OrElse i >= Host.Length - 1 Then Return

        Dim parsedPort As Integer
        If Integer.TryParse(Host.Substring(i + 1), parsedPort) Then
            Host = Host.Substring(0, i)
            Port = parsedPort
        End If
    End Sub

    Private Function GetBioTimeSqlServerPayrollSql() As String
        ' Sums each employee's payroll payload rows whose calculation period overlaps the
        ' requested range. A row counts when it starts on or before @DateTo and ends on or after
        ' @DateFrom, taking its start as the end when it has none. A period that began before the
        ' range and ends inside it is counted whole. NetSalary falls back from net_pay to
        ' total_salary and then to 0.
        Return "
SELECT
    CAST(e.emp_code AS NVARCHAR(50)) AS EmpID_BioTime,
    CAST(SUM(COALESCE(p.net_pay, p.total_salary, 0)) AS DECIMAL(18, 3)) AS NetSalary,
    CAST(SUM(ISNULL(p.basic_salary, 0)) AS DECIMAL(18, 3)) AS BasicSalary,
    CAST(SUM(ISNULL(p.total_increase, 0)) AS DECIMAL(18, 3)) AS TotalIncrease,
    CAST(SUM(ISNULL(p.total_deduction, 0)) AS DECIMAL(18, 3)) AS TotalDeduction,
    MIN(p.calc_time) AS CalcFrom,
    MAX(ISNULL(p.calc_end_time, p.calc_time)) AS CalcTo
FROM payroll_payrollpayload p
INNER JOIN personnel_employee e
    ON e.id = p.employee_id
WHERE p.calc_time <= @DateTo
  AND ISNULL(p.calc_end_time, p.calc_time) >= @DateFrom
GROUP BY e.emp_code
ORDER BY e.emp_code;
"
    End Function

    Private Function GetBioTimePostgrePayrollSql() As String
        ' Gives the same result as the SQL Server query, in PostgreSQL syntax. PostgreSQL
        ' lowercases unquoted names, so the aliases are quoted to keep their mixed case and match
        ' the CreateBioTimePayrollTable columns by name.
        Return "
SELECT
    e.emp_code::text AS ""EmpID_BioTime"",
    SUM(COALESCE(p.net_pay, p.total_salary, 0))::numeric(18, 3) AS ""NetSalary"",
    SUM(COALESCE(p.basic_salary, 0))::numeric(18, 3) AS ""BasicSalary"",
    SUM(COALESCE(p.total_increase, 0))::numeric(18, 3) AS ""TotalIncrease"",
    SUM(COALESCE(p.total_deduction, 0))::numeric(18, 3) AS ""TotalDeduction"",
    MIN(p.calc_time) AS ""CalcFrom"",
    MAX(COALESCE(p.calc_end_time, p.calc_time)) AS ""CalcTo""
FROM payroll_payrollpayload p
INNER JOIN personnel_employee e
    ON e.id = p.employee_id
WHERE p.calc_time <= @DateTo
  AND COALESCE(p.calc_end_time, p.calc_time) >= @DateFrom
GROUP BY e.emp_code
ORDER BY e.emp_code;
"
    End Function

    Private Function CreateBioTimePayrollTable() As DataTable
        ' Fixed schema for both server types; the data adapters fill these columns by matching
        ' names. An empty table with this schema is returned when the connection settings are
        ' incomplete.
        Dim dt As New DataTable
        With dt.Columns
            .Add("EmpID_BioTime", GetType(String))
            .Add("NetSalary", GetType(Decimal))
            .Add("BasicSalary", GetType(Decimal))
            .Add("TotalIncrease", GetType(Decimal))
            .Add("TotalDeduction", GetType(Decimal))
            .Add("CalcFrom", GetType(Date))
            .Add("CalcTo", GetType(Date))
        End With
        Return dt
    End Function

    Public Function GetAttendanceSummary(DateFrom As Date, DateTo As Date) As DataTable
        Try
            Dim _DTAttendanceSummary = CreateBioTimePayrollTable()

            Dim ServerName = GetProgSettingText("BioServerName")
            Dim UserName = GetProgSettingText("BioUserName")
            Dim Password = GetProgSettingText("BioPassword")
            Dim bioDatabaseName = GetProgSettingText("BioDatabaseName")

            ' If any of the four settings is empty, an empty table is returned rather than
            ' Nothing. Nothing is returned only after an error, so callers must handle both cases.
            If ServerName = "" Or UserName = "" Or Password = "" Or bioDatabaseName = "" Then
                Return _DTAttendanceSummary
            End If

            Dim ServerType = GetBioTimeServerTypeValue()
            Dim biotimeVersion = GetBioTimeVersionValue()

            If ServerType = 1 Then
                Dim PosgreHost As String = ""
                Dim PosgrePort As Integer = 0

                SplitBioTimePostgreServer(ServerName, PosgreHost, PosgrePort)

                ' The PostgreSQL path sets a 15-second connect timeout and a 120-second command
                ' timeout; the SQL Server path below keeps the provider defaults.
                Dim builder As New Npgsql.NpgsqlConnectionStringBuilder
                builder.Host = PosgreHost
                builder.Port = PosgrePort
                builder.Database = bioDatabaseName
                builder.Username = UserName
                builder.Password = Password
                builder.Timeout = 15
                builder.CommandTimeout = 120
                ' The connection string built here is kept in the module field _connectionString,
                ' replacing any earlier value.
                _connectionString = builder.ConnectionString

                Using connection As New Npgsql.NpgsqlConnection(_connectionString)
                    Using command As New Npgsql.NpgsqlCommand(GetBioTimePostgrePayrollSql, connection)
                        command.Parameters.Add("@DateFrom", NpgsqlTypes.NpgsqlDbType.Date).Value = DateFrom.Date
                        command.Parameters.Add("@DateTo", NpgsqlTypes.NpgsqlDbType.Date).Value = DateTo.Date

                        Using adapter As New Npgsql.NpgsqlDataAdapter(command)
                            _DTAttendanceSummary.Rows.Clear()
                            adapter.Fill(_DTAttendanceSummary)
                        End Using
                    End Using
                End Using
            Else
                Dim builder As New SqlClient.SqlConnectionStringBuilder
                builder.DataSource = ServerName
                builder.InitialCatalog = bioDatabaseName
                builder.UserID = UserName
                builder.Password = Password
                _connectionString = builder.ConnectionString

                Using connection As New SqlClient.SqlConnection(_connectionString)
                    Using command As New SqlClient.SqlCommand(GetBioTimeSqlServerPayrollSql, connection)
                        command.Parameters.Add("@DateFrom", SqlDbType.Date).Value = DateFrom.Date
                        command.Parameters.Add("@DateTo", SqlDbType.Date).Value = DateTo.Date

                        Using adapter As New SqlClient.SqlDataAdapter(command)
                            _DTAttendanceSummary.Rows.Clear()
                            adapter.Fill(_DTAttendanceSummary)
                        End Using
                    End Using
                End Using
            End If

            Return _DTAttendanceSummary
        Catch ex As Exception
            ' Errors are shown through FrmVelratoErrorDetails, and the method then returns
            ' Nothing.
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                        "خطأ في جلب البيانات من جهاز البصمة.",
                        ex,
                        "TelvaBexModule.GetAttendanceSummary",
                        Nothing,
                        "خطأ في جلب البيانات من جهاز البصمة" & vbCrLf & ex.Message,
                        MessageBoxIcon.Error,
                        ""
                    )
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Written by GetAttendanceSummary each time it builds a BioTime connection, so it holds the
    ''' last connection string built.
    ''' </summary>
    Private _connectionString = ""
    Public Function GetBuildDate() As DateTime
        ' Get the build date of the current project
        Dim versionInfo As Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
        ' Follows the automatic version numbering of .NET, where Build counts days since the base
        ' date and Revision counts two-second units since midnight. Build 8000 with Revision 21600
        ' gives 8,000 days plus 43,200 seconds, which is noon of that day.
        Dim buildDate As DateTime = New DateTime(2000, 1, 1) _
            .AddDays(versionInfo.Build) _
            .AddSeconds(versionInfo.Revision * 2)
        Return buildDate
    End Function

    <Obsolete("فحص التحديث أصبح عبر System.Version ولا يمنع تشغيل النظام.")>
    Public Function IsUpdateRequired() As Integer
        ' Always returns 0.
        Return 0
    End Function

    ''' <summary>
    '''  Apply theme 
    ''' </summary>
    Public Sub LoadUserTheme()
        VelratoProductThemePolicy.ApplyForCurrentProduct()
    End Sub

    Private Function SafeString(value As Object) As String
        ' Nothing and DBNull become ""; other values come back as trimmed text.
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""
        Return value.ToString.Trim
    End Function


    Public Sub SaveUserTheme(UserNo As Integer)
        ' Nothing is saved without a logged-in user row. The current skin and palette are written
        ' for the UserNo argument, and an empty palette name is stored as NULL.
        If IsNothing(UserDr) Then Exit Sub

        Dim currentSkinName As String = DevExpress.LookAndFeel.UserLookAndFeel.Default.ActiveSkinName
        Dim currentPaletteName As String = DevExpress.LookAndFeel.UserLookAndFeel.Default.ActiveSvgPaletteName

        Using connection As New SqlClient.SqlConnection(OBJ.SQLconn.ConnectionString)
            Dim sql = "UPDATE TblUser SET SkinName = @SkinName, PaletteName = @PaletteName WHERE UserNo = @UserNo"

            Using command As New SqlClient.SqlCommand(sql, connection)
                command.Parameters.Add("@SkinName", SqlDbType.NVarChar, 100).Value = currentSkinName
                If String.IsNullOrWhiteSpace(currentPaletteName) Then
                    command.Parameters.Add("@PaletteName", SqlDbType.NVarChar, 100).Value = DBNull.Value
                Else
                    command.Parameters.Add("@PaletteName", SqlDbType.NVarChar, 100).Value = currentPaletteName
                End If
                command.Parameters.Add("@UserNo", SqlDbType.Int).Value = UserNo

                connection.Open()
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' True when the logged-in user must be restricted by the cashbox field on TblUser.
    ''' By default this relates to AllowChangeEsalKhazena and applies to cashboxes, banks, and credit card cashboxes.
    ''' </summary>
    ''' <param name="permissionFieldName">Usually AllowChangeEsalKhazena.</param>
    Public Function IsUserKhazenaSearchRestricted(Optional permissionFieldName As String = "AllowChangeEsalKhazena") As Boolean
        ' A missing user row or permission column means no restriction; otherwise the user is
        ' restricted when the permission value converts to 0.
        If IsNothing(UserDr) Then Return False
        If UserDr.Table Is Nothing OrElse Not UserDr.Table.Columns.Contains(permissionFieldName) Then Return False

        Return OBJ.ToDec(UserDr(permissionFieldName)) = 0
    End Function

    ''' <summary>
    ''' Builds a WHERE condition from TblUser.KhazenaID and TblUser.CardKhazenaID for searches that must
    ''' only show cashboxes assigned to the logged-in user.
    ''' </summary>
    ''' <param name="permissionFieldName">Usually AllowChangeEsalKhazena.</param>
    ''' <param name="treeAlias">Alias used by the search query. Defaults to a.</param>
    Public Function UserKhazenaSearchCondition(Optional permissionFieldName As String = "AllowChangeEsalKhazena", Optional treeAlias As String = "a") As String
        ' An unrestricted user gets an empty string. A restricted user with neither cashbox set
        ' gets WHERE 1=0, which makes the search return no rows.
        If Not IsUserKhazenaSearchRestricted(permissionFieldName) Then Return ""

        Dim treeIDs As New List(Of Long)

        If UserDr.Table.Columns.Contains("KhazenaID") Then
            Dim khazenaID As Long = OBJ.ToDec(UserDr("KhazenaID"))
            ' Zero ids and duplicates are skipped, so a KhazenaID of 5 and a CardKhazenaID of 5
            ' produce a single 5.
            If khazenaID <> 0 AndAlso Not treeIDs.Contains(khazenaID) Then treeIDs.Add(khazenaID)
        End If

        If UserDr.Table.Columns.Contains("CardKhazenaID") Then
            Dim cardKhazenaID As Long = OBJ.ToDec(UserDr("CardKhazenaID"))
            If cardKhazenaID <> 0 AndAlso Not treeIDs.Contains(cardKhazenaID) Then treeIDs.Add(cardKhazenaID)
        End If

        If treeIDs.Count = 0 Then Return "WHERE 1=0"

        Dim aliasText As String = ""
        If Not String.IsNullOrWhiteSpace(treeAlias) Then aliasText = treeAlias.Trim & "."

        ' The condition begins with WHERE, so it has to stand in for the search query's own WHERE
        ' rather than extend it. With alias a and ids 5 and 9 the result is WHERE a.TreeID IN
        ' (5,9); a blank alias drops the prefix.
        Return "WHERE " & aliasText & "TreeID IN (" & String.Join(",", treeIDs) & ")"
    End Function

    ''' <summary>
    ''' Asynchronously sets the account balance (TblTree) in a separate task.
    ''' </summary>
    Public Async Function SetTreeMelsavel_Async(_TreeID As Long) As Task
        ' Completes when the refresh task finishes. That task catches and reports its own errors,
        ' so the Await never throws for a failed refresh.
        Await QueueTreeMelsavelForConnection(_TreeID, OBJ.SQLconn.ConnectionString)
    End Function

    ''' <summary>
    ''' Asynchronously sets the currency rates (TblTreeMelsavel) in a separate task.
    ''' </summary>
    Public Async Function SetTreeCurrSarf_Async(Optional SelectedTreeID As Integer = 0) As Task
        ' Same as SetTreeMelsavel_Async; the default 0 refreshes every account in TblTree, one at
        ' a time.
        Await QueueTreeCurrSarfForConnection(SelectedTreeID, OBJ.SQLconn.ConnectionString)
    End Function

    ' The branch condition (" AND ...", or empty) an admission lookup on Vw_AdmissionNo appends:
    ' the admissions of the branches the user may see, built by the shared document-branch scope
    ' from numeric branch ids only. A company whose admissions carry no BranchID gets no filter.
    Public Function AdmHospitalBranchFilterAndClause() As String
        If Not MedicalClinicalSql.ColumnExists("Vw_AdmissionNo", "BranchID") Then Return ""
        Return VelratoBranchScope.DocumentCondition("BranchID")
    End Function

End Module
