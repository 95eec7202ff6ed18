' Toggles the reviewed flag (QaidDon) of a receipt's journal entry between 0 and 1, in two steps.
' TryCaptureCurrent reads the stored owner and state without locks. It returns a Snapshot that
' also records the current user, connection string and permission identity. TryCommit then reopens
' that connection in a serializable transaction, locks and re-reads the rows, and refuses if
' anything differs from the snapshot or if the live frame or permission changed. Only then does it
' update exactly one row to the flipped state, verify it and commit. The live values come from
' OBJ.SQLconn and VelratoWorkspaceAuthorizationService.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization

Public NotInheritable Class SilaReceiptReviewStateCommand

    ''' <summary>
    ''' LockAllowed requires this key both to exist in SilaPermissionCatalog and to be granted by
    ''' SilaPermissionEvaluator.
    ''' </summary>
    Private Const PermissionKey As String = "receipts.collection.lock"

    ''' <summary>
    ''' An immutable record of one receipt's identity, owner and reviewed state, together with the
    ''' frame it was read in. Only ReadStored creates one, and only with a state of 0 or 1.
    ''' </summary>
    Public NotInheritable Class Snapshot
        Friend Sub New(ByVal source As String, ByVal actor As Long, ByVal permissionIdentity As String,
                       ByVal receiptID As Long, ByVal sheetID As Long, ByVal journalID As Long,
                       ByVal owner As Long?, ByVal reviewedState As Integer)
            Me.CapturedSource = source
            Me.CapturedActor = actor
            Me.CapturedPermissionIdentity = permissionIdentity
            Me.ReceiptID = receiptID
            Me.SheetID = sheetID
            Me.JournalID = journalID
            Me.OwnerUserNo = owner
            Me.ReviewedState = reviewedState
        End Sub

        ''' <summary>
        ''' These three frame values are compared with the live ones by FrameCurrent. A commit is
        ''' refused if the user, database connection or permission identity has changed since
        ''' capture.
        ''' </summary>
        Friend ReadOnly Property CapturedSource As String
        Friend ReadOnly Property CapturedActor As Long
        Friend ReadOnly Property CapturedPermissionIdentity As String
        Public ReadOnly Property ReceiptID As Long
        Public ReadOnly Property SheetID As Long
        Public ReadOnly Property JournalID As Long
        Public ReadOnly Property OwnerUserNo As Long?
        Public ReadOnly Property ReviewedState As Integer
        ''' <summary>
        ''' The flipped state: ReviewedState 0 gives 1, and 1 gives 0. It cannot throw for snapshots
        ''' built by ReadStored, since TryReadState admits only 0 and 1.
        ''' </summary>
        Public ReadOnly Property TargetState As Integer
            Get
                Return NextState(ReviewedState)
            End Get
        End Property
    End Class

    Private Sub New()
    End Sub

    ''' <summary>
    ''' DBNull counts as unreviewed (0), and Nothing fails. Other values are formatted and parsed
    ''' with the invariant culture, and only 0 or 1 is accepted. For example, "2" parses but returns
    ''' False. On every failure, state stays -1.
    ''' </summary>
    Public Shared Function TryReadState(ByVal value As Object, ByRef state As Integer) As Boolean
        state = -1
        ' In a single-line If, both statements after Then belong to it, so DBNull returns
        ' immediately.
        If value Is DBNull.Value Then state = 0 : Return True
        If value Is Nothing Then Return False
        Dim parsed As Long
        If Not Long.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture),
                             NumberStyles.Integer, CultureInfo.InvariantCulture, parsed) OrElse
           (parsed <> 0 AndAlso parsed <> 1) Then
            Return False
        End If
        state = CInt(parsed)
        Return True
    End Function

    ''' <summary>
    ''' Computed as 1 - state, so 0 becomes 1 and 1 becomes 0. Any other value throws instead of
    ''' producing an out-of-range flag.
    ''' </summary>
    Public Shared Function NextState(ByVal state As Integer) As Integer
        If state <> 0 AndAlso state <> 1 Then
            Throw New ArgumentOutOfRangeException(NameOf(state))
        End If
        Return 1 - state
    End Function

    ''' <summary>
    ''' Returns Nothing with an Arabic failureReason on any failure. That includes any exception,
    ''' which the bare Catch turns into a "no change made" message. An actor number of 0 is
    ''' accepted, while negatives are rejected.
    ''' </summary>
    Friend Shared Function TryCaptureCurrent(ByVal receiptID As Long, ByVal sheetID As Long,
                                             ByVal journalID As Long,
                                             ByRef failureReason As String) As Snapshot
        failureReason = String.Empty
        Try
            Dim actor As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
            If receiptID <= 0 OrElse sheetID <= 0 OrElse journalID <= 0 OrElse actor < 0 OrElse
               OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing OrElse Not LockAllowed() Then
                failureReason = "لا تتوفر صلاحية مراجعة هذا الإيصال أو هويته المحفوظة."
                Return Nothing
            End If
            ' The connection string is captured so TryCommit opens the same database. FrameCurrent
            ' also rejects the snapshot if the global connection now points elsewhere.
            Dim source As String = OBJ.SQLconn.ConnectionString
            Dim identity As String = VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity()
            Using connection As New SqlConnection(source)
                connection.Open()
                ' Passing no transaction makes ReadStored read without lock hints. Nothing is held
                ' between capture and commit, which is why TryCommit re-reads under locks.
                Dim snapshot = ReadStored(connection, Nothing, source, actor, identity,
                                          receiptID, sheetID, journalID)
                ' Re-checking the frame after the read catches a user or connection change that
                ' happened while the read was running.
                If snapshot Is Nothing OrElse Not FrameCurrent(snapshot) Then
                    failureReason = "تعذر تثبيت الإيصال وقيده وحالة مراجعته. أعد تحميل الإيصال."
                    Return Nothing
                End If
                Return snapshot
            End Using
        Catch
            failureReason = "تعذرت قراءة حالة مراجعة الإيصال. لم يُنفذ هذا الطلب أي تغيير."
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The authority check is passed as a lambda so TryCommitCore can re-evaluate it at three
    ''' points: before connecting, after the locked re-read, and after the update's verification. A
    ''' permission lost mid-transaction therefore still aborts the commit.
    ''' </summary>
    Friend Shared Function TryCommit(ByVal expected As Snapshot, ByRef outcomeUnknown As Boolean,
                                     ByRef failureReason As String) As Boolean
        Return TryCommitCore(expected,
                             Function() FrameCurrent(expected) AndAlso LockAllowed(),
                             outcomeUnknown, failureReason)
    End Function

    ''' <summary>
    ''' outcomeUnknown is True only when Commit itself throws. An exception raised after Commit
    ''' succeeded, while disposing, is reported as saved and returns True. Any other failure returns
    ''' False, and the transaction is disposed uncommitted, which rolls it back.
    ''' </summary>
    Private Shared Function TryCommitCore(ByVal expected As Snapshot,
                                          ByVal authorityStillCurrent As Func(Of Boolean),
                                          ByRef outcomeUnknown As Boolean,
                                          ByRef failureReason As String) As Boolean
        outcomeUnknown = False
        failureReason = String.Empty
        Dim committed = False
        Dim displayCloseCompleted = False
        Try
            If expected Is Nothing OrElse expected.ReceiptID <= 0 OrElse expected.SheetID <= 0 OrElse
               expected.JournalID <= 0 OrElse expected.CapturedActor < 0 OrElse authorityStillCurrent Is Nothing OrElse
               Not authorityStillCurrent() Then
                failureReason = "تغير المستخدم أو الشركة أو الصلاحية. أعد تحميل الإيصال والتأكيد."
                Return False
            End If
            ' This uses the captured connection string rather than the current OBJ.SQLconn, so
            ' reads and the update hit the database the snapshot came from.
            Using connection As New SqlConnection(expected.CapturedSource)
                connection.Open()
                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    ' Called first inside the transaction, so whatever it acquires lasts until
                    ' commit or rollback.
                    SilaReceiptLifecycle.LockReceipt(connection, transaction, expected.ReceiptID, expected.SheetID)
                    ' This read uses UPDLOCK and HOLDLOCK on the receipt and journal rows, holding
                    ' them until the transaction ends. The state must still equal the captured
                    ' one. A toggle made by someone else since capture is therefore rejected
                    ' rather than silently flipped back.
                    Dim current = ReadStored(connection, transaction, expected.CapturedSource, expected.CapturedActor,
                                             expected.CapturedPermissionIdentity, expected.ReceiptID,
                                             expected.SheetID, expected.JournalID)
                    If Not SameRecord(current, expected) OrElse current.ReviewedState <> expected.ReviewedState OrElse
                       Not authorityStillCurrent() Then
                        failureReason = "تغيرت هوية الإيصال أو قيده أو حالته منذ التأكيد. لم يُنفذ التغيير."
                        Return False
                    End If
                    ' The UPDATE repeats every identity filter from ReadStored and adds a
                    ' NULL-aware owner match plus ISNULL(QaidDon,0)=@expected. OUTPUT collects the
                    ' changed keys so that their count can be checked. For example, with expected
                    ' 0 and target 1, a journal row already at 1 changes nothing and yields count
                    ' 0.
                    Using command As New SqlCommand(
                        "DECLARE @changed TABLE(QaidID bigint NOT NULL); " &
                        "UPDATE q SET QaidDon=@target OUTPUT INSERTED.QaidID INTO @changed " &
                        "FROM dbo.TblQaidNo q JOIN dbo.TblEsal e ON e.QaidID=q.QaidID " &
                        "JOIN dbo.TblSheet s ON s.SheetID=e.DocumentType " &
                        "WHERE e.EsalID=@receipt AND e.DocumentType=@sheet AND e.QaidID=@journal " &
                        "AND q.DocumentType=e.DocumentType AND q.DocumentID=e.EsalID " &
                        "AND s.DocumentType=8 AND ISNULL(e.Del,0)<>1 AND ISNULL(q.Del,0)<>1 " &
                        "AND ((e.SaveUser=@owner) OR (e.SaveUser IS NULL AND @owner IS NULL)) " &
                        "AND ISNULL(q.QaidDon,0)=@expected; " &
                        "SELECT @changedCount=COUNT(*) FROM @changed;",
                        connection, transaction)
                        AddIdentityParameters(command, expected.ReceiptID, expected.SheetID, expected.JournalID)
                        ' With no owner, DBNull is sent, and the SQL then matches only receipts
                        ' whose SaveUser is NULL.
                        command.Parameters.Add("@owner", SqlDbType.BigInt).Value = If(expected.OwnerUserNo.HasValue,
                            CType(expected.OwnerUserNo.Value, Object), DBNull.Value)
                        command.Parameters.Add("@expected", SqlDbType.BigInt).Value = expected.ReviewedState
                        command.Parameters.Add("@target", SqlDbType.BigInt).Value = expected.TargetState
                        Dim changedCount = command.Parameters.Add("@changedCount", SqlDbType.Int)
                        changedCount.Direction = ParameterDirection.Output
                        command.ExecuteNonQuery()
                        ' Exactly one changed row is required. A count of 0 or 2 returns False,
                        ' and disposal rolls the update back.
                        If changedCount.Value Is DBNull.Value OrElse
                           Convert.ToInt32(changedCount.Value, CultureInfo.InvariantCulture) <> 1 Then
                            failureReason = "لم تتغير حركة واحدة بالهوية والحالة المؤكدتين. أعد تحميل الإيصال."
                            Return False
                        End If
                    End Using
                    ' A second locked read in the same transaction must already show TargetState
                    ' with the same identity and owner before the commit is allowed.
                    Dim verification = ReadStored(connection, transaction, expected.CapturedSource,
                                                  expected.CapturedActor, expected.CapturedPermissionIdentity,
                                                  expected.ReceiptID, expected.SheetID, expected.JournalID)
                    If Not SameRecord(verification, expected) OrElse
                       verification.ReviewedState <> expected.TargetState OrElse Not authorityStillCurrent() Then
                        failureReason = "تغير سياق المراجعة أثناء الحفظ. أُلغي هذا التغيير."
                        Return False
                    End If
                    ' Set before Commit so that an exception thrown by Commit is reported as an
                    ' unknown outcome rather than as a plain failure.
                    committed = True
                    transaction.Commit()
                    ' Set after Commit. Return then leaves both Using blocks, and if their
                    ' disposal throws, the Catch reports the change as saved.
                    displayCloseCompleted = True
                    Return True
                End Using
            End Using
        Catch
            If displayCloseCompleted Then
                failureReason = "تم حفظ تغيير المراجعة؛ تعذر إكمال إغلاق موارد العرض. " &
                                "أعد تحميل الإيصال."
                Return True
            End If
            ' Reaching here with committed True always means Commit threw. Earlier failures leave
            ' committed False, so the caller is told that nothing was completed.
            outcomeUnknown = committed AndAlso Not displayCloseCompleted
            failureReason = If(outcomeUnknown,
                "نتيجة تغيير المراجعة غير مؤكدة. أعد تحميل الإيصال لمعرفة حالته قبل تأكيد أي إجراء آخر.",
                "تعذر حفظ تغيير المراجعة. لم يكتمل هذا الطلب؛ أعد تحميل الإيصال.")
            Return False
        End Try
    End Function

    Private Shared Function LockAllowed() As Boolean
        ' Both checks must pass. A key missing from the catalog is refused before the evaluator is
        ' asked.
        Return SilaPermissionCatalog.Find(PermissionKey) IsNot Nothing AndAlso
               SilaPermissionEvaluator.CanLockDocument(PermissionKey)
    End Function

    Private Shared Function FrameCurrent(ByVal value As Snapshot) As Boolean
        ' Returns False when OBJ or its connection is missing. Otherwise, the actor, connection
        ' string and permission identity must all equal the live values, with strings compared
        ' ordinally.
        Return value IsNot Nothing AndAlso OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing AndAlso
               value.CapturedActor = VelratoWorkspaceAuthorizationService.CurrentUserNumber() AndAlso
               String.Equals(value.CapturedSource, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) AndAlso
               String.Equals(value.CapturedPermissionIdentity,
                             VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity(), StringComparison.Ordinal)
    End Function

    Friend Shared Function IsCurrentSnapshot(ByVal value As Snapshot) As Boolean
        ' A Friend wrapper that lets other code in the assembly apply the same frame check without
        ' attempting a commit.
        Return FrameCurrent(value)
    End Function

    Private Shared Function SameRecord(ByVal actual As Snapshot, ByVal expected As Snapshot) As Boolean
        ' Compares identity and owner only, with Equals on the nullable owner so that two absent
        ' owners match. State is left to callers, because the expected state differs before and
        ' after the update.
        Return actual IsNot Nothing AndAlso expected IsNot Nothing AndAlso
               actual.ReceiptID = expected.ReceiptID AndAlso actual.SheetID = expected.SheetID AndAlso
               actual.JournalID = expected.JournalID AndAlso Equals(actual.OwnerUserNo, expected.OwnerUserNo)
    End Function

    ''' <summary>
    ''' Shared by the read and the update so both filter on the same three keys with the same bigint
    ''' types.
    ''' </summary>
    Private Shared Sub AddIdentityParameters(ByVal command As SqlCommand, ByVal receiptID As Long,
                                             ByVal sheetID As Long, ByVal journalID As Long)
        command.Parameters.Add("@receipt", SqlDbType.BigInt).Value = receiptID
        command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheetID
        command.Parameters.Add("@journal", SqlDbType.BigInt).Value = journalID
    End Sub

    ''' <summary>
    ''' Returns Nothing when no row matches, more than one row matches, or the stored flag is not 0
    ''' or 1. The frame values are copied from the arguments, not read from the database.
    ''' </summary>
    Private Shared Function ReadStored(ByVal connection As SqlConnection,
                                       ByVal transaction As SqlTransaction, ByVal source As String,
                                       ByVal actor As Long, ByVal identity As String, ByVal receiptID As Long,
                                       ByVal sheetID As Long, ByVal journalID As Long) As Snapshot
        ' Locking hints are added only inside a transaction, where they hold until commit or
        ' rollback. TblSheet is joined without hints.
        Dim lockSuffix As String = If(transaction Is Nothing, String.Empty, " WITH(UPDLOCK,HOLDLOCK)")
        Dim sql As String =
            "SELECT e.SaveUser,q.QaidDon FROM dbo.TblEsal e" & lockSuffix &
            " JOIN dbo.TblQaidNo q" & lockSuffix &
            " ON q.QaidID=e.QaidID JOIN dbo.TblSheet s ON s.SheetID=e.DocumentType " &
            "WHERE e.EsalID=@receipt AND e.DocumentType=@sheet AND e.QaidID=@journal " &
            "AND q.DocumentType=e.DocumentType AND q.DocumentID=e.EsalID " &
            "AND s.DocumentType=8 AND ISNULL(e.Del,0)<>1 AND ISNULL(q.Del,0)<>1"
        Using command As New SqlCommand(sql, connection, transaction)
            AddIdentityParameters(command, receiptID, sheetID, journalID)
            Using reader = command.ExecuteReader()
                If Not reader.Read() Then Return Nothing
                Dim owner As Long?
                ' A NULL SaveUser becomes an absent owner, and the UPDATE later matches it only
                ' against NULL.
                If Not reader.IsDBNull(0) Then
                    owner = Convert.ToInt64(reader(0), CultureInfo.InvariantCulture)
                Else
                    owner = Nothing
                End If
                Dim state As Integer
                ' A second successful Read means the identity matched more than one row, and such
                ' ambiguous results never become a snapshot.
                If Not TryReadState(reader(1), state) OrElse reader.Read() Then Return Nothing
                Return New Snapshot(source, actor, identity, receiptID, sheetID, journalID, owner, state)
            End Using
        End Using
    End Function

End Class
