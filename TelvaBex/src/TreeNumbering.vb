Option Strict On

Imports System.Data.SqlClient

''' <summary>
''' حجز مؤقت لرقم حساب فرعي يمنع تكرار الرقم عند إضافة حسابات تحت الحساب الأب نفسه
''' في الوقت ذاته. يرفع قفلًا تطبيقيًا (sp_getapplock) على مفتاح خاص بالحساب الأب
''' طوال العملية، فيعيد كل استدعاء لـ <see cref="Reserve"/> رقمًا لم يُستعمل بعد.
''' يبقى الاتصال (ومعه القفل) مفتوحًا حتى تُنادى <see cref="Dispose"/>، بعد أن تنجح
''' كتابة الرقم أو تفشل. لا يحمي هذا القفل إلا المسارات التي تطلب المفتاح نفسه.
''' </summary>
Public NotInheritable Class SilaTreeNumberReservation
    Implements IDisposable

    Private ReadOnly _connection As SqlConnection
    Private ReadOnly _resource As String
    Private ReadOnly _parentID As Long
    Private ReadOnly _parentNum As String

    Public Property TreeNum As String = ""
    Public Property TreeNumDoted As String = ""
    Public Property ErrorMessage As String = ""

    Friend Sub New(connection As SqlConnection, resource As String,
                   parentID As Long, parentNum As String)
        _connection = connection
        _resource = resource
        _parentID = parentID
        _parentNum = parentNum
    End Sub

    ''' <summary>
    ''' يفتح اتصالًا خاصًا بالحجز ويرفع عليه القفل التطبيقي للحساب الأب، ثم يحسب
    ''' رقم الفرع التالي المتاح تحت هذا الحساب. عند الفشل تُعاد نسخة بلا اتصال
    ''' تحمل رسالة الخطأ.
    ''' </summary>
    Public Shared Function Reserve(connectionString As String,
                                   parentID As Long,
                                   parentNum As String) As SilaTreeNumberReservation
        Dim connection As SqlConnection = Nothing
        Try
            connection = New SqlConnection(connectionString)
            connection.Open()

            ' Invariant culture keeps the key identical on every machine, so all callers
            ' contend for the same lock. For example, parent 42 gives "Sila.TreeNum.42".
            Dim resource As String =
                "Sila.TreeNum." & parentID.ToString(Globalization.CultureInfo.InvariantCulture)

            ' LockOwner 'Session' ties the lock to this connection rather than a transaction.
            ' It stays held until sp_releaseapplock runs or the session ends, which is why the
            ' connection is kept open until Dispose. The 15000 ms timeout bounds the wait.
            Using lockCmd As New SqlCommand(
                "DECLARE @Result int;" &
                " EXEC @Result = sys.sp_getapplock @Resource = @Resource," &
                " @LockMode = 'Exclusive', @LockOwner = 'Session'," &
                " @LockTimeout = 15000; SELECT @Result;", connection)
                lockCmd.Parameters.Add("@Resource", SqlDbType.NVarChar, 255).Value = resource
                Dim lockResult As Integer =
                    Convert.ToInt32(lockCmd.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
                ' sp_getapplock returns 0 or 1 when the lock is granted, and a negative code
                ' on timeout, cancel, deadlock or error.
                If lockResult < 0 Then
                    Throw New InvalidOperationException(
                        "يضيف جهاز آخر حسابًا تحت الحساب الأب نفسه الآن. أعد المحاولة بعد لحظات.")
                End If
            End Using

            ' يُحسب الرقم التالي المتاح والقفل مرفوع على هذا الاتصال.
            Dim result As SilaTreeNumbering.Result =
                SilaTreeNumbering.ComputeNextFreeNumber(
                    connection, Nothing, parentID, parentNum)

            ' The open connection passes to the instance, and its Dispose must run to release
            ' the lock.
            Return New SilaTreeNumberReservation(connection, resource,
                                                 parentID, parentNum) With {
                .TreeNum = result.TreeNum,
                .TreeNumDoted = result.TreeNumDoted
            }
        Catch ex As Exception
            If connection IsNot Nothing Then
                Try : connection.Dispose() : Catch : End Try
            End If
            ' The failure instance holds no connection and an empty resource. Dispose then
            ' does nothing, and RepairDuplicateAfterInsert returns "" at once, so callers must
            ' check ErrorMessage.
            Return New SilaTreeNumberReservation(Nothing, "", parentID,
                                                 If(parentNum, "").Trim()) With {
                .ErrorMessage = ex.Message
            }
        End Try
    End Function

    ''' <summary>
    ''' بعد إدراج الحساب الجديد يفحص هل يستعمل حساب آخر غير محذوف الرقم المحجوز نفسه.
    ''' إن وُجد ذلك يُحسب رقم بديل ويُكتب للحساب الجديد ويُتحقق من كتابته.
    ''' نجاح مع استبدال = (نص فارغ، repaired هو الرقم الجديد). نجاح دون استبدال =
    ''' (نص فارغ، Nothing). إخفاق = (نص الخطأ، Nothing).
    ''' </summary>
    Public Function RepairDuplicateAfterInsert(newTreeID As Long,
                                               ByRef repaired As SilaTreeNumbering.Result) As String
        repaired = Nothing
        ' A failed reservation reports no error here. Its error is already in ErrorMessage.
        If ErrorMessage <> "" OrElse _connection Is Nothing Then Return ""

        Try
            ' يُفحص أولًا هل يحمل حساب آخر الرقم نفسه.
            Using scan = New SqlCommand(
                "SELECT TOP(1) TreeID FROM dbo.TblTree WHERE LTRIM(RTRIM(TreeNum)) = @Num" &
                " AND ISNULL(Del,0) <> 1 AND TreeID <> @TreeID", _connection)
                scan.Parameters.Add("@Num", SqlDbType.NVarChar, 200).Value = TreeNum
                scan.Parameters.Add("@TreeID", SqlDbType.BigInt).Value = newTreeID
                ' No matching row means the reserved number is unique, so nothing is written.
                If scan.ExecuteScalar() Is Nothing Then Return ""
            End Using

            ' This recomputes on the same connection while the session lock is still held.
            Dim again = SilaTreeNumbering.ComputeNextFreeNumber(
                _connection, Nothing, _parentID, _parentNum)

            Using fix = New SqlCommand(
                "UPDATE dbo.TblTree SET TreeNum = @Num, TreeNumDoted = @Doted" &
                " WHERE TreeID = @TreeID;" &
                " SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblTree" &
                " WHERE TreeID = @TreeID AND LTRIM(RTRIM(TreeNum)) = @Num) THEN 1 ELSE 0 END;",
                _connection)
                fix.Parameters.Add("@Num", SqlDbType.NVarChar, 200).Value = again.TreeNum
                fix.Parameters.Add("@Doted", SqlDbType.NVarChar, 200).Value = again.TreeNumDoted
                fix.Parameters.Add("@TreeID", SqlDbType.BigInt).Value = newTreeID
                If Convert.ToInt32(fix.ExecuteScalar(),
                                   Globalization.CultureInfo.InvariantCulture) <> 1 Then
                    Return "تعذر تثبيت رقم الحساب البديل في قاعدة البيانات."
                End If
            End Using

            ' State changes only after the write is confirmed, so TreeNum always matches the
            ' stored value after a repair.
            TreeNum = again.TreeNum
            TreeNumDoted = again.TreeNumDoted
            repaired = again
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' يُحرِّر القفل ويُغلق الاتصال الذي حجزه، بعد نجاح كتابة الرقم أو فشلها.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only failed reservations have no connection.
        If _connection Is Nothing Then Exit Sub

        Try
            ' Unlock runs only on an open connection with a non-empty key. Errors are
            ' swallowed so the connection is still disposed below.
            If _connection.State = ConnectionState.Open AndAlso _resource <> "" Then
                Using unlock As New SqlCommand(
                    "EXEC sys.sp_releaseapplock @Resource = @Resource, @LockOwner = 'Session';",
                    _connection)
                    unlock.Parameters.Add(
                        "@Resource", SqlDbType.NVarChar, 255).Value = _resource
                    unlock.ExecuteNonQuery()
                End Using
            End If
        Catch
        End Try

        ' This is kept separate from the unlock so the connection is released even if
        ' sp_releaseapplock fails.
        Try
            _connection.Dispose()
        Catch
        End Try
    End Sub

End Class

''' <summary>
''' تغيير رقم واحد في الشجرة: الحساب واسمه، ورقمه ومستواه قبل التغيير وبعده.
''' </summary>
Friend NotInheritable Class SilaTreeRenumberChange
    Public ReadOnly Property TreeID As Long
    Public ReadOnly Property TreeName As String
    Public ReadOnly Property OldNumber As String
    Public ReadOnly Property NewNumber As String
    Public ReadOnly Property NewDottedNumber As String
    Public ReadOnly Property OldLevel As Integer
    Public ReadOnly Property NewLevel As Integer

    Friend Sub New(treeID As Long, treeName As String,
                   oldNumber As String, newNumber As String, newDottedNumber As String,
                   oldLevel As Integer, newLevel As Integer)
        Me.OldLevel = oldLevel
        Me.NewLevel = newLevel
        Me.TreeID = treeID
        Me.TreeName = treeName
        Me.OldNumber = oldNumber
        Me.NewNumber = newNumber
        Me.NewDottedNumber = newDottedNumber
    End Sub
End Class

''' <summary>
''' نتيجة معاينة إعادة الترقيم: التغييرات المحسوبة والإعدادات التي حُسبت بها،
''' ليستعملها المنفِّذ كما هي.
''' </summary>
Friend NotInheritable Class SilaTreeRenumberPreview

    Public ReadOnly Property Changes As IReadOnlyList(Of SilaTreeRenumberChange)

    Friend ReadOnly Property AnchorID As Long
    Friend ReadOnly Property RequestedNumber As String
    Friend ReadOnly Property ChangeAnchor As Boolean
    Friend ReadOnly Property Server As String
    Friend ReadOnly Property Database As String
    Friend ReadOnly Property Scope As SilaTreeRenumberService.TreeScope
    Friend ReadOnly Property Destination As SilaTreeRenumberService.TreeNode
    Friend ReadOnly Property CostScope As Long
    Friend ReadOnly Property IncludeHidden As Boolean

    ''' <summary>
    ''' ملاحظات النقل المأخوذة من عقدة الوجهة (<c>MoveNotes</c>)، أو قائمة فارغة.
    ''' </summary>
    Public ReadOnly Property Notes As IReadOnlyList(Of String)

    Friend Sub New(anchorID As Long, requestedNumber As String,
                   changeAnchor As Boolean, server As String, database As String,
                   scope As SilaTreeRenumberService.TreeScope,
                   changes As List(Of SilaTreeRenumberChange),
                   Optional destination As SilaTreeRenumberService.TreeNode = Nothing,
                   Optional costScope As Long = 0, Optional includeHidden As Boolean = True)
        ' Notes is never Nothing. It is empty when there is no destination or the destination
        ' has no MoveNotes.
        Notes = If(destination Is Nothing OrElse destination.MoveNotes Is Nothing,
                   New List(Of String)().AsReadOnly(), destination.MoveNotes)
        Me.Destination = destination
        Me.CostScope = costScope
        Me.IncludeHidden = includeHidden
        Me.AnchorID = anchorID
        Me.RequestedNumber = requestedNumber
        Me.ChangeAnchor = changeAnchor
        Me.Server = server
        Me.Database = database
        Me.Scope = scope
        ' AsReadOnly wraps the passed list without copying it, so later changes to that list
        ' show through Changes. A Nothing list throws here.
        Me.Changes = changes.AsReadOnly()
    End Sub
End Class
