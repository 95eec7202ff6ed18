' Builds trial-balance tables from posted journal lines: per account, a net opening amount, period
' debits and credits, and derived opening and closing debit and credit columns. Load and
' LoadScoped open their own serializable transaction. The Within variants run inside a caller's
' serializable transaction and first check the branch scope's source, a document-classification
' probe and header completeness, throwing rather than returning partial figures. BuildReadCommand
' assembles the aggregate SQL from BuildAccountScope, DimensionFilter and an extra filter, and
' CompleteRows derives the balance columns and drops rows whose amounts are all zero.
' SilaTrialBalanceRequest carries a report's inputs.
Imports System.Data.SqlClient

Friend NotInheritable Class SilaTrialBalanceDataService
Private Sub New()
End Sub

    ''' <summary>
    ''' Passing zero for project, branch and main branch makes DimensionFilter add no dimension
    ''' conditions.
    ''' </summary>
    Public Shared Function Load(connectionString As String, fromDate As Date, toDate As Date, Optional treeID As Long = 0, Optional parentLevel As Integer = 0, Optional treeCostID As Long = 0) As DataTable
        Return LoadScoped(connectionString, fromDate, toDate, treeID, parentLevel, treeCostID, 0, 0, 0)
    End Function

Public Shared Function LoadScoped(connectionString As String, fromDate As Date, toDate As Date, treeID As Long, parentLevel As Integer, treeCostID As Long,
projectID As Long, branchID As Long, mainBranchID As Long) As DataTable
Using connection As New SqlConnection(connectionString)
    connection.Open()
    ' Serializable isolation keeps the rows read stable until the commit below.
    Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
        Dim resultDataTable = New DataTable("MyDT")
        ' The scope is entered before the aggregate read and disposed before the commit.
        Using classified = SilaClassifiedCostReadScope.Enter(connection, transaction, False)
            Using command = BuildReadCommand(connection, transaction, fromDate, toDate, treeID, parentLevel, treeCostID, projectID, branchID, mainBranchID, "")
                Using adapter As New SqlDataAdapter(command)
                    adapter.Fill(resultDataTable)
                End Using
            End Using
        End Using
        ' CompleteRows works only on the filled in-memory table, so committing first releases the
        ' locks without losing anything.
        transaction.Commit()
        Return CompleteRows(resultDataTable)
    End Using
End Using
End Function

