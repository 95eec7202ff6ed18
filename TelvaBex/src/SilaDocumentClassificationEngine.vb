' Turns on and maintains document classification protection in a SQL Server company database.
' TryEngage is the entry path. It returns early when the settings flag is already on and checks
' install rights. Then, in one serializable transaction, it applies embedded schema scripts
' through SilaDocumentClassificationSchema, backfills levels onto TblFatora and TblQaidNo rows,
' and sets the flag. The schema class stamps a database-level extended property with a hash of
' what it ran, so later calls skip the scripts unless they changed or a reapply is forced.
' UserIsWithheld separately reports whether a user is denied confidential or top-secret documents.
Imports System.Globalization
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Friend NotInheritable Class SilaDocumentClassificationEngine
    ''' <summary>
    ''' Returned by TryEngage for lock timeouts, deadlocks and the busy error that Apply raises when
    ''' its app locks are not granted. The three constants here are the only non-Nothing results
    ''' TryEngage gives.
    ''' </summary>
    Friend Const LockedRetryReason As String = "قاعدة الشركة مشغولة الآن فلم تُجهَّز حماية المستندات السرية. أعد المحاولة بعد قليل."
    ''' <summary>
    ''' Returned both when HasInstallRights says no before anything changes and when a
    ''' permission-denied SqlException escapes the engagement transaction.
    ''' </summary>
    Friend Const RightsReason As String =
        "حساب قاعدة البيانات لا يملك صلاحية تجهيز حماية المستندات السرية. اطلب من فني سيلا تجهيزها."
    ''' <summary>
    ''' Fallback for any other exception in TryEngage, including a missing embedded script.
    ''' </summary>
    Friend Const GeneralReason As String = "تعذر تجهيز حماية المستندات السرية الآن. أعد المحاولة بعد قليل."

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Holds the last exception caught by TryEngage. It is assigned only in TryEngage's catch
    ''' blocks, so a later successful call leaves an earlier failure in place; it is shared by all
    ''' callers.
    ''' </summary>
    Friend Shared Property LastFailure As Exception

    ''' <summary>
    ''' Reads the global settings row (ProgGroupNo NULL or 0) and returns False on a database where
    ''' the column does not exist yet. The inner query goes through sp_executesql so it is compiled
    ''' only after COL_LENGTH confirms the column, because a direct reference to a missing column
    ''' would fail when the batch compiles.
    ''' </summary>
    Friend Shared Function IsEngaged(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        Using command As New SqlCommand("IF COL_LENGTH(N'dbo.TblProgSetting',N'DocumentClassificationEnabled') IS NULL " &
                "SELECT 0 " &
                "ELSE EXEC sys.sp_executesql N'SELECT CASE WHEN EXISTS(" &
                "SELECT 1 FROM dbo.TblProgSetting " &
                "WHERE ISNULL(ProgGroupNo,0)=0 AND DocumentClassificationEnabled=1) THEN 1 ELSE 0 END'",
                connection, transaction)
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    ''' <summary>
    ''' Overload for callers holding only a connection string; it opens its own connection, with the
    ''' application name rewritten, and no transaction.
    ''' </summary>
    Friend Shared Function IsEngaged(source As String) As Boolean
        Using connection As New SqlConnection(UnboundSource(source))
            connection.Open()
            Return IsEngaged(connection, Nothing)
        End Using
    End Function

    ''' <summary>
    ''' Returns Nothing when classification is on afterwards, including when it already was, and a
    ''' reason constant otherwise. Rights are checked before the transaction opens, so a denied
    ''' account changes nothing. Any exception inside the Using disposes the uncommitted
    ''' transaction, rolling back scripts, backfills and flag together.
    ''' </summary>
    Friend Shared Function TryEngage(source As String) As String
        Dim unboundSource = SilaDocumentClassificationEngine.UnboundSource(source)
        Try
            Using connection As New SqlConnection(unboundSource)
                connection.Open()
                If IsEngaged(connection, Nothing) Then
                    Return Nothing
                End If

                If Not HasInstallRights(connection) Then
                    Return RightsReason
                End If

                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    SilaDocumentClassificationSchema.ApplyForEngagement(connection, transaction)
                    ' Backfill follows the schema scripts so that any columns and objects they add
                    ' are present when its existence checks run.
                    BackfillInheritedLevels(connection, transaction)
                    ' Sets the flag on every TblProgSetting row still at 0 or NULL, not only the
                    ' global row that IsEngaged reads.
                    Using command As New SqlCommand(
                        "UPDATE dbo.TblProgSetting " &
                        "SET DocumentClassificationEnabled=1 " &
                        "WHERE ISNULL(DocumentClassificationEnabled,0)=0",
                        connection, transaction)
                        command.ExecuteNonQuery()
                    End Using
                    transaction.Commit()
                End Using
            End Using
            Return Nothing
        Catch number As SqlException When number.Number = 1222 OrElse
                number.Number = 1205 OrElse number.Message.Contains("SILA_CLASSIFICATION_SCHEMA_BUSY")
            ' 1222 and 1205 are SQL Server's lock-timeout and deadlock-victim errors. The message
            ' test catches the THROW 51000 from Apply.
            LastFailure = number
            VelratoFailureDiagnostics.Capture(number, "DocumentPrivacy.Engage", "", Nothing)
            Return LockedRetryReason
        Catch permission As SqlException When permission.Number = 229 OrElse permission.Number = 262 OrElse
                permission.Number = 15247 OrElse permission.Number = 300
            ' Permission-denial error numbers get the same message as the up-front rights check.
            LastFailure = permission
            VelratoFailureDiagnostics.Capture(permission, "DocumentPrivacy.Engage", "", Nothing)
            Return RightsReason
        Catch ex As Exception
            LastFailure = ex
            VelratoFailureDiagnostics.Capture(ex, "DocumentPrivacy.Engage", "", Nothing)
            Return GeneralReason
        End Try
    End Function

    ''' <summary>
    ''' True for db_owner members, or when all five listed database permissions are held; any one
    ''' missing gives False. It runs on the bare connection, before TryEngage begins its
    ''' transaction.
    ''' </summary>
    Private Shared Function HasInstallRights(connection As SqlConnection) As Boolean
        Using command As New SqlCommand(
            "SELECT CASE WHEN IS_MEMBER(N'db_owner')=1 OR " &
            "(HAS_PERMS_BY_NAME(NULL,N'DATABASE',N'ALTER ANY SECURITY POLICY')=1 AND " &
            "HAS_PERMS_BY_NAME(NULL,N'DATABASE',N'ALTER ANY USER')=1 AND " &
            "HAS_PERMS_BY_NAME(NULL,N'DATABASE',N'CREATE FUNCTION')=1 AND " &
            "HAS_PERMS_BY_NAME(NULL,N'DATABASE',N'CREATE PROCEDURE')=1 AND " &
            "HAS_PERMS_BY_NAME(NULL,N'DATABASE',N'ALTER')=1) THEN 1 ELSE 0 END",
            connection)
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    ''' <summary>
    ''' Raises levels and never lowers them: each UPDATE touches only rows whose current level, NULL
    ''' counted as 0, is below the derived one. Example: TblItemJardMemo rows for FatoraID 7,
    ''' SheetID 3 at levels 1 and 2 give Level 2. The TblFatora row with FatoraID 7 and DocumentType
    ''' 3 then moves from 0 or 1 to 2, and a row at 2 or 3 is left alone.
    ''' </summary>
    Friend Shared Sub BackfillInheritedLevels(connection As SqlConnection, transaction As SqlTransaction)
        ' The journal step gathers every QaidID referenced by a classified row in the listed
        ' tables; TblGarmetraAmal contributes two columns. fnSilaSourceJournalClassification then
        ' computes each journal's level. This step runs after the TblFatora update and the refresh
        ' procedure, so the TblFatora levels just raised are included.
        Using command As New SqlCommand(
            "IF COL_LENGTH(N'dbo.TblItemJardMemo',N'DocumentClassification') IS NOT NULL AND " &
            "COL_LENGTH(N'dbo.TblItemJardMemo',N'FatoraID') IS NOT NULL " &
            " UPDATE f SET DocumentClassification=m.Level " &
            "FROM dbo.TblFatora f JOIN (" &
            "SELECT FatoraID,SheetID,MAX(ISNULL(DocumentClassification,0)) Level " &
            "FROM dbo.TblItemJardMemo WHERE FatoraID>0 AND DocumentClassification>0 " &
            "GROUP BY FatoraID,SheetID) m ON m.FatoraID=f.FatoraID AND m.SheetID=f.DocumentType " &
            "WHERE ISNULL(f.DocumentClassification,0)<m.Level; " &
            "IF OBJECT_ID(N'dbo.SilaClassificationRefreshReceiptSources',N'P') IS NOT NULL EXEC dbo.SilaClassificationRefreshReceiptSources; " &
            "IF OBJECT_ID(N'dbo.fnSilaSourceJournalClassification',N'IF') IS NOT NULL " &
            " UPDATE q SET DocumentClassification=c.Level FROM dbo.TblQaidNo q " &
            " JOIN (SELECT QaidID FROM dbo.TblFatora WHERE DocumentClassification>0 AND QaidID>0 " &
            "UNION SELECT QaidID FROM dbo.TblEsal WHERE DocumentClassification>0 AND QaidID>0  " &
            " UNION SELECT QaidID FROM dbo.TblFinancialTxn WHERE DocumentClassification>0 AND QaidID>0 " &
            "UNION SELECT QaidID FROM dbo.TblItemJardMemo WHERE DocumentClassification>0 AND QaidID>0  " &
            " UNION SELECT QaidID_GarmetraAmalCost FROM dbo.TblGarmetraAmal WHERE DocumentClassification>0 AND QaidID_GarmetraAmalCost>0 " &
            "UNION SELECT QaidID_GarmetraAmalClose FROM dbo.TblGarmetraAmal WHERE DocumentClassification>0 AND QaidID_GarmetraAmalClose>0) s " &
            "ON s.QaidID=q.QaidID " &
            " CROSS APPLY dbo.fnSilaSourceJournalClassification(q.QaidID) c " &
            "WHERE c.Level IS NOT NULL AND ISNULL(q.DocumentClassification,0)<c.Level;",
            connection, transaction)
            ' Ten-minute timeout because each statement covers whole source tables at once.
            command.CommandTimeout = 600
            command.ExecuteNonQuery()
        End Using

        ' BackfillFamilies adds journal levels from more source tables, in the same transaction
        ' and after the steps above.
        SilaDocumentClassificationSchema.BackfillFamilies(connection, transaction)
    End Sub

    ''' <summary>
    ''' Any Application Name starting with "SilaPrivacy1|" is replaced by "TelvaBex", so
    ''' "Application Name=SilaPrivacy1|x" becomes "Application Name=TelvaBex". Other strings come
    ''' back rebuilt by the builder with the same settings.
    ''' </summary>
    Friend Shared Function UnboundSource(source As String) As String
        Dim builder As New SqlConnectionStringBuilder(source)
        If builder.ApplicationName.StartsWith("SilaPrivacy1|", StringComparison.Ordinal) Then
            builder.ApplicationName = "TelvaBex"
        End If
        Return builder.ConnectionString
    End Function

    ''' <summary>
    ''' Checks three sources in order, stopping at the first hit. The first is a TblSecurity row for
    ''' the user's group with either Bar column 0 or NULL. The second is a TblSecurityPermission
    ''' deny (IsAllowed=0) for either access key, and the third a TblUserPermissionOverride row with
    ''' Effect=-1. Each source is skipped when its table or columns are missing, and user 0 returns
    ''' False without a query.
    ''' </summary>
    Friend Shared Function UserIsWithheld(connection As SqlConnection, userNo As Long) As Boolean
        If userNo = 0 Then Return False
        Using command As New SqlCommand(
            "DECLARE @w int=0; " &
            "IF COL_LENGTH(N'dbo.TblSecurity',N'BarConfidentialDocuments') IS NOT NULL AND " &
            "COL_LENGTH(N'dbo.TblSecurity',N'BarTopSecretDocuments') IS NOT NULL " &
            " EXEC sys.sp_executesql N'SELECT @w=CASE WHEN EXISTS(SELECT 1 FROM dbo.TblUser u " &
            "JOIN dbo.TblSecurity s ON s.GroupNo=u.GroupNo " &
            "WHERE u.UserNo=@u AND (ISNULL(s.BarConfidentialDocuments,0)=0 OR " &
            "ISNULL(s.BarTopSecretDocuments,0)=0)) THEN 1 ELSE 0 END',N'@u bigint,@w int OUTPUT',@u=@u,@w=@w OUTPUT; " &
            "IF @w=0 AND OBJECT_ID(N'dbo.TblSecurityPermission',N'U') IS NOT NULL " &
            " SELECT @w=CASE WHEN EXISTS(SELECT 1 FROM dbo.TblUser u JOIN dbo.TblSecurityPermission p " &
            "ON p.GroupNo=u.GroupNo WHERE u.UserNo=@u AND p.PermissionKey IN " &
            "(N'documents.confidential.access',N'documents.topsecret.access') AND p.IsAllowed=0) THEN 1 ELSE 0 END; " &
            "IF @w=0 AND OBJECT_ID(N'dbo.TblUserPermissionOverride',N'U') IS NOT NULL " &
            " SELECT @w=CASE WHEN EXISTS(SELECT 1 FROM dbo.TblUserPermissionOverride o WHERE o.UserNo=@u AND " &
            "o.PermissionKey IN (N'documents.confidential.access',N'documents.topsecret.access') " &
            "AND o.Effect=-1) THEN 1 ELSE 0 END; SELECT @w;", connection)
            ' @u is bound once here and passed into the inner sp_executesql call, which hands @w
            ' back as OUTPUT.
            command.Parameters.Add("@u", SqlDbType.BigInt).Value = userNo
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
        End Using
    End Function
