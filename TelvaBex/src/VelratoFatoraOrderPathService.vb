' Keeps one shared order-status path per group of invoices in SQL Server and records every status
' change in a history table. Load reads an invoice's path and its history, TryChange moves the
' path to a new status, and LinkConvertedInvoice attaches a second invoice to the first invoice's
' path, creating that path if needed. Each public call opens its own connection and transaction,
' and the private helpers run inside it. Row locks from LockInvoice and LockCurrentStatus, plus
' application locks when linking, make concurrent callers on the same invoice or path wait for
' each other. Any exception rolls the whole transaction back, so a path row, its history row and
' the invoice links are written together or not at all.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization

Public NotInheritable Class VelratoFatoraOrderPathService
    ''' <summary>
    ''' Only the connection string is kept, because each public method opens and disposes its own
    ''' connection, so one instance can be shared between callers.
    ''' </summary>
    Private ReadOnly _connectionString As String


    Public Sub New(connectionString As String)
        ' Blank or whitespace strings are rejected here, so the failure happens at construction
        ' rather than at the first Open call.
        If String.IsNullOrWhiteSpace(connectionString) Then
            Throw New ArgumentException("A SQL connection string is required.", NameOf(connectionString))
        End If
        _connectionString = connectionString
    End Sub

    ''' <summary>
    ''' Returns a fixed display caption for each of the four named statuses, and an empty string for
    ''' any other enum value, including values that IsValidStatus would reject.
    ''' </summary>
    Public Shared Function GetStatusCaption(status As SilaFatoraOrderPathStatus) As String
        Select Case status
            Case SilaFatoraOrderPathStatus.Received : Return "تم استلام الطلب"
            Case SilaFatoraOrderPathStatus.UnderReview : Return "قيد المراجعة"
            Case SilaFatoraOrderPathStatus.Confirmed : Return "تم التأكيد"
            Case SilaFatoraOrderPathStatus.Delivered : Return "تم التوصيل"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' An invoice with no row leaves Exists False and OrderPathID Nothing, so the history query is
    ''' skipped and the caller gets an empty snapshot carrying only the keys.
    ''' </summary>
    Public Function Load(documentType As Long, fatoraId As Long) As VelratoFatoraOrderPathSnapshot
        Dim snapshot As New VelratoFatoraOrderPathSnapshot With {
                .DocumentType = documentType,
                .FatoraID = fatoraId
            }

        Using connection As New SqlConnection(_connectionString)
            connection.Open()

            ' RepeatableRead keeps the path row from the first query share-locked until commit, so
            ' UpdatePath in a concurrent TryChange waits and the header and history are read from
            ' the same state.
            Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.RepeatableRead)
                ' The LEFT JOIN still returns the invoice when it has no path, leaving the status
                ' columns NULL.
                Using command As New SqlCommand("SELECT f.OrderPathID,p.CurrentStatus,p.LastChangedAt,p.LastChangedByUserNo,p.LastChangedByUserName FROM dbo.TblFatora f LEFT JOIN dbo.TblFatoraOrderPath p ON p.OrderPathID=f.OrderPathID WHERE f.DocumentType=@DocumentType AND f.FatoraID=@FatoraID;", connection, transaction)
                    AddKeyParameters(command, documentType, fatoraId)
                    Using reader = command.ExecuteReader()
                        If reader.Read() Then
                            snapshot.Exists = True
                            snapshot.OrderPathID = ReadNullableInt64(reader, 0)
                            snapshot.CurrentStatus = ReadNullableStatus(reader, 1)
                            snapshot.LastChangedAt = ReadNullableDateTime(reader, 2)
                            snapshot.LastChangedByUserNo = ReadNullableInt64(reader, 3)
                            ' A missing user name becomes an empty string rather than Nothing.
                            snapshot.LastChangedByUserName = If(reader.IsDBNull(4), "", reader.GetString(4))
                        End If
                    End Using
                End Using

                ' History is read only when the invoice is linked to a path.
                If snapshot.OrderPathID.HasValue Then
                    Using command As New SqlCommand("SELECT HistoryID,PreviousStatus,NewStatus,ChangedAt,ChangedByUserNo,ChangedByUserName FROM dbo.TblFatoraOrderPathHistory WHERE OrderPathID=@OrderPathID ORDER BY HistoryID;", connection, transaction)
                        command.Parameters.Add("@OrderPathID", SqlDbType.BigInt).Value = snapshot.OrderPathID.Value
                        Using reader = command.ExecuteReader()
                            Do While reader.Read()
                                snapshot.History.Add(New VelratoFatoraOrderPathHistoryEntry With {
                                    .HistoryID = reader.GetInt64(0),
                                    .PreviousStatus = ReadNullableStatus(reader, 1),
                                    .NewStatus = CType(reader.GetByte(2), SilaFatoraOrderPathStatus),
                                    .ChangedAt = reader.GetDateTime(3),
                                    .ChangedByUserNo = reader.GetInt64(4),
                                    .ChangedByUserName = reader.GetString(5)
                                })
                            Loop
                        End Using
                    End Using
                End If

                ' Commit here ends a read-only transaction and releases the shared locks taken by
                ' RepeatableRead.
                transaction.Commit()
            End Using
        End Using

        Return snapshot
    End Function

    ''' <summary>
    ''' Applies the change whatever the current status is.
    ''' </summary>
    Public Function TryChange(documentType As Long, fatoraId As Long, targetStatus As SilaFatoraOrderPathStatus, userNo As Long) As VelratoFatoraOrderPathChangeResult
        Return TryChangeCore(documentType, fatoraId, targetStatus, userNo, Nothing, False)
    End Function

    ''' <summary>
    ''' Enforces the expected status even when it is Nothing; in that case the call succeeds only if
    ''' the path has no status yet, or the invoice has no path.
    ''' </summary>
    Public Function TryChange(documentType As Long, fatoraId As Long, targetStatus As SilaFatoraOrderPathStatus, userNo As Long, expectedCurrentStatus As SilaFatoraOrderPathStatus?) As VelratoFatoraOrderPathChangeResult
        Return TryChangeCore(documentType, fatoraId, targetStatus, userNo, expectedCurrentStatus, True)
    End Function

    Private Function TryChangeCore(documentType As Long, fatoraId As Long, targetStatus As SilaFatoraOrderPathStatus, userNo As Long, expectedCurrentStatus As SilaFatoraOrderPathStatus?, enforceExpectedStatus As Boolean) As VelratoFatoraOrderPathChangeResult
        ' Integer values outside 1 to 4 are refused before any connection is opened.
        If Not IsValidStatus(targetStatus) Then
            Return New VelratoFatoraOrderPathChangeResult With {.Outcome = SilaFatoraOrderPathChangeOutcome.InvalidStatus}
        End If

        Using connection As New SqlConnection(_connectionString)
            connection.Open()

            Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                Try
                    ' The invoice row is update-locked first, so two changes on the same invoice
                    ' run one after the other.
                    Dim lockedInvoice = LockInvoice(connection, transaction, documentType, fatoraId)
                    If lockedInvoice Is Nothing Then
                        Return FinishChange(transaction, SilaFatoraOrderPathChangeOutcome.NotFound)
                    End If

                    If lockedInvoice.IsDeleted Then
                        Return FinishChange(transaction, SilaFatoraOrderPathChangeOutcome.DeletedDocument)
                    End If

                    ' The actor is resolved after the invoice checks, so NotFound and
                    ' DeletedDocument take precedence over PermissionDenied.
                    Dim actor = LoadAuthorizedActor(connection, transaction, userNo)
                    If actor Is Nothing Then
                        Return FinishChange(transaction, SilaFatoraOrderPathChangeOutcome.PermissionDenied)
                    End If

                    Dim previousStatus As SilaFatoraOrderPathStatus? = Nothing
                    Dim orderPathId As Long
                    ' Zero marks "no path yet"; the path itself is created only further down, once
                    ' a real change is certain, so NoChange and conflict outcomes never leave an
                    ' empty path row behind.
                    If lockedInvoice.OrderPathID.HasValue Then
                        orderPathId = lockedInvoice.OrderPathID.Value
                        ' Locking the path row here stops another invoice sharing this path from
                        ' changing its status between this read and UpdatePath.
                        previousStatus = LockCurrentStatus(connection, transaction, orderPathId)
                    Else
                        orderPathId = 0L
                    End If

                    ' Example: expected Confirmed while the path holds UnderReview gives
                    ' StateConflict; in that result PreviousStatus carries the caller's
                    ' expectation and CurrentStatus the status actually found.
                    If enforceExpectedStatus AndAlso Not NullableStatusesEqual(previousStatus, expectedCurrentStatus) Then
                        ' Calls Rollback directly instead of FinishChange, because this result
                        ' needs more fields than the outcome.
                        transaction.Rollback()
                        Return New VelratoFatoraOrderPathChangeResult With {
                            .Outcome = SilaFatoraOrderPathChangeOutcome.StateConflict,
                            .OrderPathID = lockedInvoice.OrderPathID,
                            .PreviousStatus = expectedCurrentStatus,
                            .CurrentStatus = previousStatus
                        }
                    End If

                    ' A path with no status yet never matches, so the first change is always
                    ' recorded even if it equals the target.
                    If previousStatus.HasValue AndAlso previousStatus.Value = targetStatus Then
                        ' Nothing was written; the commit only releases the locks.
                        transaction.Commit()
                        Return New VelratoFatoraOrderPathChangeResult With {
                            .Outcome = SilaFatoraOrderPathChangeOutcome.NoChange,
                            .OrderPathID = orderPathId,
                            .PreviousStatus = previousStatus,
                            .CurrentStatus = previousStatus
                        }
                    End If

                    If orderPathId = 0 Then
                        ' The new path is created and linked in the same transaction, so a later
                        ' failure removes both.
                        orderPathId = CreatePath(connection, transaction)
                        LinkInvoice(connection, transaction, documentType, fatoraId, orderPathId)
                    End If

                    ' One server timestamp is shared by the history row and the path row, so they
                    ' always agree and do not depend on the client clock.
                    Dim changedAt = GetServerTime(connection, transaction)
                    ' The history row stores the status being left, which is NULL on the first
                    ' change, and is written in the same transaction as the path update.
                    InsertHistory(connection, transaction, orderPathId, previousStatus, targetStatus, changedAt, actor)
                    UpdatePath(connection, transaction, orderPathId, targetStatus, changedAt, actor)

                    transaction.Commit()
                    Return New VelratoFatoraOrderPathChangeResult With {
                        .Outcome = SilaFatoraOrderPathChangeOutcome.Changed,
                        .OrderPathID = orderPathId,
                        .PreviousStatus = previousStatus,
                        .CurrentStatus = targetStatus
                    }
                Catch
                    ' Rollback is best-effort: its own failure is swallowed so that the original
                    ' exception is the one rethrown.
                    Try
                        transaction.Rollback()
                    Catch
                    End Try
                    Throw
                End Try
            End Using
        End Using
    End Function

    Public Function LinkConvertedInvoice(sourceDocumentType As Long, sourceFatoraId As Long, targetDocumentType As Long, targetFatoraId As Long) As VelratoFatoraOrderPathLinkResult
        Using connection As New SqlConnection(_connectionString)
            connection.Open()

            Using transaction As SqlTransaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                Try
                    ' Application locks on both invoice keys are taken before any row lock, so two
                    ' conversions between the same pair of invoices, in either direction, cannot
                    ' deadlock.
                    AcquireDocumentLock(connection, transaction, sourceDocumentType, sourceFatoraId, targetDocumentType, targetFatoraId)

                    Dim source = LockInvoice(connection, transaction, sourceDocumentType, sourceFatoraId)
                    If source Is Nothing Then
                        Return FinishLink(transaction, SilaFatoraOrderPathLinkOutcome.SourceNotFound)
                    End If

                    Dim target = LockInvoice(connection, transaction, targetDocumentType, targetFatoraId)
                    If target Is Nothing Then
                        Return FinishLink(transaction, SilaFatoraOrderPathLinkOutcome.TargetNotFound)
                    End If

                    ' A source without a path gets an empty one whose status is NULL; if the
                    ' target check below fails, the rollback removes it again.
                    If Not source.OrderPathID.HasValue Then
                        source.OrderPathID = CreatePath(connection, transaction)
                        LinkInvoice(connection, transaction, sourceDocumentType, sourceFatoraId, source.OrderPathID.Value)
                    End If

                    If target.OrderPathID.HasValue Then
                        ' The target already sharing the source's path counts as success with
                        ' nothing to write.
                        If target.OrderPathID.Value = source.OrderPathID.Value Then
                            transaction.Commit()
                            Return New VelratoFatoraOrderPathLinkResult With {
                                .Outcome = SilaFatoraOrderPathLinkOutcome.NoChange,
                                .OrderPathID = source.OrderPathID
                            }
                        End If
                        ' A target on a different path is refused; paths are never merged, and the
                        ' rollback undoes any path created above.
                        Return FinishLink(transaction, SilaFatoraOrderPathLinkOutcome.TargetAlreadyLinked)
                    End If

                    LinkInvoice(connection, transaction, targetDocumentType, targetFatoraId, source.OrderPathID.Value)
                    transaction.Commit()
                    Return New VelratoFatoraOrderPathLinkResult With {
                        .Outcome = SilaFatoraOrderPathLinkOutcome.Linked,
                        .OrderPathID = source.OrderPathID
                    }
                Catch
                    Try
                        transaction.Rollback()
                    Catch
                    End Try
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' CInt gives the enum's underlying number, so for example 0 or 5 returns False.
    ''' </summary>
    Private Shared Function IsValidStatus(status As SilaFatoraOrderPathStatus) As Boolean
        Dim value As Integer = CInt(status)
        Return value >= 1 AndAlso value <= 4
    End Function

    Private Shared Function NullableStatusesEqual(first As SilaFatoraOrderPathStatus?, second As SilaFatoraOrderPathStatus?) As Boolean
        ' Two Nothing values count as equal, and Nothing never equals a value.
        If first.HasValue <> second.HasValue Then Return False
        Return Not first.HasValue OrElse first.Value = second.Value
    End Function

    ''' <summary>
    ''' Shared by Load, LockInvoice and LinkInvoice, so all three match invoices by the same key
    ''' columns.
    ''' </summary>
    Private Shared Sub AddKeyParameters(command As SqlCommand, documentType As Long, fatoraId As Long)
        command.Parameters.Add("@DocumentType", SqlDbType.BigInt).Value = documentType
        command.Parameters.Add("@FatoraID", SqlDbType.BigInt).Value = fatoraId
    End Sub

    Private Shared Function LockInvoice(connection As SqlConnection, transaction As SqlTransaction, documentType As Long, fatoraId As Long) As LockedInvoice
        ' UPDLOCK with HOLDLOCK keeps the row locked until the transaction ends, and also locks
        ' the key range when no row exists. The inner join with TblSheet makes an invoice whose
        ' DocumentType has no sheet row look missing, and a NULL Del counts as not deleted.
        Using command As New SqlCommand("SELECT s.DocumentType,CASE WHEN ISNULL(f.Del,0)=1 THEN CAST(1 AS bit) ELSE CAST(0 AS bit) END,f.OrderPathID FROM dbo.TblFatora f WITH(UPDLOCK,HOLDLOCK) INNER JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.DocumentType=@DocumentType AND f.FatoraID=@FatoraID;", connection, transaction)
            AddKeyParameters(command, documentType, fatoraId)
            Using reader = command.ExecuteReader()
                ' Returning Nothing is the only signal for a missing invoice; callers map it to
                ' their own NotFound outcome.
                If Not reader.Read() Then Return Nothing
                Return New LockedInvoice With {
                    .FormType = reader.GetInt64(0),
                    .IsDeleted = reader.GetBoolean(1),
                    .OrderPathID = ReadNullableInt64(reader, 2)
                }
            End Using
        End Using
    End Function

    Private Shared Function LoadAuthorizedActor(connection As SqlConnection, transaction As SqlTransaction, userNo As Long) As ActorSnapshot
        ' User number 0 is accepted without querying TblUser and is given a fixed display name.
        If userNo = 0 Then
            Return New ActorSnapshot With {.UserNo = 0, .UserName = "مدير النظام"}
        End If

        ' The LEFT JOIN turns a user whose group has no TblSecurity row into a flag of 0, and
        ' TOP(1) keeps only the first joined row.
        Using command As New SqlCommand("SELECT TOP(1) u.UserName,ISNULL(s.ChEditHaraka,0) FROM dbo.TblUser u LEFT JOIN dbo.TblSecurity s ON s.GroupNo=u.GroupNo WHERE u.UserNo=@UserNo;", connection, transaction)
            command.Parameters.Add("@UserNo", SqlDbType.BigInt).Value = userNo
            Using reader = command.ExecuteReader()
                If Not reader.Read() Then Return Nothing
                ' Only a flag equal to 1 authorizes the change; a missing user or any other value
                ' returns Nothing, which TryChangeCore reports as PermissionDenied.
                If Convert.ToInt64(reader.GetValue(1), CultureInfo.InvariantCulture) <> 1 Then Return Nothing
                Return New ActorSnapshot With {
                    .UserNo = userNo,
                    .UserName = Convert.ToString(reader.GetValue(0), CultureInfo.CurrentCulture).Trim()
                }
            End Using
        End Using
    End Function

    Private Shared Function CreatePath(connection As SqlConnection, transaction As SqlTransaction) As Long
        ' The path starts with every status field NULL, and OUTPUT returns the generated key in
        ' the same round trip.
        Using command As New SqlCommand("INSERT dbo.TblFatoraOrderPath(CurrentStatus,LastChangedAt,LastChangedByUserNo,LastChangedByUserName) OUTPUT INSERTED.OrderPathID VALUES(NULL,NULL,NULL,NULL);", connection, transaction)
            Return Convert.ToInt64(command.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
    End Function

    Private Shared Sub LinkInvoice(connection As SqlConnection, transaction As SqlTransaction, documentType As Long, fatoraId As Long, orderPathId As Long)
        Using command As New SqlCommand("UPDATE dbo.TblFatora SET OrderPathID=@OrderPathID WHERE DocumentType=@DocumentType AND FatoraID=@FatoraID;", connection, transaction)
            AddKeyParameters(command, documentType, fatoraId)
            command.Parameters.Add("@OrderPathID", SqlDbType.BigInt).Value = orderPathId
            ' Any row count other than 1 throws, and the caller's catch rolls back the whole
            ' transaction.
            If command.ExecuteNonQuery() <> 1 Then
                Throw New DBConcurrencyException("The invoice path link was not updated exactly once.")
            End If
        End Using
    End Sub

    Private Shared Function LockCurrentStatus(connection As SqlConnection, transaction As SqlTransaction, orderPathId As Long) As SilaFatoraOrderPathStatus?
        ' UPDLOCK with HOLDLOCK holds the path row until commit or rollback.
        Using command As New SqlCommand("SELECT CurrentStatus FROM dbo.TblFatoraOrderPath WITH(UPDLOCK,HOLDLOCK) WHERE OrderPathID=@OrderPathID;", connection, transaction)
            command.Parameters.Add("@OrderPathID", SqlDbType.BigInt).Value = orderPathId
            Dim value = command.ExecuteScalar()
            ' ExecuteScalar gives Nothing when there is no row and DBNull when the row has a NULL
            ' status, so a vanished path throws while a path without status returns Nothing.
            If value Is Nothing Then
                Throw New DBConcurrencyException("The linked order path no longer exists.")
            End If
            If Convert.IsDBNull(value) Then Return Nothing
            Return CType(Convert.ToByte(value, CultureInfo.InvariantCulture), SilaFatoraOrderPathStatus)
        End Using
    End Function

    Private Shared Function GetServerTime(connection As SqlConnection, transaction As SqlTransaction) As Date
        Using command As New SqlCommand("SELECT SYSDATETIME();", connection, transaction)
            ' SYSDATETIME returns datetime2, which the client reads as a Date.
            Return DirectCast(command.ExecuteScalar(), Date)
        End Using
    End Function

    Private Shared Sub InsertHistory(connection As SqlConnection, transaction As SqlTransaction, orderPathId As Long, previousStatus As SilaFatoraOrderPathStatus?, newStatus As SilaFatoraOrderPathStatus, changedAt As Date, actor As ActorSnapshot)
        Using command As New SqlCommand("INSERT dbo.TblFatoraOrderPathHistory(OrderPathID,PreviousStatus,NewStatus,ChangedAt,ChangedByUserNo,ChangedByUserName) VALUES(@OrderPathID,@PreviousStatus,@NewStatus,@ChangedAt,@UserNo,@UserName);", connection, transaction)
            command.Parameters.Add("@OrderPathID", SqlDbType.BigInt).Value = orderPathId
            ' The first change on a path has no previous status, so the parameter becomes DBNull.
            command.Parameters.Add("@PreviousStatus", SqlDbType.TinyInt).Value = If(previousStatus.HasValue, CObj(CByte(previousStatus.Value)), DBNull.Value)
            command.Parameters.Add("@NewStatus", SqlDbType.TinyInt).Value = CByte(newStatus)
            command.Parameters.Add("@ChangedAt", SqlDbType.DateTime2).Value = changedAt
            command.Parameters.Add("@UserNo", SqlDbType.BigInt).Value = actor.UserNo
            ' Both the insert and UpdatePath declare the name as nvarchar(250).
            command.Parameters.Add("@UserName", SqlDbType.NVarChar, 250).Value = actor.UserName
            command.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Sub UpdatePath(connection As SqlConnection, transaction As SqlTransaction, orderPathId As Long, newStatus As SilaFatoraOrderPathStatus, changedAt As Date, actor As ActorSnapshot)
        Using command As New SqlCommand("UPDATE dbo.TblFatoraOrderPath SET CurrentStatus=@NewStatus,LastChangedAt=@ChangedAt,LastChangedByUserNo=@UserNo,LastChangedByUserName=@UserName WHERE OrderPathID=@OrderPathID;", connection, transaction)
            command.Parameters.Add("@OrderPathID", SqlDbType.BigInt).Value = orderPathId
            command.Parameters.Add("@NewStatus", SqlDbType.TinyInt).Value = CByte(newStatus)
            command.Parameters.Add("@ChangedAt", SqlDbType.DateTime2).Value = changedAt
            command.Parameters.Add("@UserNo", SqlDbType.BigInt).Value = actor.UserNo
            command.Parameters.Add("@UserName", SqlDbType.NVarChar, 250).Value = actor.UserName
            ' A count other than 1 means the path row was missing or duplicated, and the exception
            ' rolls back the history insert written just before.
            If command.ExecuteNonQuery() <> 1 Then
                Throw New DBConcurrencyException("The order path was not updated exactly once.")
            End If
        End Using
    End Sub

    Private Shared Sub AcquireDocumentLock(connection As SqlConnection, transaction As SqlTransaction, sourceDocumentType As Long, sourceFatoraId As Long, targetDocumentType As Long, targetFatoraId As Long)
        ' Keys have the form documentType:fatoraId, for example 5:10 and 12:3.
        Dim firstKey As String = sourceDocumentType.ToString(CultureInfo.InvariantCulture) & ":" & sourceFatoraId.ToString(CultureInfo.InvariantCulture)
        Dim secondKey As String = targetDocumentType.ToString(CultureInfo.InvariantCulture) & ":" & targetFatoraId.ToString(CultureInfo.InvariantCulture)

        ' Ordinal order gives every caller the same lock sequence; "12:3" sorts before "5:10"
        ' because the character 1 is lower than 5, so 12:3 is always locked first.
        If StringComparer.Ordinal.Compare(firstKey, secondKey) > 0 Then
            Dim temp = firstKey
            firstKey = secondKey
            secondKey = temp
        End If

        AcquireApplicationLock(connection, transaction, firstKey)
        ' Source and target being the same invoice takes only one lock.
        If Not String.Equals(firstKey, secondKey, StringComparison.Ordinal) Then
            AcquireApplicationLock(connection, transaction, secondKey)
        End If
    End Sub

    Private Shared Sub AcquireApplicationLock(connection As SqlConnection, transaction As SqlTransaction, key As String)
        ' The lock is owned by the transaction, so commit or rollback releases it, and a caller
        ' waits at most 15000 ms for it.
        Using command As New SqlCommand("DECLARE @Result int; EXEC @Result=sys.sp_getapplock @Resource=@Resource,@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=15000; SELECT @Result;", connection, transaction)
            command.Parameters.Add("@Resource", SqlDbType.NVarChar, 255).Value = "VelratoFatoraOrderPath:" & key
            ' sp_getapplock returns a negative code when it times out, is cancelled, is chosen as
            ' deadlock victim or fails, and zero or positive when the lock is granted.
            If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) < 0 Then
                Throw New TimeoutException("Could not lock the converted invoice path.")
            End If
        End Using
    End Sub

    Private Shared Function FinishChange(transaction As SqlTransaction, outcome As SilaFatoraOrderPathChangeOutcome) As VelratoFatoraOrderPathChangeResult
        ' Rolls back before returning so that nothing done so far is kept and the row locks are
        ' released; the result carries only the outcome.
        transaction.Rollback()
        Return New VelratoFatoraOrderPathChangeResult With {.Outcome = outcome}
    End Function

    Private Shared Function FinishLink(transaction As SqlTransaction, outcome As SilaFatoraOrderPathLinkOutcome) As VelratoFatoraOrderPathLinkResult
        ' Also undoes a path created for the source before the target was refused.
        transaction.Rollback()
        Return New VelratoFatoraOrderPathLinkResult With {.Outcome = outcome}
    End Function

    Private Shared Function ReadNullableInt64(reader As SqlDataReader, ordinal As Integer) As Long?
        If reader.IsDBNull(ordinal) Then Return Nothing
        ' Convert accepts whichever integer type the column holds and widens it to Long.
        Return Convert.ToInt64(reader.GetValue(ordinal), CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ReadNullableStatus(reader As SqlDataReader, ordinal As Integer) As SilaFatoraOrderPathStatus?
        If reader.IsDBNull(ordinal) Then Return Nothing
        ' The stored number is cast to the enum without a range check, so values outside 1 to 4
        ' pass through unchanged.
        Return CType(Convert.ToByte(reader.GetValue(ordinal), CultureInfo.InvariantCulture), SilaFatoraOrderPathStatus)
    End Function

    Private Shared Function ReadNullableDateTime(reader As SqlDataReader, ordinal As Integer) As Date?
        If reader.IsDBNull(ordinal) Then Return Nothing
        Return reader.GetDateTime(ordinal)
    End Function

    ''' <summary>
    ''' Holds the fields read from the locked invoice row for the duration of one transaction.
    ''' </summary>
    Private NotInheritable Class LockedInvoice
        Public Property FormType As Long
        Public Property IsDeleted As Boolean
        Public Property OrderPathID As Long?
    End Class

    ''' <summary>
    ''' Identity written to history and to the path row for one change.
    ''' </summary>
    Private NotInheritable Class ActorSnapshot
        Public Property UserNo As Long
        Public Property UserName As String
    End Class
End Class