Friend Shared Function LoadNativeWithin(connection As SqlConnection, transaction As SqlTransaction, fromDate As Date, toDate As Date, treeID As Long,
parentLevel As Integer, treeCostID As Long, projectID As Long, branch As SilaFinancialBranchReadScope) As DataTable
' The transaction must belong to this connection and be serializable, so the probe, the
' completeness count and the read all see the same locked data.
If connection Is Nothing OrElse transaction Is Nothing OrElse transaction.Connection IsNot connection OrElse
transaction.IsolationLevel <> IsolationLevel.Serializable Then Throw New ArgumentException("A captured read transaction is required.")
If branch Is Nothing OrElse branch.Denied OrElse branch.UnavailableReason <> "" Then Throw New UnauthorizedAccessException("The financial branch scope is unavailable.")
' Only DataSource and InitialCatalog are compared, case-insensitively; other connection-string
' settings may differ.
Dim configured = New SqlConnectionStringBuilder(branch.Source)
Dim existing = New SqlConnectionStringBuilder(connection.ConnectionString)
If Not String.Equals(configured.DataSource, existing.DataSource, StringComparison.OrdinalIgnoreCase) OrElse Not String.Equals(configured.InitialCatalog, existing.InitialCatalog, StringComparison.OrdinalIgnoreCase) Then Throw New UnauthorizedAccessException("The financial scope belongs to another source.")
' The column check comes first and the inner query goes through sp_executesql, so a database
' without DocumentClassificationEnabled never compiles a reference to it and yields 0. It yields 1
' only when the group-0 setting is on and the session is tagged by the application-name prefix or
' either session-context key.
Using probe As New SqlCommand("IF COL_LENGTH(N'dbo.TblProgSetting',N'DocumentClassificationEnabled') IS NULL SELECT 0 ELSE EXEC sys.sp_executesql N'SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblProgSetting WITH(HOLDLOCK) WHERE ISNULL(ProgGroupNo,0)=0 AND DocumentClassificationEnabled=1) AND (LEFT(APP_NAME(),13)=N''SilaPrivacy1|'' OR SESSION_CONTEXT(N''sila_privacy_session'') IS NOT NULL OR SESSION_CONTEXT(N''sila_web_session'') IS NOT NULL) THEN 1 ELSE 0 END'", connection, transaction)
If CInt(probe.ExecuteScalar()) <> 0 Then Throw New InvalidOperationException("The native trial balance cannot prove classified financial completeness.")
End Using
Dim parameters As List(Of SqlParameter) = Nothing
' BuildFilter returns a SQL fragment and may fill parameters, which stays Nothing when no
' parameters are needed.
Dim branchFilter = branch.BuildFilter("q.BranchID", "@studioTrialBranch", parameters)
' The identity condition goes only into the main read; the completeness count below uses the plain
' branch filter.
Dim postedFilter = branchFilter & SilaAccountStatementQueryScope.IdentityCondition("n", "q", "DocumentID")
Dim scopeCTE = String.Empty, accountFilter = String.Empty
BuildAccountScope(treeID, scopeCTE, accountFilter)
' The LEFT JOIN makes lines with no header count. Lines up to the end of ToDate are counted when
' their header is missing, undated, deleted or waiting, or has an invalid user, type or ID, or a
' type or ID that differs from the line's.
Dim missingSQL = (If(scopeCTE = "", "", "WITH " & scopeCTE.TrimEnd(" "c, ","c) & " ")) &
"SELECT COUNT_BIG(*) FROM dbo.TblQaid q LEFT JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID " &
"WHERE q.DocumentWait<>1 AND q.Del<>1 AND (@TreeCostID=0 OR q.TreeCostID=@TreeCostID)" & accountFilter &
DimensionFilter(projectID, 0, 0) & branchFilter & " AND (n.DocumentDate IS NULL OR n.DocumentDate<DATEADD(day,1,@ToDate)) AND " &
"(n.QaidID IS NULL OR n.DocumentDate IS NULL OR ISNULL(n.Del,0)=1 OR ISNULL(n.DocumentWait,1)=1 OR n.SaveUser IS NULL OR n.SaveUser<0 OR " &
"n.DocumentType IS NULL OR n.DocumentType<=0 OR n.DocumentID IS NULL OR n.DocumentID<=0 OR " &
"q.DocumentType<>n.DocumentType OR q.DocumentID<>n.DocumentID OR q.DocumentType IS NULL OR q.DocumentID IS NULL)" & If(treeID > 0, " OPTION(MAXRECURSION 100)", "")
Using missingCommand As New SqlCommand(missingSQL, connection, transaction)
    missingCommand.CommandTimeout = 60
    missingCommand.Parameters.Add("@TreeID", SqlDbType.BigInt).Value = treeID
    missingCommand.Parameters.Add("@TreeCostID", SqlDbType.BigInt).Value = treeCostID
    missingCommand.Parameters.Add("@ToDate", SqlDbType.Date).Value = toDate.Date
    ' Branch ID 0 is passed because branch filtering here comes only from the scope's own fragment
    ' and parameters.
    AddDimensionParameters(missingCommand, projectID, 0)
    If parameters IsNot Nothing Then
        For Each parameter In parameters
            ' Each command gets clones, because a SqlParameter cannot belong to two commands'
            ' parameter collections at once.
            missingCommand.Parameters.Add(CType(DirectCast(parameter, ICloneable).Clone(), SqlParameter))
        Next
    End If
    ' Any incomplete line aborts the load before a single figure is read.
    If CLng(missingCommand.ExecuteScalar()) <> 0 Then Throw New InvalidOperationException("The native trial balance has incomplete posted header data.")
