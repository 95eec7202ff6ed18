''' <summary>
''' Turns received store orders into per-user reminders and lets a user open the order behind one of
''' them. Sync copies new inbox rows into notices and fans each notice out to reminder rows, in one
''' serializable transaction behind an application lock. CanReceive and ReadAuthorized repeat the
''' same feature, permission, schema and connector-settings checks before anything is shown.
''' OpenNotice re-reads the reminder and resolves its RequestID through ReadAuthorized. It then
''' gives the details form a repository whose callback aborts if the session, connection or user
''' changed.
''' </summary>
Public NotInheritable Class SilaStoreOrderNotifications
    ''' <summary>
    ''' These two values must match the SourceKind and ActionType literals written by Sync's SQL,
    ''' and OpenNotice returns False for reminders carrying anything else.
    ''' </summary>
    Public Const ReminderKind As String = "StoreOrder"
    Public Const ReminderAction As String = "storeorder"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns True only when both notice tables, the inbox table and the two added columns exist,
    ''' so callers can return False or 0 instead of querying missing objects. Pass tx when con
    ''' already has an open transaction, because SqlClient requires commands on that connection to
    ''' enlist in it.
    ''' </summary>
    Public Shared Function SchemaReady(con As SqlClient.SqlConnection, Optional tx As SqlClient.SqlTransaction = Nothing) As Boolean
        Using command As New SqlClient.SqlCommand(
            "SELECT CASE WHEN OBJECT_ID(N'dbo.TblStoreOrderNotice',N'U') IS NOT NULL AND " &
            "OBJECT_ID(N'dbo.TblStoreOrderNoticeEpoch',N'U') IS NOT NULL AND " &
            "OBJECT_ID(N'sila_store.Inbox',N'U') IS NOT NULL AND " &
            "COL_LENGTH(N'dbo.TblSecurity',N'ChStoreOrders') IS NOT NULL AND " &
            "COL_LENGTH(N'dbo.TblReminder',N'RecipientDoneAt') IS NOT NULL THEN 1 ELSE 0 END",
            con, tx)
            Return Convert.ToInt32(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    ''' <summary>Must run where outcome, calendar fan-out and configuration disable commit together.</summary>
    Public Shared Function Sync(connectionString As String, Optional auditUser As Long = 0) As Integer
        If Not VelratoStoreAvailability.IsAvailable Then Return 0
        Using con As New SqlClient.SqlConnection(connectionString)
            con.Open()
            If Not SchemaReady(con) Then Return 0
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                ' With LockTimeout=0, sp_getapplock returns a negative code at once if another
                ' transaction holds the lock, so an overlapping Sync rolls back and reports 0
                ' instead of waiting. The lock is owned by the transaction and ends with it.
                Using gate As New SqlClient.SqlCommand(
                    "DECLARE @r int;EXEC @r=sys.sp_getapplock @Resource=N'Sila.StoreOrder.Notices'," &
                    "@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=0;SELECT @r;", con, tx)
                    If Convert.ToInt32(gate.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) < 0 Then
                        tx.Rollback()
                        Return 0
                    End If
                End Using
                ' First statement: copies inbox rows for the enabled, confirmed connector that
                ' were received at or after the epoch start, skipping RequestIDs already noticed.
                ' Second: gives each undeleted notice a reminder for user 0 and for every user
                ' whose group has ChStoreOrders=1, skipping existing pairs, so reruns add nothing
                ' twice. LocalAt shifts the UTC time by the server's current offset: with the
                ' server three hours ahead, DATEDIFF gives 180 and 09:00 becomes 12:00. @@ROWCOUNT
                ' counts only the reminder insert.
                Dim sql = "SET NOCOUNT ON; " &
                    "INSERT dbo.TblStoreOrderNotice(RequestID,ConnectorID,OrderID,ReceivedAtUtc,SaveUser,SaveDate,SaveTime) " &
                    "SELECT i.RequestID,i.ConnectorID,i.OrderID,i.ReceivedAt,@user,CONVERT(date,GETDATE()),CONVERT(time(0),GETDATE()) " &
                    "FROM sila_store.Inbox i WITH(HOLDLOCK) " &
                    "JOIN sila_store.Settings s WITH(HOLDLOCK) ON s.Id=1 AND s.ConnectorID=i.ConnectorID AND s.Enabled=1 AND s.BootstrapConfirmed=1 " &
                    "CROSS JOIN dbo.TblStoreOrderNoticeEpoch e WITH(HOLDLOCK) " &
                    "WHERE e.IDNumber=1 AND e.Del=0 AND i.ReceivedAt>=e.StartedAtUtc AND NOT EXISTS(" &
                    "SELECT 1 FROM dbo.TblStoreOrderNotice n WITH(UPDLOCK,HOLDLOCK) WHERE n.RequestID=i.RequestID); " &
                    "INSERT dbo.TblReminder(SourceKind,SourceSheetID,SourceID,TargetUserNo,EventAt,LeadMinutes,FireAt," &
                    "Title,AlertText,ActionType,State,SourceStamp,SaveUser,SaveDate,SaveTime,Del) " &
                    "SELECT N'StoreOrder',0,n.NoticeID,u.UserNo,t.LocalAt,0,t.LocalAt," &
                    "N'طلب جديد من المتجر: '+n.OrderID,N'افتح الطلب لمراجعته.',N'storeorder',0," &
                    "LOWER(CONVERT(nvarchar(36),n.RequestID)),@user,CONVERT(date,GETDATE()),CONVERT(time(0),GETDATE()),0 " &
                    "FROM dbo.TblStoreOrderNotice n WITH(HOLDLOCK) " &
                    "JOIN sila_store.Settings s WITH(HOLDLOCK) ON s.Id=1 AND s.ConnectorID=n.ConnectorID AND s.Enabled=1 AND s.BootstrapConfirmed=1 " &
                    "CROSS JOIN (SELECT CONVERT(bigint,0) UserNo UNION SELECT CONVERT(bigint,u.UserNo) " &
                    "FROM dbo.TblUser u JOIN dbo.TblSecurity r ON r.GroupNo=u.GroupNo WHERE r.ChStoreOrders=1) u " &
                    "CROSS APPLY(SELECT DATEADD(minute,DATEDIFF(minute,SYSUTCDATETIME(),GETDATE()),n.ReceivedAtUtc) LocalAt) t " &
                    "WHERE n.Del=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblReminder r WITH(UPDLOCK,HOLDLOCK) " &
                    "WHERE r.SourceKind=N'StoreOrder' AND r.SourceSheetID=0 AND r.SourceID=n.NoticeID AND r.TargetUserNo=u.UserNo); " &
                    "SELECT @@ROWCOUNT;"
                Using insert As New SqlClient.SqlCommand(sql, con, tx)
                    insert.CommandTimeout = 30
                    insert.Parameters.Add("@user", SqlDbType.BigInt).Value = auditUser
                    Dim added = Convert.ToInt32(insert.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
                    ' The commit comes after the count is read, so notices and reminders become
                    ' visible together. An exception before it leaves the transaction to be rolled
                    ' back on disposal.
                    tx.Commit()
                    Return added
                End Using
            End Using
        End Using
    End Function

    Public Shared Function CanReceive(connectionString As String, actor As Long) As Boolean
        Try
            ' The in-process checks run before any connection is opened. Actor 0 passes, and Sync
            ' also writes reminders for user 0.
            If actor < 0 OrElse Not VelratoPrivateFeatures.IsEligible() OrElse
               Not VelratoStoreAvailability.IsAvailable OrElse
               Not SilaPermissionEvaluator.CanExecuteLegacyField("ChStoreOrders", False) Then Return False
            Using con As New SqlClient.SqlConnection(connectionString)
                con.Open()
                If Not SchemaReady(con) Then Return False
                Dim demand = New VelratoStoreRepository(connectionString, actor, Nothing)
                ' Any exception from Demand, like every other failure here, is caught below and
                ' turns into False.
                demand.Demand(con, Nothing, "ChStoreOrders")
                ' Exactly one enabled, bootstrap-confirmed settings row with Id 1 must exist.
                Using selected As New SqlClient.SqlCommand(
                    "SELECT COUNT(*) FROM sila_store.Settings WHERE Id=1 AND Enabled=1 AND BootstrapConfirmed=1", con)
                    Return Convert.ToInt32(selected.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) = 1
                End Using
            End Using
        Catch ex As Exception
            Trace.TraceWarning("Store notice eligibility unavailable: " & ex.GetType().Name)
            Return False
        End Try
    End Function

    Friend Shared Function ReadAuthorized(con As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction,
                                          id As Long, actor As Long) As DataRow
        ' Uses the same gates as CanReceive, but on the caller's connection and transaction, and
        ' exceptions reach the caller instead of becoming a result.
        If id <= 0 OrElse actor < 0 OrElse
           Not VelratoPrivateFeatures.IsEligible() OrElse
           Not VelratoStoreAvailability.IsAvailable OrElse
           Not SilaPermissionEvaluator.CanExecuteLegacyField("ChStoreOrders", False) OrElse
           Not SchemaReady(con, tx) Then Return Nothing

        Dim demand = New VelratoStoreRepository(con.ConnectionString, actor, Nothing)
        demand.Demand(con, tx, "ChStoreOrders")
        Dim table = New DataTable()
        ' The inbox join needs the original inbox row to match on RequestID, ConnectorID and
        ' OrderID. The settings join drops notices from a connector that is no longer the enabled,
        ' confirmed one. Anything but exactly one row yields Nothing.
        Using selected As New SqlClient.SqlCommand(
            "SELECT n.NoticeID,n.RequestID,n.ConnectorID,n.OrderID,n.ReceivedAtUtc " &
            "FROM dbo.TblStoreOrderNotice n WITH(HOLDLOCK) " &
            "JOIN sila_store.Inbox i WITH(HOLDLOCK) ON i.RequestID=n.RequestID AND i.ConnectorID=n.ConnectorID AND i.OrderID=n.OrderID " &
            "JOIN sila_store.Settings s WITH(HOLDLOCK) ON s.Id=1 AND s.ConnectorID=n.ConnectorID AND s.Enabled=1 AND s.BootstrapConfirmed=1 " &
            "WHERE n.NoticeID=@id AND n.Del=0", con, tx)
            Using adapter As New SqlClient.SqlDataAdapter(selected)
                selected.Parameters.Add("@id", SqlDbType.BigInt).Value = id
                adapter.Fill(table)
            End Using
        End Using
        Return If(table.Rows.Count = 1, table.Rows(0), Nothing)
    End Function

    ''' <summary>Reopens by RequestID only after a fresh two-sided authorization predicate passes.</summary>
    Public Shared Function OpenNotice(owner As Form, displayed As VelratoReminderItem) As Boolean
        If displayed Is Nothing OrElse displayed.SourceKind <> ReminderKind OrElse displayed.ActionType <> ReminderAction Then _
            Return False
        Dim connectionString = OBJ.SQLconn.ConnectionString
        Dim actor = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        ' The reminder is re-read and must still carry the same occurrence token, context key and
        ' source ID as the displayed copy. A reminder that changed after it was shown is not
        ' opened.
        Dim item = SilaReminderService.ReadPersonalItem(connectionString, displayed.ReminderID)
        If item.OccurrenceToken <> displayed.OccurrenceToken OrElse
           item.ContextKey <> displayed.ContextKey OrElse
           item.SourceID <> displayed.SourceID Then Return False
        Dim id As Guid
        Using con As New SqlClient.SqlConnection(connectionString)
            con.Open()
            ' Only the RequestID is taken from the authorized row. Returning early leaves the
            ' transaction uncommitted, so disposing it rolls it back.
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                Dim row = ReadAuthorized(con, tx, item.SourceID, actor)
                If row Is Nothing Then Return False
                id = DirectCast(row("RequestID"), Guid)
                tx.Commit()
            End Using
        End Using
        ' The session key, connection string and actor are captured here. The callback given to
        ' the repository compares them with the current values and throws
        ' UnauthorizedAccessException when any differ or CanReceive no longer passes.
        Dim generation = VelratoSessionContext.Current.CacheKey
        Dim repository = New VelratoStoreRepository(
            connectionString, actor,
            Sub()
                If generation <> VelratoSessionContext.Current.CacheKey OrElse
                   connectionString <> OBJ.SQLconn.ConnectionString OrElse
                   actor <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() OrElse
                   Not SilaStoreOrderNotifications.CanReceive(connectionString, actor) Then
                    Throw New UnauthorizedAccessException("تغيرت صلاحية متابعة طلبات المتجر؛ أعد فتح الشاشة.")
                End If
            End Sub)
        ' The reminder is marked read only when the form reports success. Otherwise it stays
        ' unread and False is returned.
        If Not FrmStoreOrderDetails.RunForNotification(owner, repository, id) Then Return False
        Return SilaReminderService.MarkRead(connectionString, item)
    End Function
End Class
