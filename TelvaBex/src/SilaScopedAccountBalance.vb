' Builds an account statement for a web session and then checks that it still holds.
' ReadWebStatement opens an unpooled connection and stamps it with the session ID as a read-only
' session_context key. It then has ReadWebStatementCaptured read the statement inside one
' serializable transaction. After commit, IsWebStatementCurrent rechecks the request, the accounts
' and the currency licence on a fresh connection. The constants are SQL fragments for dynamic
' batches.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaScopedAccountBalance
    ''' <summary>
    ''' True only when all three rollover tables and the OpeningModeCode column exist, so it can
    ''' guard an IF before the legacy opening tables are touched.
    ''' </summary>
    Friend Const LegacyOpeningTables As String = "OBJECT_ID(N'dbo.TblFiscalYearRollover',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblFiscalYearRolloverBalance',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblFiscalYearDatabaseState',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblFiscalYearRollover',N'OpeningModeCode') IS NOT NULL"
    Friend Const LegacyOpeningParameters As String = "@inScope bit,@cost bigint,@from datetime2,@until datetime2"
    ''' <summary>
    ''' Maps outer variables onto the parameters declared in LegacyOpeningParameters; names on the
    ''' left must match that list.
    ''' </summary>
    Friend Const LegacyOpeningArguments As String = "@inScope=@openingInScope,@cost=@openingCost,@from=@openingFrom,@until=@openingTo"
    Private Const BranchSnapshotSql As String = "DECLARE @enabled bit=0,@privacy bit=0; IF COL_LENGTH(N'dbo.TblProgSetting',N'UseBranches') IS NOT NULL EXEC sys.sp_executesql N'SELECT TOP(1) @flag=CONVERT(bit,ISNULL(UseBranches,0)) FROM dbo.TblProgSetting WITH(HOLDLOCK) WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber',N'@flag bit OUTPUT',@enabled OUTPUT; IF COL_LENGTH(N'dbo.TblProgSetting',N'DocumentClassificationEnabled') IS NOT NULL EXEC sys.sp_executesql N'SELECT TOP(1) @flag=CONVERT(bit,ISNULL(DocumentClassificationEnabled,0)) FROM dbo.TblProgSetting WITH(HOLDLOCK) WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber',N'@flag bit OUTPUT',@privacy OUTPUT; IF @privacy=1 AND NOT (LEFT(APP_NAME(),13)=N'SilaPrivacy1|' OR SESSION_CONTEXT(N'sila_privacy_session') IS NOT NULL OR SESSION_CONTEXT(N'sila_web_session') IS NOT NULL) SET @privacy=0; IF NOT EXISTS(SELECT 1 FROM dbo.TblProgSetting WITH(HOLDLOCK) WHERE ISNULL(ProgGroupNo,0)=0) THROW 51690,N'تعذر قراءة إعداد الشركة.',1; SELECT @enabled Enabled,@privacy PrivacyEnabled; IF @enabled=1 BEGIN SELECT BranchID,ISNULL(BranchName,N'') BranchName,CONVERT(bit,ISNULL(IsMainBranch,0)) IsMainBranch,CONVERT(bit,ISNULL(HideBranch,0)) HideBranch FROM dbo.TblBranch WITH(HOLDLOCK) WHERE Del=0 ORDER BY BranchID; SELECT ISNULL(BranchID,0) BranchID FROM dbo.TblUser WITH(HOLDLOCK) WHERE UserNo=@actor UNION SELECT ub.BranchID FROM dbo.TblUserBranch ub WITH(HOLDLOCK) JOIN dbo.TblBranch b WITH(HOLDLOCK) ON b.BranchID=ub.BranchID AND b.Del=0 WHERE ub.UserNo=@actor AND ub.Del=0 ORDER BY BranchID; END;"
    Friend Shared Function ReadWebStatement(ByVal source As String, ByVal sessionID As Guid, ByVal actor As Long, ByVal treeID As Long, ByVal fromDate As Date, ByVal toDate As Date, Optional ByVal selectedBranch As Long? = Nothing, Optional ByVal currencyID As Long = 0, Optional ByVal costID As Long? = Nothing, Optional ByVal projectID As Long? = Nothing, Optional ByVal capability As String = "accounting.accountmovement", Optional ByVal waitingOnly As Boolean = False, Optional ByVal orderByDate As Boolean = True) As SilaWebNativeStatement
        ' Pooling is off so this session, with its read-only context key, ends when the connection
        ' is disposed.
        Dim builder = New SqlConnectionStringBuilder(source) With {.Pooling = False}
        Dim result As SilaWebNativeStatement
        Using connection = New SqlConnection(builder.ConnectionString)
            connection.Open()
            ' Set before the transaction so every statement in it sees the key; read_only stops
            ' later code on this session from changing it.
            VelratoStoreRepository.Exec(connection, Nothing, "EXEC sys.sp_set_session_context @key=N'sila_web_session',@value=@s,@read_only=1", "@s", sessionID.ToString())
            ' Serializable holds range locks until commit, so the reads inside see one consistent
            ' set of rows.
            Using tx = connection.BeginTransaction(IsolationLevel.Serializable)
                result = ReadWebStatementCaptured(connection, tx, source, sessionID, actor, treeID, fromDate, toDate, selectedBranch, currencyID, costID, projectID, capability, waitingOnly, orderByDate)
                tx.Commit()
            End Using
        End Using
        ' Runs after commit; if accounts or licence changed meanwhile, the caller gets an
        ' exception, not the result.
        If Not IsWebStatementCurrent(result) Then Throw New UnauthorizedAccessException("تغيرت صلاحية كشف الحساب. أعد الطلب.")
        Return result
    End Function
    Friend Shared Function IsWebStatementCurrent(ByVal result As SilaWebNativeStatement) As Boolean
        If result Is Nothing OrElse result.Request Is Nothing OrElse Not IsCurrentRequest(result.Request) OrElse result.AccountIDs Is Nothing OrElse result.AccountIDs.Length = 0 Then Return False
        Try
            Using connection = New SqlConnection(result.Request.Source)
                connection.Open()
                ' Invariant formatting of Long values keeps the IN list to digits and commas.
                Dim ids = String.Join(",", result.AccountIDs.Select(Function(id) id.ToString(Globalization.CultureInfo.InvariantCulture)))
                ' Compared against the distinct count: for IDs {5,5,7}, distinct is 2; if 7 was
                ' deleted, COUNT gives 1 and the result is False. Hidden accounts count only when
                ' CanSeeHidden.
                If Convert.ToInt32(VelratoStoreRepository.Scalar(connection, Nothing, "SELECT COUNT(*) FROM dbo.TblTree WHERE TreeID IN(" & ids & ") AND ISNULL(Del,0)=0" & If(result.CanSeeHidden, "", " AND ISNULL(HideTree,0)=0"), Array.Empty(Of Object)()), Globalization.CultureInfo.InvariantCulture) <> result.AccountIDs.Distinct().Count() Then Return False
                ' With a currency selected, exactly one available currency licence row is
                ' required; zero or two fail.
                If result.SelectedCurrency > 0L AndAlso Convert.ToInt32(VelratoStoreRepository.Scalar(connection, Nothing, "SELECT COUNT(*) FROM sila_web.FeatureLicense WHERE Feature=N'currency' AND Available=1", Array.Empty(Of Object)()), Globalization.CultureInfo.InvariantCulture) <> 1 Then Return False
            End Using
            Return True
        Catch
            Return False
        End Try
    End Function
End Class