End Using
Using command = BuildReadCommand(connection, transaction, fromDate, toDate, treeID, parentLevel, treeCostID, projectID, 0, 0, postedFilter)
    If parameters IsNot Nothing Then
        For Each parameter In parameters
            command.Parameters.Add(CType(DirectCast(parameter, ICloneable).Clone(), SqlParameter))
        Next
    End If
    Dim result As New DataTable("MyDT")
    Using adapter As New SqlDataAdapter(command)
        adapter.Fill(result)
    End Using
    Return CompleteRows(result)
End Using
End Function

''' <summary>
''' Runs LoadNativeWithin, then attaches account-tree metadata in the same transaction; includeZero
''' adds rows for untouched leaf accounts.
''' </summary>
Friend Shared Function LoadNativeCatalogWithin(connection As SqlConnection, transaction As SqlTransaction, fromDate As Date, toDate As Date,
treeID As Long, parentLevel As Integer, treeCostID As Long, projectID As Long, branch As SilaFinancialBranchReadScope, level As Integer, includeZero As Boolean) As DataTable
' Level 0 keeps one row per account and level 3 groups rows through
' SilaTrialBalancePresentation.GroupRows; any other level throws.
If level <> 0 AndAlso level <> 3 Then Throw New ArgumentException("طريقة عرض ميزان المراجعة غير متاحة.")
Dim result = LoadNativeWithin(connection, transaction, fromDate, toDate, treeID, parentLevel, treeCostID, projectID, branch)
Dim scopeCTE = String.Empty, accountFilter = String.Empty
BuildAccountScope(treeID, scopeCTE, accountFilter)
' For each tree node the query reports whether it has no undeleted child (IsLeaf) and its lowest
' TreeID_3 group from ViewTree, falling back to the node itself. With treeID 0 the whole tree is
' loaded.
Dim posted = If(scopeCTE = "", "", "WITH " & scopeCTE.TrimEnd(" "c, ","c) & " ") &
"SELECT t.TreeID,t.TreeParentID,t.TreeLevel,t.TreeNum,t.TreeName,ISNULL(t.Del,0) Del,ISNULL(t.HideTree,0) HideTree," &
"CASE WHEN EXISTS(SELECT 1 FROM dbo.TblTree ch WHERE ch.TreeParentID=t.TreeID AND ISNULL(ch.Del,0)<>1) THEN 0 ELSE 1 END IsLeaf," &
"COALESCE(v.TreeID_3,t.TreeID) TreeID_3,COALESCE(v.TreeName_3,t.TreeName) TreeName_3,COALESCE(p.TreeNum,t.TreeNum) TreeNum_3 " &
"FROM dbo.TblTree t WITH(HOLDLOCK) OUTER APPLY(SELECT TOP(1) TreeID_3,TreeName_3 FROM dbo.ViewTree v WHERE v.TreeID=t.TreeID ORDER BY TreeID_3) v " &
"LEFT JOIN dbo.TblTree p ON p.TreeID=v.TreeID_3" & If(treeID = 0, "", " WHERE t.TreeID=@TreeID OR t.TreeID IN(SELECT TreeID FROM Scope) OPTION(MAXRECURSION 100)")
Dim catalog = VelratoStoreRepository.Table(connection, transaction, posted, "@TreeID", treeID)
Dim nodes = New Dictionary(Of Long, DataRow)()
' Dictionary.Add throws if the catalog returns the same TreeID twice.
For Each row As DataRow In catalog.Rows : nodes.Add(CLng(row("TreeID")), row) : Next
If includeZero Then
    Dim present = New HashSet(Of Long)()
    For Each row As DataRow In result.Rows : present.Add(CLng(row("TreeID"))) : Next
    For Each item In nodes
        Dim node = item.Value
        ' Zero rows are added after CompleteRows, so they survive even though every amount is 0.
        ' Only leaf accounts that are not deleted, not hidden and absent from the result get one.
        If Not present.Contains(item.Key) AndAlso CInt(node("Del")) <> 1 AndAlso CInt(node("HideTree")) <> 1 AndAlso CInt(node("IsLeaf")) = 1 Then
            Dim zero = result.NewRow()
            For Each column In New String() {"TreeID", "TreeNum", "TreeName", "TreeID_3", "TreeNum_3", "TreeName_3"}
                zero(column) = node(column)
            Next
            For Each column In New String() {"ma1", "da1", "ma", "da", "ma2", "da2", "melsavel"}
                zero(column) = 0D
            Next
            result.Rows.Add(zero)
        End If
    Next