End Class

Friend NotInheritable Class SilaClassificationAccessException
    Inherits Exception
    Friend Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class

Friend NotInheritable Class SilaDocumentClassificationSchema
    ''' <summary>
    ''' Name of the database extended property holding the hash of the last applied script set;
    ''' ReapplyAfterWebUpgrade also treats its presence as proof of an earlier install.
    ''' </summary>
    Private Const Marker As String = "SilaDocumentClassificationContractSha256"

    ''' <summary>
    ''' Always applied, in this order. Order and names are part of the hashed contract, so
    ''' reordering or renaming an entry triggers a reapply.
    ''' </summary>
    Private Shared ReadOnly NativeScripts As String() = {
        "DocumentClassification.sql",
        "DocumentClassificationSecurity.sql",
        "DocumentClassificationAccounting.sql",
        "DocumentClassificationLinks.sql",
        "DocumentClassificationSources.sql",
        "DocumentClassificationLinkedOperations.sql",
        "DocumentClassificationFamilies.sql"
    }

    ''' <summary>
    ''' Appended after NativeScripts only when the sila_web schema is present and, unless forced,
    ''' its stored contract matches the current web schema script.
    ''' </summary>
    Private Shared ReadOnly WebScripts As String() = {
        "DocumentClassificationWeb.sql",
        "DocumentClassificationWebReports.sql",
        "DocumentClassificationWebBalances.sql",
        "DocumentClassificationWebRemainingReports.sql",
        "DocumentClassificationWebOperationalReports.sql",
        "DocumentClassificationWebShiftReports.sql",
        "DocumentClassificationWebDocuments.sql",
        "DocumentClassificationWebLinks.sql",
        "DocumentClassificationShareOrigin.sql"
    }

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Standalone install on its own connection and serializable transaction. When the stored hash
    ''' already matches, only the app locks are taken.
    ''' </summary>
    Friend Shared Sub EnsureInstalled(source As String)
        Using connection As New SqlConnection(source)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Apply(connection, transaction, force:=False)
                transaction.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Forced reapply, only on databases already carrying the marker or with the flag on; other
    ''' databases are left without classification objects. Forcing bypasses both the hash shortcut
    ''' and the web contract comparison.
    ''' </summary>
    Friend Shared Sub ReapplyAfterWebUpgrade(connection As SqlConnection, transaction As SqlTransaction)
        Dim hasMark = Convert.ToInt32(VelratoStoreRepository.Scalar(connection, transaction,
            "SELECT COUNT(*) FROM sys.extended_properties WHERE class=0 AND name=@name", "@name", Marker)) > 0
        Dim engaged = SilaDocumentClassificationEngine.IsEngaged(connection, transaction)
        If hasMark OrElse engaged Then Apply(connection, transaction, force:=True)
    End Sub

    Friend Shared Sub ApplyForEngagement(connection As SqlConnection, transaction As SqlTransaction)
        Apply(connection, transaction, force:=False)
    End Sub

    ''' <summary>
    ''' Sets each TblQaidNo level to the highest positive level among family rows sharing its
    ''' QaidID, never lowering it. Example: TblKhedma rows for QaidID 12 at levels 1 and 3 lift
    ''' journal 12 to 3 when it holds NULL, 0, 1 or 2. Each UPDATE is dynamic SQL behind existence
    ''' guards, so missing tables or columns never reach compilation.
    ''' </summary>
    Friend Shared Sub BackfillFamilies(connection As SqlConnection, transaction As SqlTransaction)
        Using command As New SqlCommand(
            "IF OBJECT_ID(N'dbo.TblKhedma',N'U') IS NOT NULL AND " &
            "COL_LENGTH(N'dbo.TblKhedma',N'DocumentClassification') IS NOT NULL AND " &
            "COL_LENGTH(N'dbo.TblKhedma',N'QaidID') IS NOT NULL AND " &
            "COL_LENGTH(N'dbo.TblQaidNo',N'DocumentClassification') IS NOT NULL " &
            " EXEC sys.sp_executesql N'UPDATE q SET DocumentClassification=m.Level " &
            "FROM dbo.TblQaidNo q JOIN (SELECT QaidID,MAX(DocumentClassification) Level " &
            "FROM dbo.TblKhedma WHERE QaidID>0 AND DocumentClassification>0 GROUP BY QaidID) m " &
            "ON m.QaidID=q.QaidID WHERE ISNULL(q.DocumentClassification,0)<m.Level'; " &
            "IF OBJECT_ID(N'dbo.TblAlamalyat',N'U') IS NOT NULL AND " &
            "COL_LENGTH(N'dbo.TblAlamalyat',N'DocumentClassification') IS NOT NULL AND " &
            "COL_LENGTH(N'dbo.TblAlamalyat',N'QaidID') IS NOT NULL AND " &
            "COL_LENGTH(N'dbo.TblQaidNo',N'DocumentClassification') IS NOT NULL " &
            " EXEC sys.sp_executesql N'UPDATE q SET DocumentClassification=m.Level " &
            "FROM dbo.TblQaidNo q JOIN (SELECT QaidID,MAX(DocumentClassification) Level " &
            "FROM dbo.TblAlamalyat WHERE QaidID>0 AND DocumentClassification>0 GROUP BY QaidID) m " &
            "ON m.QaidID=q.QaidID WHERE ISNULL(q.DocumentClassification,0)<m.Level';",
            connection, transaction)
            command.CommandTimeout = 600
            command.ExecuteNonQuery()
        End Using

        ' Names come from this literal list and are concatenated into both the guards and the EXEC
        ' text.
        For Each tableName In {"TblPayrollRun", "TblFixedAssetMovement", "TblFixedAssetDepRun"}
            VelratoStoreRepository.Exec(connection, transaction,
                "IF OBJECT_ID(N'dbo." & tableName & "',N'U') IS NOT NULL AND " &
                "COL_LENGTH(N'dbo." & tableName & "',N'DocumentClassification') IS NOT NULL AND " &
                "COL_LENGTH(N'dbo." & tableName & "',N'QaidID') IS NOT NULL AND " &
                "COL_LENGTH(N'dbo.TblQaidNo',N'DocumentClassification') IS NOT NULL " &
                "EXEC(N'UPDATE q SET DocumentClassification=m.Level " &
                "FROM dbo.TblQaidNo q JOIN (SELECT QaidID,MAX(ISNULL(DocumentClassification,0)) Level " &
                "FROM dbo." & tableName & " WHERE QaidID>0 AND ISNULL(DocumentClassification,0)>0 GROUP BY QaidID) m " &
                "ON m.QaidID=q.QaidID WHERE ISNULL(q.DocumentClassification,0)<m.Level');")
        Next
    End Sub

    Private Shared Sub Apply(connection As SqlConnection, transaction As SqlTransaction, force As Boolean)
        ' Both locks are exclusive and owned by the transaction, so they last until commit or
        ' rollback and serialize callers using the same resource names. Each lock waits up to
        ' 15000 ms; a negative return raises 51000 with the busy text TryEngage recognizes.
        VelratoStoreRepository.Exec(connection, transaction,
            "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=N'SilaWeb:Schema',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=15000; " &
            "IF @r<0 THROW 51000,N'SILA_CLASSIFICATION_SCHEMA_BUSY',1; " &
            "EXEC @r=sys.sp_getapplock @Resource=N'Sila:DocumentClassification:Schema',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=15000; " &
            "IF @r<0 THROW 51000,N'SILA_CLASSIFICATION_SCHEMA_BUSY',1;")

        Dim scripts As New List(Of String)(NativeScripts)
        Dim hasWeb = Convert.ToInt32(VelratoStoreRepository.Scalar(connection, transaction,
            "SELECT CASE WHEN OBJECT_ID(N'sila_web.Settings',N'U') IS NULL THEN 0 ELSE 1 END")) = 1
        ' Unforced, a sila_web schema whose stored contract differs from the current web script
        ' hash, or is missing, gets only the native scripts.
        If hasWeb AndAlso Not force Then
            hasWeb = String.Equals(
                Convert.ToString(VelratoStoreRepository.Scalar(connection, transaction,
                    "SELECT CONVERT(nvarchar(128),value) FROM sys.extended_properties WHERE class=3 AND major_id=SCHEMA_ID(N'sila_web') AND name=@n",
                    "@n", "SilaWebContractSha256")),
                SilaWebRepository.ScriptHash(SilaWebRepository.SchemaScript()), StringComparison.Ordinal)
        End If
        If hasWeb Then scripts.AddRange(WebScripts)

        ' Every script is read even when nothing will run, because the contract hash needs the
        ' full text.
        Dim combined As New System.Text.StringBuilder()
        Dim batches As New List(Of String)()
        For Each scriptName In scripts
            Using stream = GetType(SilaDocumentClassificationSchema).Assembly.GetManifestResourceStream(
                "TelvaBex.Database." & scriptName)
                ' A missing resource aborts the whole apply; inside TryEngage it becomes the
                ' general reason.
                If stream Is Nothing Then
                    Throw New InvalidOperationException("ملفات تحديث حماية المستندات غير مكتملة.")
                End If

                Using reader As New StreamReader(stream, System.Text.Encoding.UTF8)
                    Dim script = reader.ReadToEnd()
                    ' Each script adds its name, LF, body and LF in list order, so a change to any
                    ' script's content, name or position changes the contract.
                    combined.Append(scriptName).Append(vbLf).Append(script).Append(vbLf)
                    batches.AddRange(SilaWebRepository.SplitBatches(script))
                End Using
            End Using
        Next
        ' Appending the web schema hash means a web schema change alone alters the contract.
        If hasWeb Then combined.Append(SilaWebRepository.ScriptHash(SilaWebRepository.SchemaScript()))
        Dim contract = SilaWebRepository.ScriptHash(combined.ToString())
        Dim installed = Convert.ToString(VelratoStoreRepository.Scalar(connection, transaction,
            "SELECT CONVERT(nvarchar(128),value) FROM sys.extended_properties WHERE class=0 AND name=@name",
            "@name", Marker))
        ' This early exit still leaves the app locks held until the caller's transaction ends.
        If Not force AndAlso String.Equals(contract, installed, StringComparison.Ordinal) Then Return

        ' Batches run in script order in the caller's transaction; a failing batch throws before
        ' the marker is written.
        For Each statement In batches
            VelratoStoreRepository.Exec(connection, transaction, statement)
        Next
        If hasWeb Then SilaWebBranchScopeSchema.ApplyAfterWebUpgrade(connection, transaction)
        ' The marker is upserted last, so it records the contract only after every batch
        ' succeeded.
        VelratoStoreRepository.Exec(connection, transaction,
            "IF EXISTS(SELECT 1 FROM sys.extended_properties WHERE class=0 AND name=@name) " &
            "EXEC sys.sp_updateextendedproperty @name=@name,@value=@value; " &
            "ELSE EXEC sys.sp_addextendedproperty @name=@name,@value=@value;",
            "@name", Marker, "@value", contract)
    End Sub
End Class