End If
If level = 3 Then
    result = SilaTrialBalancePresentation.GroupRows(result)
Else
    ' At level 0 each row counts as one account, and as one missing account when IsMissingAccount
    ' says so.
    result.Columns.Add("IsGroup", GetType(Boolean))
    result.Columns.Add("AccountCount", GetType(Integer))
    result.Columns.Add("MissingAccountCount", GetType(Integer))
    For Each row As DataRow In result.Rows
        row("IsGroup") = False
        row("AccountCount") = 1
        row("MissingAccountCount") = If(SilaTrialBalancePresentation.IsMissingAccount(row), 1, 0)
    Next
End If
' Parent and level come from the catalog. At level 3 a TreeID missing from the catalog is looked
' up alone in TblTree, and at level 0 it keeps DBNull.
result.Columns.Add("TreeParentID", GetType(Long))
result.Columns.Add("TreeLevel", GetType(Integer))
For Each row As DataRow In result.Rows
    Dim node As DataRow = Nothing
    If nodes.TryGetValue(CLng(row("TreeID")), node) Then
        row("TreeParentID") = node("TreeParentID")
        row("TreeLevel") = node("TreeLevel")
    ElseIf level = 3 Then
        Dim fallback = VelratoStoreRepository.Table(connection, transaction, "SELECT TreeParentID,TreeLevel FROM dbo.TblTree WITH(HOLDLOCK) WHERE TreeID=@id", "@id", CLng(row("TreeID")))
        If fallback.Rows.Count = 1 Then row("TreeParentID") = fallback.Rows(0)("TreeParentID") : row("TreeLevel") = fallback.Rows(0)("TreeLevel")
    End If
Next
Return result
End Function

Private Shared Function BuildReadCommand(connection As SqlConnection, transaction As SqlTransaction, fromDate As Date, toDate As Date, treeID As Long, parentLevel As Integer, treeCostID As Long, projectID As Long, branchID As Long, mainBranchID As Long, authorityFilter As String) As SqlCommand
' Time parts are ignored. A ToDate on the last representable day is rejected because
' DATEADD(day,1,@ToDate) would overflow.
If fromDate.Date > toDate.Date OrElse toDate.Date = Date.MaxValue.Date Then Throw New ArgumentException("تاريخ البداية يجب ألا يكون بعد تاريخ النهاية.")
' parentLevel is range-checked only when an account subtree is requested.
If treeID <> 0 AndAlso (parentLevel < 1 OrElse parentLevel > 10) Then Throw New ArgumentOutOfRangeException(NameOf(parentLevel))
Dim scopeCTE = String.Empty, accountFilter = String.Empty
BuildAccountScope(treeID, scopeCTE, accountFilter)
' authorityFilter comes last, and any parameters it needs are added by the caller.
accountFilter &= DimensionFilter(projectID, branchID, mainBranchID) & authorityFilter
' Period sums skip opening entries (IsQaidFirst) even when they fall inside the period. Those
' entries go into melsavel instead. DATEADD(day,1,@ToDate) makes the whole last day count. The inner
' join drops lines that have no header.
Dim sql = "WITH " & scopeCTE & "AccountSums AS ( " &
    "SELECT q.TreeID, SUM(CASE WHEN ISNULL(n.IsQaidFirst,0)<>1 AND n.DocumentDate>=@FromDate AND n.DocumentDate<DATEADD(day,1,@ToDate) THEN ISNULL(q.ma,0) ELSE 0 END) AS ma, " &
    "SUM(CASE WHEN ISNULL(n.IsQaidFirst,0)<>1 AND n.DocumentDate>=@FromDate AND n.DocumentDate<DATEADD(day,1,@ToDate) THEN ISNULL(q.da,0) ELSE 0 END) AS da, " &
    "SUM(CASE WHEN (n.IsQaidFirst=1 OR n.DocumentDate<@FromDate) AND n.DocumentDate<DATEADD(day,1,@ToDate) THEN ISNULL(q.ma,0)-ISNULL(q.da,0) ELSE 0 END) AS melsavel " &
    "FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID " &
    "WHERE q.DocumentWait<>1 AND q.Del<>1 AND (@TreeCostID=0 OR q.TreeCostID=@TreeCostID)" & accountFilter & " " &
    "GROUP BY q.TreeID) " &
    "SELECT CAST(0 AS decimal(19,4)) ma1, CAST(0 AS decimal(19,4)) da1, CAST(0 AS decimal(19,4)) ma2, CAST(0 AS decimal(19,4)) da2, " &
    "s.TreeID, " &
    "COALESCE(t.TreeName,N'حساب غير موجود في دليل الحسابات (المعرف: '+CONVERT(nvarchar(20),s.TreeID)+N')') AS TreeName, " &
    "COALESCE(meta.TreeID_3,t.TreeID,-s.TreeID) AS TreeID_3, " &
    "COALESCE(meta.TreeName_3,t.TreeName,N'حساب غير موجود في دليل الحسابات (المعرف: '+CONVERT(nvarchar(20),s.TreeID)+N')') AS TreeName_3, " &
    "s.ma,s.da,s.melsavel,COALESCE(parent.TreeNum,t.TreeNum,N'#'+CONVERT(nvarchar(20),s.TreeID)) AS TreeNum_3, " &
    "COALESCE(t.TreeNum,N'#'+CONVERT(nvarchar(20),s.TreeID)) AS TreeNum " &
    "FROM AccountSums s " &
    "LEFT JOIN dbo.TblTree t ON t.TreeID=s.TreeID " &
    "OUTER APPLY (SELECT TOP(1) v.TreeID_3,v.TreeName_3 FROM dbo.ViewTree v WHERE v.TreeID=s.TreeID ORDER BY v.TreeID_3) meta " &
    "LEFT JOIN dbo.TblTree parent ON parent.TreeID=meta.TreeID_3 " &
    "ORDER BY TreeID_3,TreeNum,s.TreeID" & If(treeID <> 0, " OPTION(MAXRECURSION 100)", "")
' The SELECT emits ma1, da1, ma2 and da2 as zero placeholders for CompleteRows to fill. An account
' absent from TblTree gets a generated name, TreeNum '#' plus its ID and TreeID_3 equal to minus
' its ID, so it still sorts and shows; for example, ID 42 gives '#42' and -42.
Dim command = New SqlCommand(sql, connection, transaction) With {.CommandTimeout = 60}
command.Parameters.Add("@FromDate", SqlDbType.Date).Value = fromDate.Date
command.Parameters.Add("@ToDate", SqlDbType.Date).Value = toDate.Date
command.Parameters.Add("@TreeID", SqlDbType.BigInt).Value = treeID
command.Parameters.Add("@TreeCostID", SqlDbType.BigInt).Value = treeCostID
AddDimensionParameters(command, projectID, branchID)
Return command
End Function

''' <summary>
''' treeID 0 leaves both strings empty, meaning all accounts. Otherwise it builds a recursive CTE of
''' the node and every descendant, with a trailing ", " so AccountSums can follow it; callers that
''' use Scope alone trim that separator.
''' </summary>
Private Shared Sub BuildAccountScope(treeID As Long, ByRef scopeCTE As String, ByRef accountFilter As String)
    scopeCTE = "" : accountFilter = ""
    If treeID <> 0 Then scopeCTE = "Scope AS (SELECT TreeID, 0 AS Depth FROM dbo.TblTree WHERE TreeID=@TreeID UNION ALL SELECT t.TreeID,p.Depth+1 FROM dbo.TblTree t JOIN Scope p ON t.TreeParentID=p.TreeID), " : accountFilter = " AND (q.TreeID=@TreeID OR q.TreeID IN (SELECT TreeID FROM Scope))"
End Sub

Private Shared Function CompleteRows(result As DataTable) As DataTable
' Filled rows are Unchanged, so Delete only marks them and counting down keeps the indexes valid.
' A row is dropped only when opening, debit and credit are all zero; for example, melsavel 100, ma
' 0 and da 100 stays, with ma1 100 and a closing balance of 0.
For i = result.Rows.Count - 1 To 0 Step -1
    ' melsavel is the net opening balance (debit minus credit). It covers opening entries and lines
    ' dated before FromDate. For example, melsavel -50, ma 200 and da 30 give da1 50, ma1 0, a
    ' balance of 120 and ma2 120.
    Dim row = result.Rows(i), melsavel = CDec(row("melsavel")), debit = CDec(row("ma")), credit = CDec(row("da"))
    row("ma1") = Math.Max(melsavel, 0D) : row("da1") = Math.Max(-melsavel, 0D)
    Dim balance = melsavel + debit - credit
    row("ma2") = Math.Max(balance, 0D) : row("da2") = Math.Max(-balance, 0D)
    If melsavel = 0D AndAlso debit = 0D AndAlso credit = 0D Then row.Delete()
Next
' AcceptChanges is what removes the rows marked by Delete.
result.AcceptChanges()
Return result
End Function

Friend Shared Function DimensionFilter(projectID As Long, branchID As Long, mainBranchID As Long) As String
Dim sql = ""
If projectID > 0 Then sql &= " AND q.ProjectID=@ProjectID"
If branchID > 0 Then sql &= If(branchID = mainBranchID, " AND ISNULL(q.BranchID,@BranchID)=@BranchID", " AND q.BranchID=@BranchID")
Return sql
End Function

''' <summary>
''' Must be called with the IDs passed to DimensionFilter, so every placeholder it emitted gets a
''' parameter.
''' </summary>
Friend Shared Sub AddDimensionParameters(command As SqlCommand, projectID As Long, branchID As Long)
If projectID > 0 Then command.Parameters.Add("@ProjectID", SqlDbType.BigInt).Value = projectID
If branchID > 0 Then command.Parameters.Add("@BranchID", SqlDbType.BigInt).Value = branchID
End Sub
End Class

''' <summary>
''' Holds a trial-balance request's dates, account and cost-center choice, dimensions and display
''' names.
''' </summary>
Friend NotInheritable Class SilaTrialBalanceRequest
Public Property FromDate As Date
Public Property ToDate As Date
Public Property TreeID As Long
Public Property TreeCostID As Long
Public Property ParentLevel As Integer
Public Property TreeName As String
Public Property TreeCostName As String
''' <summary>
''' PermissionScope starts as an empty string rather than Nothing.
''' </summary>
Public Property PermissionScope As String = String.Empty
Public Property ProjectID As Long
Public Property ProjectName As String
Public Property BranchID As Long
Public Property BranchName As String
Public Property MainBranchID As Long
''' <summary>
''' Every member is a value type or a string, so this member-by-member copy shares nothing mutable
''' with the original.
''' </summary>
Public Function Copy() As SilaTrialBalanceRequest
Return New SilaTrialBalanceRequest With {.FromDate = FromDate, .ToDate = ToDate, .TreeID = TreeID, .TreeCostID = TreeCostID, .ParentLevel = ParentLevel, .TreeName = TreeName, .TreeCostName = TreeCostName, .PermissionScope = PermissionScope, .ProjectID = ProjectID, .ProjectName = ProjectName, .BranchID = BranchID, .BranchName = BranchName, .MainBranchID = MainBranchID}
End Function
End Class
