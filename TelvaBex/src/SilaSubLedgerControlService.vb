' Keeps the catalogue of subledger party types and the list of control accounts for one company
' database. Fixed built-in types are merged with custom types read from dbo.TblSubLedgerType. The
' custom list is cached in shared fields guarded by CustomLock and tied to the session connection
' string, and every lookup goes through FindPartyType. Adding, renaming and hiding a custom type
' each run in a serializable transaction and then re-prime the cache. Control accounts in
' dbo.TblSubLedgerControl are loaded, counted and harvested from setup tables, checked against
' dbo.TblTree by Validate, and written by SaveControls after each row passes validation.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Every member is Shared and the constructor is private, so no instance is ever created; all state
''' lives in the shared cache fields below.
''' </summary>
Public NotInheritable Class SilaSubLedgerControlService
    ''' <summary>
    ''' AddCustomType compares this limit with the number of visible rows, read under lock. At most
    ''' 50 custom types can be visible at once, and hidden rows do not count toward the limit.
    ''' </summary>
    Public Const MaxCustomTypes As Integer = 50
    Public Const MaxCustomCaptionLength As Integer = 60
    ''' <summary>
    ''' Applies only after a failed load: for this many seconds the empty list is served before the
    ''' database is queried again. A successful load is never refreshed on a timer.
    ''' </summary>
    Private Const CustomTypesRetrySeconds As Integer = 30

    ''' <summary>
    ''' The order of this array sets the display order returned by PartyTypes, except that AllTypes
    ''' moves the two hospital entries to the very end. Custom rows whose code matches any code here
    ''' are skipped on load, so these entries always take precedence. Each entry passes the code,
    ''' caption, debit flag, account class, permission key, and False where custom types pass True.
    ''' </summary>
    Private Shared ReadOnly BuiltInTypes() As SilaSubLedgerTypeInfo = {
        New SilaSubLedgerTypeInfo("Customer", "عملاء", True, "receivable", "BarCustomer", False),
        New SilaSubLedgerTypeInfo("Supplier", "موردون", False, "payable", "BarSupplier", False),
        New SilaSubLedgerTypeInfo("Employee", "موظفون", True, "current_asset", "BarEmployee", False),
        New SilaSubLedgerTypeInfo("Mandob", "مندوبون", True, "receivable", "BarMandob", False),
        New SilaSubLedgerTypeInfo("OtherMaden", "مدينون آخرون", True, "receivable", "BarOtherMaden", False),
        New SilaSubLedgerTypeInfo("OtherDaen", "دائنون مختلفون", False, "payable", "BarOtherDaen", False),
        New SilaSubLedgerTypeInfo("Partner", "شركاء", False, "equity", "BarTree", False),
        New SilaSubLedgerTypeInfo("Expense", "مصروفات", True, "expense", "BarTree", False),
        New SilaSubLedgerTypeInfo("Revenue", "إيرادات", False, "income", "BarTree", False),
        New SilaSubLedgerTypeInfo("Cash", "خزائن", True, "cash", "BarKhazena", False),
        New SilaSubLedgerTypeInfo("Bank", "مصارف", True, "bank", "BarBank", False),
        New SilaSubLedgerTypeInfo("Custody", "عهد وسلف", True, "current_asset", "BarTree", False),
        New SilaSubLedgerTypeInfo("Contractor", "مقاولون ومشاريع", False, "payable", "BarTree", False),
        New SilaSubLedgerTypeInfo("HospitalDoctor", "أطباء", False, "payable", "BarHospitalDoctor", False),
        New SilaSubLedgerTypeInfo("HospitalCompany", "شركات تأمين", True, "receivable", "BarHospitalCompany", False)
    }

    ''' <summary>
    ''' Every read and write of the five fields below happens inside SyncLock on this object.
    ''' </summary>
    Private Shared ReadOnly CustomLock As New Object
    ''' <summary>
    ''' Nothing means the list has not been loaded for the current connection. CustomTypes returns
    ''' this same list instance to its callers.
    ''' </summary>
    Private Shared _customTypes As List(Of SilaSubLedgerTypeInfo)
    ''' <summary>
    ''' True when the last load attempt threw; _customTypes then holds an empty list until the retry
    ''' window has passed.
    ''' </summary>
    Private Shared _customFailed As Boolean
    ''' <summary>
    ''' UTC time of the last load attempt. It is written on success too, but only read while
    ''' _customFailed is True.
    ''' </summary>
    Private Shared _customLoadedAt As Date = Date.MinValue
    ''' <summary>
    ''' OBJ's connection string as of the last check. A different value on the next call empties the
    ''' cache.
    ''' </summary>
    Private Shared _lastObjConnection As String
    ''' <summary>
    ''' Connection string that EnsureCustomTypesFor last primed the cache for while OBJ pointed at
    ''' another database. It is cleared whenever the cache is reloaded or reset.
    ''' </summary>
    Private Shared _primedFor As String

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property PartyTypes() As String()
        Get
            ' Rebuilt on every access, so each read may query the database through CustomTypes.
            ' PartyTypeOrder, AvailablePartyTypes and PresentTypeCaptions all depend on this
            ' order.
            Return AllTypes().Select(Function(item) item.Code).ToArray()
        End Get
    End Property

    ''' <summary>
    ''' The order is: non-hospital built-ins, then custom types in IDNumber order, then the two
    ''' hospital types. Example with one custom type U7: the 13 non-hospital built-ins take indexes
    ''' 0 to 12, U7 takes 13, and HospitalDoctor and HospitalCompany take 14 and 15.
    ''' </summary>
    Private Shared Function AllTypes() As List(Of SilaSubLedgerTypeInfo)
        Dim result As New List(Of SilaSubLedgerTypeInfo)()
        result.AddRange(BuiltInTypes.Where(Function(item) Not IsHospitalCode(item.Code)))
        result.AddRange(CustomTypes())
        result.AddRange(BuiltInTypes.Where(Function(item) IsHospitalCode(item.Code)))
        Return result
    End Function

    Private Shared Function IsHospitalCode(code As String) As Boolean
        ' The comparison ignores case, so "hospitaldoctor" matches as well.
        Return String.Equals(code, "HospitalDoctor", StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(code, "HospitalCompany", StringComparison.OrdinalIgnoreCase)
    End Function

    ' يحدد مفتاح الكاش بناءً على سلسلة الاتصال الحالية في الجلسة، لا على قيمة OBJ وحدها.
    Private Shared Function ObjConnectionString() As String
        ' Any exception while reading OBJ gives "", which CustomTypes treats as having no session
        ' database.
        Try
            If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then Return ""
            Return OBJ.SQLconn.ConnectionString
        Catch
            Return ""
        End Try
    End Function

    ' سجل العميل يخص الشركة الحالية؛ لا نعرضه في شركة لم تُحمّل أنواعها بعد.
    Private Shared Function CustomTypes() As List(Of SilaSubLedgerTypeInfo)
        ' Invalidation, the cache hit test, the load and the timestamp all happen under one lock.
        ' Concurrent callers therefore wait for a single load instead of each querying the
        ' database.
        SyncLock CustomLock
            Dim connectionString = ObjConnectionString()
            ' تغير الاتصال (تبديل الجلسة) ⇒ أبطل الكاش فوراً بصرف النظر عن حالة الفشل.
            If Not String.Equals(connectionString, _lastObjConnection, StringComparison.Ordinal) Then
                _lastObjConnection = connectionString
                _customTypes = Nothing
                _primedFor = Nothing
            End If
            ' The cached list is returned if the last load succeeded, or if it failed less than 30
            ' seconds ago. Example: a failure at time t serves the empty list until t+30 s, and
            ' the first call after that reloads.
            If _customTypes IsNot Nothing Then
                If Not _customFailed OrElse (Date.UtcNow - _customLoadedAt).TotalSeconds < CustomTypesRetrySeconds Then Return _customTypes
            End If
            ' Without a session connection, an empty list is cached and returned without touching
            ' the database.
            If connectionString = "" Then
                If _customTypes Is Nothing Then _customTypes = New List(Of SilaSubLedgerTypeInfo)()
                Return _customTypes
            End If

            ' A reload made here reflects OBJ's own database, so the marker for a list primed from
            ' another connection no longer applies.
            _primedFor = Nothing
            Try
                _customTypes = LoadCustomTypes(connectionString)
                _customFailed = False
            Catch
                _customTypes = New List(Of SilaSubLedgerTypeInfo)()
                _customFailed = True
            End Try
            _customLoadedAt = Date.UtcNow
            Return _customTypes
        End SyncLock
    End Function

    ''' <summary>
    ''' Loads outside the lock, so a slow query does not block readers, and load exceptions reach
    ''' the caller. It records OBJ's current connection rather than the argument. The next
    ''' CustomTypes call therefore keeps the primed list, even one read from another database, for
    ''' as long as OBJ is unchanged. A blank argument does nothing.
    ''' </summary>
    Public Shared Sub PrimeCustomTypes(connectionString As String)
        If String.IsNullOrWhiteSpace(connectionString) Then Exit Sub
        Dim loaded = LoadCustomTypes(connectionString)
        SyncLock CustomLock
            _lastObjConnection = ObjConnectionString()
            _customTypes = loaded
            _primedFor = Nothing
            _customFailed = False
            _customLoadedAt = Date.UtcNow
        End SyncLock
    End Sub

    ' يضمن أن سجل الشركة الحالية هو الذي تحسب منه الصفحات، لا سجل شركة سابقة.
    Private Shared Sub EnsureCustomTypesFor(connectionString As String)
        Try
            If String.Equals(connectionString, ObjConnectionString(), StringComparison.Ordinal) Then Exit Sub
            SyncLock CustomLock
                ' A successful earlier prime for this same connection is reused, which avoids one
                ' query per LoadControls, Validate or SaveControls call.
                If _customTypes IsNot Nothing AndAlso Not _customFailed AndAlso String.Equals(_primedFor, connectionString, StringComparison.Ordinal) Then
                    Exit Sub
                End If
            End SyncLock
            ' PrimeCustomTypes clears _primedFor, so the marker is set only after priming returns
            ' without throwing.
            PrimeCustomTypes(connectionString)
            SyncLock CustomLock
                _primedFor = connectionString
            End SyncLock
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Forces the next CustomTypes call to reload. _customFailed and _lastObjConnection are left as
    ''' they are.
    ''' </summary>
    Public Shared Sub ResetCustomTypes()
        SyncLock CustomLock
            _customTypes = Nothing
            _primedFor = Nothing
        End SyncLock
    End Sub

    Public Shared Function CustomTypesSchemaReady(connectionString As String) As Boolean
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Return CustomTypesSchemaReady(connection)
        End Using
    End Function

    Private Shared Function CustomTypesSchemaReady(connection As SqlConnection) As Boolean
        ' OBJECT_ID with type 'U' returns non-null only when dbo.TblSubLedgerType exists as a user
        ' table, so the query yields 1 or 0.
        Using command As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.TblSubLedgerType',N'U') IS NOT NULL THEN 1 ELSE 0 END", connection)
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    Public Shared Function LoadCustomTypes(connectionString As String) As List(Of SilaSubLedgerTypeInfo)
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Return LoadCustomTypes(connection)
        End Using
    End Function

    ''' <summary>
    ''' Returns an empty list when the table is missing, so callers treat a database without the
    ''' table as having no custom types.
    ''' </summary>
    Public Shared Function LoadCustomTypes(connection As SqlConnection) As List(Of SilaSubLedgerTypeInfo)
        Dim result As New List(Of SilaSubLedgerTypeInfo)()
        If Not CustomTypesSchemaReady(connection) Then Return result

        ' Hidden rows (Del=1) are excluded, a NULL IsDebit counts as debit, a NULL ClassCode
        ' becomes "", and rows come back in IDNumber order.
        Using command As New SqlCommand("SELECT TypeCode, Caption, CONVERT(int,ISNULL(IsDebit,1)) AS IsDebit, ISNULL(ClassCode,N'') AS ClassCode FROM dbo.TblSubLedgerType WHERE ISNULL(Del,0)=0 ORDER BY IDNumber", connection)
            Using reader = command.ExecuteReader()
                While reader.Read()
                    ' Convert.ToString turns a DBNull into "", so a row with a NULL code or
                    ' caption is dropped by the next check.
                    Dim code As String = Convert.ToString(reader("TypeCode"), CultureInfo.InvariantCulture).Trim()
                    Dim caption As String = Convert.ToString(reader("Caption"), CultureInfo.InvariantCulture).Trim()
                    If code = "" OrElse caption = "" Then Continue While
                    ' لا نسمح للصف المخترق أن يمحو نوعًا أساسيًا أو يُظهر العملاء مزدوجين.
                    If BuiltInTypes.Any(Function(item) String.Equals(item.Code, code, StringComparison.OrdinalIgnoreCase)) Then Continue While

                    ' Every custom type gets the "BarTree" permission and the custom flag True.
                    ' Its class code is passed through VelratoAccountClassifier.Normalize.
                    result.Add(New SilaSubLedgerTypeInfo(
                        code,
                        caption,
                        Convert.ToInt32(reader("IsDebit"), CultureInfo.InvariantCulture) <> 0,
                        VelratoAccountClassifier.Normalize(Convert.ToString(reader("ClassCode"), CultureInfo.InvariantCulture)),
                        "BarTree",
                        True))
                End While
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Null or blank input gives Nothing. Built-ins are searched first, then custom types, and
    ''' matching ignores case and surrounding spaces. The stored code is returned, so " customer "
    ''' finds the Customer entry. Searching custom types may load them through CustomTypes.
    ''' </summary>
    Public Shared Function FindPartyType(value As String) As SilaSubLedgerTypeInfo
        Dim text = If(value, "").Trim()
        If text = "" Then Return Nothing

        For Each item In BuiltInTypes
            If String.Equals(item.Code, text, StringComparison.OrdinalIgnoreCase) Then Return item
        Next

        For Each item In CustomTypes()
            If String.Equals(item.Code, text, StringComparison.OrdinalIgnoreCase) Then Return item
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Gives the stored spelling of a known code, or "" for an unknown or hidden one. Other methods
    ''' use the result both as a validity test and as the value to save. Example: "u7" becomes "U7"
    ''' only while custom type U7 is visible.
    ''' </summary>
    Public Shared Function NormalizePartyType(value As String) As String
        Dim info = FindPartyType(value)
        If info IsNot Nothing Then Return info.Code
        Return ""
    End Function

    Public Shared Function PartyTypeCaption(partyType As String) As String
        Dim info = FindPartyType(partyType)
        If info IsNot Nothing Then Return info.Caption
        ' A fixed placeholder caption is returned for unknown or blank types.
        Return "غير محدد"
    End Function

    Public Shared Function IsDebitType(partyType As String) As Boolean
        Dim info = FindPartyType(partyType)
        ' Unknown types count as debit.
        Return info Is Nothing OrElse info.IsDebit
    End Function

    Public Shared Function PartyTypeClassCode(partyType As String) As String
        Dim info = FindPartyType(partyType)
        If info IsNot Nothing Then Return info.ClassCode
        Return ""
    End Function

    Public Shared Function PartyTypePermission(partyType As String) As String
        Dim info = FindPartyType(partyType)
        ' Unknown types fall back to the same "BarTree" permission that custom types use.
        If info Is Nothing Then Return "BarTree"
        Return info.Permission
    End Function

    ''' <summary>
    ''' Uses an exact, case-sensitive caption match on the trimmed input, without CanonicalCaption.
    ''' A caption that differs only in letter forms finds nothing and returns "". The first match in
    ''' AllTypes order wins.
    ''' </summary>
    Public Shared Function PartyTypeFromCaption(caption As String) As String
        Dim text = If(caption, "").Trim()
        For Each item In AllTypes()
            If item.Caption = text Then Return item.Code
        Next
        Return ""
    End Function

    ' يوحّد التمييزات غير المقصودة بين النوعين المضافين قبل حفظهما وبعده.
    Public Shared Function CanonicalCaption(caption As String) As String
        Dim builder As New StringBuilder()
        For Each ch As Char In If(caption, "")
            Select Case AscW(ch)
                Case 1611 To 1618, 1600
                    Continue For
                Case Else
                    Select Case ch
                        Case "آ"c, "أ"c, "إ"c
                            builder.Append("ا"c)
                        Case "ى"c
                            builder.Append("ي"c)
                        Case Else
                            builder.Append(Char.ToLowerInvariant(ch))
                    End Select
            End Select
        Next
        Return Regex.Replace(builder.ToString(), "\s+", " ").Trim()
    End Function

    Public Shared Function AddCustomType(connectionString As String, caption As String, isDebit As Boolean, classCode As String, userNo As Long) As SilaSubLedgerTypeInfo
        ' Whitespace is collapsed before the length check, so "a    b" counts as 3 characters.
        Dim cleanCaption = Regex.Replace(If(caption, "").Trim(), "\s+", " ")
        If cleanCaption = "" Then Throw New InvalidOperationException("اكتب اسم النوع.")
        If cleanCaption.Length > MaxCustomCaptionLength Then Throw New InvalidOperationException("اسم النوع أطول من " & MaxCustomCaptionLength & " حرفًا.")
        If cleanCaption.Any(Function(ch As Char) Char.IsControl(ch)) Then Throw New InvalidOperationException("اسم النوع يحتوي رموزًا غير مقبولة.")

        ' A blank class is stored as NULL. A non-blank class that
        ' VelratoAccountClassifier.Normalize reduces to "" is refused.
        Dim cleanClass = ""
        If Not String.IsNullOrWhiteSpace(classCode) Then
            cleanClass = VelratoAccountClassifier.Normalize(classCode)
            If cleanClass = "" Then Throw New InvalidOperationException("تصنيف الحساب غير معروف.")
        End If

        Dim canonical = CanonicalCaption(cleanCaption)
        ' The check against built-in captions happens before any database work, so a caption equal
        ' to a built-in one after canonicalizing is refused without opening a connection.
        If BuiltInTypes.Any(Function(item) CanonicalCaption(item.Caption) = canonical) Then Throw New InvalidOperationException("«" & cleanCaption & "» نوع موجود أصلًا في القائمة.")

        Dim created As SilaSubLedgerTypeInfo
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            If Not CustomTypesSchemaReady(connection) Then Throw New InvalidOperationException("يلزم تطبيق تحديث قاعدة الشركة لإضافة أنواع جديدة. أعد الدخول بعد التحديث.")
            ' The Serializable level together with the UPDLOCK, HOLDLOCK read keeps the set of
            ' visible captions locked until commit. Two concurrent adds therefore cannot both pass
            ' the duplicate and count checks.
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Dim existing As New List(Of String)()
                ' Only visible captions are read, so the caption of a hidden type can be used
                ' again.
                Using command As New SqlCommand("SELECT Caption FROM dbo.TblSubLedgerType WITH (UPDLOCK, HOLDLOCK) WHERE ISNULL(Del,0)=0", connection, transaction)
                    Using reader = command.ExecuteReader()
                        While reader.Read()
                            existing.Add(Convert.ToString(reader("Caption"), CultureInfo.InvariantCulture))
                        End While
                    End Using
                End Using

                If existing.Any(Function(value) CanonicalCaption(value) = canonical) Then Throw New InvalidOperationException("«" & cleanCaption & "» نوع موجود أصلًا في القائمة.")
                If existing.Count >= MaxCustomTypes Then Throw New InvalidOperationException("بلغت الحد الأقصى لأنواع المستخدم (" & MaxCustomTypes & ").")

                ' Local time; AddAudit splits it into the date and time-of-day columns.
                Dim now = Date.Now
                Dim code As String
                ' The identity is known only after the insert, so the row first gets a placeholder
                ' code: "T" plus the first 19 hex digits of a NEWID, 20 characters in all. It is
                ' then renamed to "U" plus the identity, for example identity 42 gives "U42".
                ' Final codes match the pattern that EditableCustomTypeCode accepts. The last
                ' SELECT hands the final code to ExecuteScalar.
                Using command As New SqlCommand("INSERT INTO dbo.TblSubLedgerType (TypeCode, Caption, IsDebit, ClassCode, SaveUser, SaveDate, SaveTime, Del) VALUES (LEFT(N'T' + REPLACE(CONVERT(nvarchar(40),NEWID()),N'-',N''),20), @caption, @debit, @class, @user, @date, @time, 0); DECLARE @id bigint = SCOPE_IDENTITY(); UPDATE dbo.TblSubLedgerType SET TypeCode=N'U' + CONVERT(nvarchar(18),@id) WHERE IDNumber=@id; SELECT TypeCode FROM dbo.TblSubLedgerType WHERE IDNumber=@id;", connection, transaction)
                    command.Parameters.Add("@caption", SqlDbType.NVarChar, MaxCustomCaptionLength).Value = cleanCaption
                    command.Parameters.Add("@debit", SqlDbType.Bit).Value = isDebit
                    ' An empty class is sent as DBNull so the column stays NULL rather than "".
                    command.Parameters.Add("@class", SqlDbType.NVarChar, 40).Value = If(cleanClass <> "", CObj(cleanClass), DBNull.Value)
                    AddAudit(command, userNo, now)
                    code = Convert.ToString(command.ExecuteScalar(), CultureInfo.InvariantCulture)
                End Using

                transaction.Commit()
                ' The result is built from the validated inputs rather than read back, apart from
                ' the generated code.
                created = New SilaSubLedgerTypeInfo(code, cleanCaption, isDebit, cleanClass, "BarTree", True)
            End Using
        End Using

        ' The row is already committed at this point. A failed cache refresh only resets the
        ' cache, so the next read reloads instead of the add failing.
        Try
            PrimeCustomTypes(connectionString)
        Catch
            ResetCustomTypes()
        End Try
        Return created
    End Function

    Public Shared Function UpdateCustomType(connectionString As String, typeCode As String, caption As String, userNo As Long) As SilaSubLedgerTypeInfo
        ' Checked first: a negative user number or a code outside the U-number pattern fails
        ' before any database work.
        Dim code = EditableCustomTypeCode(typeCode, userNo)
        Dim cleanCaption = Regex.Replace(If(caption, "").Trim(), "\s+", " ")
        If cleanCaption = "" Then Throw New InvalidOperationException("اكتب اسم النوع.")
        If cleanCaption.Length > MaxCustomCaptionLength Then Throw New InvalidOperationException("اسم النوع أطول من " & MaxCustomCaptionLength & " حرفًا.")
        If cleanCaption.Any(Function(ch As Char) Char.IsControl(ch)) Then Throw New InvalidOperationException("اسم النوع يحتوي رموزًا غير مقبولة.")

        Dim canonical = CanonicalCaption(cleanCaption)
        If BuiltInTypes.Any(Function(item) CanonicalCaption(item.Caption) = canonical) Then Throw New InvalidOperationException("«" & cleanCaption & "» نوع موجود أصلًا في القائمة.")

        Dim updated As SilaSubLedgerTypeInfo
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            If Not CustomTypesSchemaReady(connection) Then Throw New InvalidOperationException("يلزم تطبيق تحديث قاعدة الشركة. أعد الدخول بعد التحديث.")
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                ' Locks all visible type rows until commit, so a concurrent rename or hide of any
                ' type waits.
                Dim current = ReadCustomTypesForWrite(connection, transaction)
                Dim target = current.FirstOrDefault(Function(item) item.Code = code)
                If target Is Nothing Then Throw New InvalidOperationException("النوع غير موجود أو أُخفي. أعد فتح قائمة الأنواع.")
                ' The duplicate check skips the type being renamed. A caption that differs from
                ' its own only in letter forms or case is therefore accepted.
                If current.Any(Function(item) item.Code <> code AndAlso CanonicalCaption(item.Caption) = canonical) Then Throw New InvalidOperationException("«" & cleanCaption & "» نوع موجود أصلًا في القائمة.")

                Using command As New SqlCommand("UPDATE dbo.TblSubLedgerType SET Caption=@caption, EditUser=@user, EditDate=@date, EditTime=@time WHERE TypeCode=@code AND ISNULL(Del,0)=0", connection, transaction)
                    command.Parameters.Add("@caption", SqlDbType.NVarChar, MaxCustomCaptionLength).Value = cleanCaption
                    command.Parameters.Add("@code", SqlDbType.NVarChar, 20).Value = code
                    AddAudit(command, userNo, Date.Now)
                    ' Zero affected rows means the type was hidden between the read and the
                    ' update. The throw leaves the transaction uncommitted, so disposing it rolls
                    ' the transaction back.
                    If command.ExecuteNonQuery() <> 1 Then Throw New InvalidOperationException("تغيّر النوع من نافذة أخرى. أعد فتح قائمة الأنواع.")
                End Using

                transaction.Commit()
                ' Only the caption changes. The debit flag and class come from the stored row, and
                ' the permission comes from ReadCustomTypesForWrite, which sets "BarTree".
                updated = New SilaSubLedgerTypeInfo(code, cleanCaption, target.IsDebit, target.ClassCode, target.Permission, True)
            End Using
        End Using

        ReloadCustomTypesAfterWrite(connectionString)
        Return updated
    End Function

    ''' <summary>
    ''' Hides by setting Del=1 and recording the delete audit. A hidden type drops out of
    ''' LoadCustomTypes, so its code no longer normalizes and cannot be chosen again.
    ''' </summary>
    Public Shared Sub HideCustomType(connectionString As String, typeCode As String, userNo As Long)
        Dim code = EditableCustomTypeCode(typeCode, userNo)
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            If Not CustomTypesSchemaReady(connection) Then Throw New InvalidOperationException("يلزم تطبيق تحديث قاعدة الشركة. أعد الدخول بعد التحديث.")
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                If Not ReadCustomTypesForWrite(connection, transaction).Any(Function(item) item.Code = code) Then
                    Throw New InvalidOperationException("النوع غير موجود أو أُخفي. أعد فتح قائمة الأنواع.")
                End If

                Dim hasControlTable As Boolean
                ' On a database without the control table, no usage check is made.
                Using command As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.TblSubLedgerControl',N'U') IS NULL THEN 0 ELSE 1 END", connection, transaction)
                    hasControlTable = Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
                End Using
                If hasControlTable Then
                    ' This count has no Del filter, so a control row that was itself soft-deleted
                    ' still blocks hiding the type. The lock keeps matching control rows from
                    ' changing until commit.
                    Using command As New SqlCommand("SELECT COUNT_BIG(*) FROM dbo.TblSubLedgerControl WITH (UPDLOCK,HOLDLOCK) WHERE PartyType=@code", connection, transaction)
                        command.Parameters.Add("@code", SqlDbType.NVarChar, 20).Value = code
                        If Convert.ToInt64(command.ExecuteScalar(), CultureInfo.InvariantCulture) > 0 Then Throw New InvalidOperationException("النوع مستخدم في إعداد الحسابات الإجمالية؛ لا يمكن إخفاؤه.")
                    End Using
                End If

                Using command As New SqlCommand("UPDATE dbo.TblSubLedgerType SET Del=1, DeleteUser=@user, DeleteDate=@date, DeleteTime=@time WHERE TypeCode=@code AND ISNULL(Del,0)=0", connection, transaction)
                    command.Parameters.Add("@code", SqlDbType.NVarChar, 20).Value = code
                    AddAudit(command, userNo, Date.Now)
                    If command.ExecuteNonQuery() <> 1 Then Throw New InvalidOperationException("تغيّر النوع من نافذة أخرى. أعد فتح قائمة الأنواع.")
                End Using
                transaction.Commit()
            End Using
        End Using
        ReloadCustomTypesAfterWrite(connectionString)
    End Sub

    ''' <summary>
    ''' A negative userNo is refused while zero is accepted. The code is trimmed and uppercased,
    ''' then must be "U" followed by 1 to 19 digits with no leading zero. Example: " u12 " becomes
    ''' "U12", while "U012", "Customer" and any "T" placeholder code are refused.
    ''' </summary>
    Private Shared Function EditableCustomTypeCode(typeCode As String, userNo As Long) As String
        If userNo < 0 Then Throw New UnauthorizedAccessException("يلزم تسجيل الدخول لتعديل الأنواع.")
        Dim code = If(typeCode, "").Trim().ToUpperInvariant()
        If Not Regex.IsMatch(code, "^U[1-9][0-9]{0,18}$") Then Throw New InvalidOperationException("الأنواع الأساسية ثابتة؛ يمكن تعديل اسم نوع أضفته للشركة أو إخفاؤه فقط.")
        Return code
    End Function

    ''' <summary>
    ''' Runs inside the caller's transaction and holds range locks on the visible rows until that
    ''' transaction ends. Unlike LoadCustomTypes, it does not trim values, skip blank rows or skip
    ''' built-in codes.
    ''' </summary>
    Private Shared Function ReadCustomTypesForWrite(connection As SqlConnection, transaction As SqlTransaction) As List(Of SilaSubLedgerTypeInfo)
        Dim result As New List(Of SilaSubLedgerTypeInfo)()
        Using command As New SqlCommand("SELECT TypeCode,Caption,IsDebit,ISNULL(ClassCode,N'') AS ClassCode FROM dbo.TblSubLedgerType WITH (UPDLOCK,HOLDLOCK) WHERE ISNULL(Del,0)=0 ORDER BY IDNumber", connection, transaction)
            Using reader = command.ExecuteReader()
                While reader.Read()
                    result.Add(New SilaSubLedgerTypeInfo(
                        Convert.ToString(reader("TypeCode"), CultureInfo.InvariantCulture),
                        Convert.ToString(reader("Caption"), CultureInfo.InvariantCulture),
                        Convert.ToBoolean(reader("IsDebit"), CultureInfo.InvariantCulture),
                        Convert.ToString(reader("ClassCode"), CultureInfo.InvariantCulture),
                        "BarTree", True))
                End While
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Like the tail of AddCustomType: the write has already committed, so a failed refresh only
    ''' resets the cache.
    ''' </summary>
    Private Shared Sub ReloadCustomTypesAfterWrite(connectionString As String)
        Try
            PrimeCustomTypes(connectionString)
        Catch
            ResetCustomTypes()
        End Try
    End Sub

    ' فحص أخير داخل معاملة الحفظ: لا يكتب جدول الإعداد استنادًا إلى لائحة أنواع
    ' قرأها العميل قبل أن يخفيها مسؤول من نافذة أخرى.
    Private Shared Sub AssertCustomTypesCurrent(connection As SqlConnection, transaction As SqlTransaction, controls As IList(Of SilaSubLedgerControl))
        ' Only types whose code starts with "U", in any case, are custom, so built-in codes skip
        ' the database check entirely.
        Dim customControls = controls.Where(Function(item) If(item.PartyType, "").StartsWith("U", StringComparison.OrdinalIgnoreCase)).ToList()
        If customControls.Count = 0 Then Exit Sub
        ' Read under the SaveControls transaction with UPDLOCK, HOLDLOCK, so a type cannot be
        ' hidden between this check and the commit.
        Dim visibleTypes = ReadCustomTypesForWrite(connection, transaction)
        For Each control In customControls
            If Not visibleTypes.Any(Function(candidate) String.Equals(candidate.Code, control.PartyType, StringComparison.OrdinalIgnoreCase)) Then
                Throw New InvalidOperationException("أُخفي نوع الحسابات من نافذة أخرى. أعد فتح الإعداد واختر النوع الحالي قبل الحفظ.")
            End If
        Next
    End Sub

    Public Shared Function IsHospitalType(partyType As String) As Boolean
        ' Normalizing first means unknown text and lowercase spellings are handled the same way as
        ' by FindPartyType.
        Dim code = NormalizePartyType(partyType)
        Return code = "HospitalDoctor" OrElse code = "HospitalCompany"
    End Function

    Public Shared Function HospitalTypesVisible() As Boolean
        Try
            ' Any exception from the module check is treated as hospital types being hidden.
            Return VelratoModuleAccessService.ScopeAvailable("Hospital")
        Catch
            Return False
        End Try
    End Function

    Public Shared Function IsPartyTypeAvailable(partyType As String) As Boolean
        Return Not IsHospitalType(partyType) OrElse HospitalTypesVisible()
    End Function

    Public Shared Function AvailablePartyTypes() As String()
        Dim showHospital = HospitalTypesVisible()
        ' The PartyTypes order is kept; hospital types are dropped unless hospital access is
        ' available.
        Return PartyTypes.Where(Function(partyType As String) showHospital OrElse Not IsHospitalType(partyType)).ToArray()
    End Function

    Public Shared Function PartyTypeCaptions() As String()
        ' The captions line up with AvailablePartyTypes entry by entry.
        Return AvailablePartyTypes().Select(Function(item As String) PartyTypeCaption(item)).ToArray()
    End Function

    Public Shared Function PresentTypeCaptions(controls As IEnumerable(Of SilaSubLedgerControl)) As String()
        ' A null sequence counts as empty. Unknown or hidden type codes normalize to "" and are
        ' filtered out before Distinct.
        Dim usedTypes = If(controls, Enumerable.Empty(Of SilaSubLedgerControl)()).
            Select(Function(control) NormalizePartyType(control.PartyType)).
            Where(Function(t As String) t <> "").Distinct().ToList()
        ' يحترم ترتيب العرض ويبقي الأنواع المألوفة في أعلى القائمة، ثم يعرض الموجود منها.
        Return PartyTypes.Where(Function(t As String) usedTypes.Contains(t)).Select(Function(item As String) PartyTypeCaption(item)).ToArray()
    End Function

    Public Shared Function PartyTypeOrder(partyType As String) As Integer
        ' Unknown types sort after every known one. Example: with 15 built-ins and 2 custom types,
        ' PartyTypes has 17 entries, so an unknown type gets 17.
        Dim index = Array.IndexOf(PartyTypes, NormalizePartyType(partyType))
        If index >= 0 Then Return index
        Return PartyTypes.Length
    End Function

    Public Shared Function IsHospitalPermission(permission As String) As Boolean
        ' True when the permission matches, ignoring case, the permission of either hospital type:
        ' BarHospitalDoctor or BarHospitalCompany.
        Return PartyTypes.Where(Function(item As String) IsHospitalType(item)).Any(Function(item) String.Equals(PartyTypePermission(item), permission, StringComparison.OrdinalIgnoreCase))
    End Function

    ' نمط الشجرة هو مصدر الحقيقة الذي تعتمد عليه صفحات الحسابات التحليلية.
    Public Shared Function ChartMode() As Integer
        ' Falls back to mode 2 when ProgDr is missing or has no TreeType column. Mode 2 is the one
        ' in which PartyScopePredicate drops the parent filter and Validate applies its level
        ' rules.
        If ProgDr Is Nothing OrElse Not ProgDr.Table.Columns.Contains("TreeType") Then Return 2
        Return CInt(OBJ.ToDec(ProgDr("TreeType"), Nothing))
    End Function

    ''' <summary>
    ''' Builds SQL text rather than parameters; the only value inserted is the Long TreeID,
    ''' formatted with the invariant culture. Example: TreeID 57, a ScopeColumn of C, chart mode 1
    ''' and aliases v and t give "v.C=57 AND t.TreeParentID=57". In mode 2 the result is only
    ''' "v.C=57".
    ''' </summary>
    Public Shared Function PartyScopePredicate(control As SilaSubLedgerControl, chartMode As Integer, viewAlias As String, treeAlias As String) As String
        Dim number = control.TreeID.ToString(CultureInfo.InvariantCulture)
        Dim predicate = viewAlias & "." & control.ScopeColumn & "=" & number
        ' في النمط المختلط يعرض ViewTree أبناء اللقطة أيضًا؛ نشترط أن يكون الحساب مباشرًا.
        If chartMode <> 2 Then predicate = predicate & " AND " & treeAlias & ".TreeParentID=" & number
        Return predicate
    End Function

    Public Shared Function LoadControls(connectionString As String) As List(Of SilaSubLedgerControl)
        Dim result As New List(Of SilaSubLedgerControl)()
        ' Runs before the rows are read so that NormalizePartyType recognizes this database's
        ' custom codes even when it is not the session database.
        EnsureCustomTypesFor(connectionString)

        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using command As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.TblSubLedgerControl',N'U') IS NULL THEN 0 ELSE 1 END", connection)
                ' Returns an empty list on a database without the control table.
                If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 0 Then Return result
            End Using

            ' Soft-deleted control rows and accounts with Del=1 are skipped. The inner join also
            ' drops control rows whose account no longer exists in TblTree.
            Dim textSql = "SELECT c.TreeID, c.PartyType, c.SortOrder, ISNULL(c.Note,N'') AS Note, " &
                "CONVERT(nvarchar(100),t.TreeNum) AS TreeNum, t.TreeName, ISNULL(t.TreeLevel,0) AS TreeLevel " &
                "FROM dbo.TblSubLedgerControl c JOIN dbo.TblTree t ON t.TreeID=c.TreeID " &
                "WHERE ISNULL(c.Del,0)=0 AND ISNULL(t.Del,0)<>1 ORDER BY c.SortOrder, t.TreeNum"

            Using command As New SqlCommand(textSql, connection)
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        ' PartyType is normalized, so a row whose custom type has since been
                        ' hidden comes back with an empty PartyType.
                        result.Add(New SilaSubLedgerControl With {
                            .TreeID = Convert.ToInt64(reader("TreeID"), CultureInfo.InvariantCulture),
                            .PartyType = NormalizePartyType(Convert.ToString(reader("PartyType"), CultureInfo.InvariantCulture)),
                            .SortOrder = Convert.ToInt32(reader("SortOrder"), CultureInfo.InvariantCulture),
                            .Note = Convert.ToString(reader("Note"), CultureInfo.InvariantCulture),
                            .TreeNum = Convert.ToString(reader("TreeNum"), CultureInfo.InvariantCulture),
                            .TreeName = Convert.ToString(reader("TreeName"), CultureInfo.InvariantCulture),
                            .TreeLevel = Convert.ToInt32(reader("TreeLevel"), CultureInfo.InvariantCulture)
                        })
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    Public Shared Function IsControlAccount(connectionString As String, treeID As Long) As Boolean
        ' Loads the full control list on each call; ids of zero or less are never control
        ' accounts.
        If treeID <= 0 Then Return False
        Return LoadControls(connectionString).Any(Function(c) c.TreeID = treeID)
    End Function

    Public Shared Function LoadAccounts(connectionString As String, treeIds As IEnumerable(Of Long), partyType As String) As List(Of SilaSubLedgerControl)
        Dim result As New List(Of SilaSubLedgerControl)()
        ' Ids are filtered to positive, distinct values. Because they are Longs, the IN list built
        ' below contains only digits and commas.
        Dim ids = If(treeIds, Enumerable.Empty(Of Long)()).Where(Function(id) id > 0).Distinct().ToList()
        If ids.Count = 0 Then Return result
        Dim list = String.Join(",", ids.Select(Function(id) id.ToString(CultureInfo.InvariantCulture)))
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using command As New SqlCommand("SELECT TreeID, CONVERT(nvarchar(100),TreeNum) AS TreeNum, TreeName, ISNULL(TreeLevel,0) AS TreeLevel FROM dbo.TblTree WHERE ISNULL(Del,0)<>1 AND TreeID IN (" & list & ") ORDER BY TreeNum", connection)
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        ' Every returned account gets the same normalized party type; SortOrder
                        ' and Note keep their default values.
                        result.Add(New SilaSubLedgerControl With {
                            .TreeID = Convert.ToInt64(reader("TreeID"), CultureInfo.InvariantCulture),
                            .PartyType = NormalizePartyType(partyType),
                            .TreeNum = Convert.ToString(reader("TreeNum"), CultureInfo.InvariantCulture),
                            .TreeName = Convert.ToString(reader("TreeName"), CultureInfo.InvariantCulture),
                            .TreeLevel = Convert.ToInt32(reader("TreeLevel"), CultureInfo.InvariantCulture)})
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    Public Shared Function LoadHiddenNodeIds(connectionString As String) As HashSet(Of Long)
        Dim result As New HashSet(Of Long)()
        ' The anchor picks the direct children of every active control account, and the recursive
        ' part adds all their descendants. The control accounts themselves are included only when
        ' they sit below another control. MAXRECURSION 100 makes the query fail on a deeper chain,
        ' and DISTINCT removes repeats where subtrees overlap.
        Dim commandText = ";WITH hidden AS (" &
            "SELECT t.TreeID FROM dbo.TblTree t JOIN dbo.TblSubLedgerControl c ON c.TreeID=t.TreeParentID WHERE ISNULL(c.Del,0)=0 " &
            "UNION ALL SELECT t.TreeID FROM dbo.TblTree t JOIN hidden h ON t.TreeParentID=h.TreeID" &
            ") SELECT DISTINCT TreeID FROM hidden OPTION(MAXRECURSION 100)"
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using command As New SqlCommand(commandText, connection)
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        result.Add(Convert.ToInt64(reader(0), CultureInfo.InvariantCulture))
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    Public Shared Function LoadPartyCounts(connectionString As String, controls As IEnumerable(Of SilaSubLedgerControl), chartMode As Integer) As Dictionary(Of Long, Integer)
        Dim result As New Dictionary(Of Long, Integer)()
        ' Only controls at levels 0 to 8 are counted; the others have no key in the result.
        Dim rows = controls.Where(Function(c) c.TreeLevel >= 0 AndAlso c.TreeLevel <= 8).ToList()
        If rows.Count = 0 Then Return result

        ' Builds one COUNT query per control, joined with UNION ALL, so all counts come back in a
        ' single round trip. COUNT(*) always returns a row, so each counted control gets an entry,
        ' 0 included.
        Dim selects = rows.Select(Function(c) "SELECT " & c.TreeID.ToString(CultureInfo.InvariantCulture) & " AS ControlID, COUNT(*) AS Parties FROM dbo.ViewTree v JOIN dbo.TblTree t ON t.TreeID=v.TreeID WHERE " & PartyScopePredicate(c, chartMode, "v", "t"))
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using command As New SqlCommand(String.Join(" UNION ALL ", selects), connection)
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        result(Convert.ToInt64(reader("ControlID"), CultureInfo.InvariantCulture)) = Convert.ToInt32(reader("Parties"), CultureInfo.InvariantCulture)
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    ' Static > master > TblSheet ⇒ نوع الحساب. أطباء/تأمينات تُستخرج فقط عند توفر
    ' إعداد الشركة «مؤسسة» لمنع تسرّب الارتباط الطبي إلى شركات ليست منه.
    Public Shared Function HarvestCandidates(connectionString As String) As List(Of SilaSubLedgerControl)
        Dim rows As New List(Of KeyValuePair(Of Long, String))()
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Dim staticColumns As New List(Of String)()
            ' An empty column list means dbo.TblTreeStatic is missing; the static and setting
            ' steps are then skipped.
            Using command As New SqlCommand("SELECT name FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblTreeStatic')", connection)
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        staticColumns.Add(Convert.ToString(reader(0), CultureInfo.InvariantCulture))
                    End While
                End Using
            End Using

            Dim hospitalEnabled = False
            If staticColumns.Count > 0 Then
                ' Reads SystemType from the first TblProgSetting row with ProgGroupNo 0 or NULL,
                ' by IDNumber. The CASE returns 0 when the column is missing. Hospital harvesting
                ' is on only when the value is 6.
                Using command As New SqlCommand("SELECT CASE WHEN COL_LENGTH(N'dbo.TblProgSetting',N'SystemType') IS NULL THEN 0 ELSE (SELECT TOP(1) CONVERT(int,ISNULL(SystemType,0)) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber) END", connection)
                    Dim value = command.ExecuteScalar()
                    hospitalEnabled = value IsNot Nothing AndAlso Not Information.IsDBNull(value) AndAlso Convert.ToInt32(value, CultureInfo.InvariantCulture) = 6
                End Using
            End If

            ' Each code maps to a column named TreeID_ plus the code. A missing column is skipped,
            ' and NULL or zero ids are dropped.
            For Each code In {"Customer", "Supplier", "HospitalDoctor", "HospitalCompany"}
                If IsHospitalType(code) AndAlso Not hospitalEnabled Then Continue For
                Dim column = "TreeID_" & code
                If Not staticColumns.Any(Function(candidate) String.Equals(candidate, column, StringComparison.OrdinalIgnoreCase)) Then Continue For
                Using command As New SqlCommand("SELECT DISTINCT CONVERT(bigint,ISNULL(" & column & ",0)) FROM dbo.TblTreeStatic", connection)
                    Using reader = command.ExecuteReader()
                        While reader.Read()
                            Dim treeID = Convert.ToInt64(reader(0), CultureInfo.InvariantCulture)
                            If treeID > 0 Then rows.Add(New KeyValuePair(Of Long, String)(treeID, code))
                        End While
                    End Using
                End Using
            Next

            ' The two Fatora columns carry an empty type. A later source can fill that type in
            ' during the merge; otherwise the candidate keeps an empty PartyType.
            Dim masterSql = "SELECT DISTINCT x.TreeID, x.PartyType FROM (" &
                "SELECT CONVERT(bigint,ISNULL(TreeID_Customer,0)) AS TreeID, N'Customer' AS PartyType FROM dbo.TblSheet WHERE ISNULL(Del,0)=0 " &
                "UNION ALL SELECT CONVERT(bigint,ISNULL(TreeID_Supplier,0)), N'Supplier' FROM dbo.TblSheet WHERE ISNULL(Del,0)=0 " &
                "UNION ALL SELECT CONVERT(bigint,ISNULL(TreeID_FatoraTree,0)), N'' FROM dbo.TblSheet WHERE ISNULL(Del,0)=0 " &
                "UNION ALL SELECT CONVERT(bigint,ISNULL(TreeID_FatoraTree2,0)), N'' FROM dbo.TblSheet WHERE ISNULL(Del,0)=0) x WHERE x.TreeID>0"
            Using command As New SqlCommand(masterSql, connection)
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        rows.Add(New KeyValuePair(Of Long, String)(Convert.ToInt64(reader(0), CultureInfo.InvariantCulture), Convert.ToString(reader(1), CultureInfo.InvariantCulture)))
                    End While
                End Using
            End Using

            ' عبارة ديناميكية تحمي قاعدة لا تملك هذه الأعمدة بعد.
            Dim esalSql = "IF COL_LENGTH(N'dbo.TblSheet',N'EsalTreeID_da') IS NOT NULL AND COL_LENGTH(N'dbo.TblSheet',N'EsalTreeID_da2') IS NOT NULL " &
                "AND COL_LENGTH(N'dbo.TblSheet',N'EsalTreeID_ma') IS NOT NULL AND COL_LENGTH(N'dbo.TblSheet',N'EsalTreeID_ma2') IS NOT NULL " &
                "EXEC(N'SELECT DISTINCT x.TreeID, x.PartyType FROM (" &
                "SELECT CONVERT(bigint,ISNULL(EsalTreeID_da,0)) AS TreeID, N''Customer'' AS PartyType FROM dbo.TblSheet WHERE ISNULL(Del,0)=0 AND DocumentType=8 " &
                "UNION ALL SELECT CONVERT(bigint,ISNULL(EsalTreeID_da2,0)), N''Customer'' FROM dbo.TblSheet WHERE ISNULL(Del,0)=0 AND DocumentType=8 " &
                "UNION ALL SELECT CONVERT(bigint,ISNULL(EsalTreeID_ma,0)), N''Supplier'' FROM dbo.TblSheet WHERE ISNULL(Del,0)=0 AND DocumentType=9 " &
                "UNION ALL SELECT CONVERT(bigint,ISNULL(EsalTreeID_ma2,0)), N''Supplier'' FROM dbo.TblSheet WHERE ISNULL(Del,0)=0 AND DocumentType=9) x WHERE x.TreeID>0')"
            ' When any of the four columns is missing, the IF skips the EXEC and the batch returns
            ' no result set, so Read is simply False. Inside EXEC the type literals are written
            ' with doubled quotes.
            Using command As New SqlCommand(esalSql, connection)
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        rows.Add(New KeyValuePair(Of Long, String)(Convert.ToInt64(reader(0), CultureInfo.InvariantCulture), Convert.ToString(reader(1), CultureInfo.InvariantCulture)))
                    End While
                End Using
            End Using
        End Using

        Dim result As New List(Of SilaSubLedgerControl)()
        ' The merge keeps the first type seen for each TreeID, except that an empty type is
        ' replaced by the next non-empty one. Example: (55, "") followed by (55, "Customer") gives
        ' one candidate 55 Customer. If the static table gave (55, "Supplier") first, Supplier
        ' stays. Types are not normalized here.
        For Each row In rows
            Dim existing = result.FirstOrDefault(Function(item) item.TreeID = row.Key)
            If existing Is Nothing Then
                result.Add(New SilaSubLedgerControl With {.TreeID = row.Key, .PartyType = row.Value})
            ElseIf existing.PartyType = "" Then
                existing.PartyType = row.Value
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Collects problems in Errors and Warnings instead of throwing, and opens its own connection.
    ''' SaveControls uses the result to decide whether to save.
    ''' </summary>
    Public Shared Function Validate(connectionString As String, treeID As Long, partyType As String, otherControlIds As IEnumerable(Of Long), chartMode As Integer) As SilaSubLedgerValidation
        Dim result As New SilaSubLedgerValidation()
        ' Primes the target database's custom types so the type check below recognizes its codes.
        EnsureCustomTypesFor(connectionString)
        If NormalizePartyType(partyType) = "" Then result.Errors.Add("اختر نوع الحسابات التحليلية لهذا الحساب.")
        If IsHospitalType(partyType) AndAlso Not HospitalTypesVisible() Then
            result.Warnings.Add("نوع «" & PartyTypeCaption(partyType) & "» خاص بالنشاط الطبي؛ لا يُعرض في منتقي المستندات لهذه الشركة.")
        End If
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Dim found As Boolean
            Dim deleted As Boolean
            Using command As New SqlCommand("SELECT CONVERT(nvarchar(100),TreeNum) AS TreeNum, TreeName, ISNULL(TreeLevel,0) AS TreeLevel, ISNULL(Del,0) AS Del FROM dbo.TblTree WHERE TreeID=@id", connection)
                command.Parameters.Add("@id", SqlDbType.BigInt).Value = treeID
                Using reader = command.ExecuteReader()
                    If reader.Read() Then
                        found = True
                        result.TreeNum = Convert.ToString(reader("TreeNum"), CultureInfo.InvariantCulture)
                        result.TreeName = Convert.ToString(reader("TreeName"), CultureInfo.InvariantCulture)
                        result.TreeLevel = Convert.ToInt32(reader("TreeLevel"), CultureInfo.InvariantCulture)
                        deleted = Convert.ToInt32(reader("Del"), CultureInfo.InvariantCulture) = 1
                    End If
                End Using
            End Using
            ' A missing account stops validation with this single error; a type error added
            ' earlier is kept.
            If Not found Then
                result.Errors.Add("الحساب غير موجود في دليل الحسابات.")
                Return result
            End If
            If deleted Then result.Errors.Add("الحساب محذوف.")
            ' Level 9 or deeper is refused. In mode 2, levels 0 and 1 are refused as well.
            If result.TreeLevel >= 9 Then result.Errors.Add("الحساب في آخر مستوى مسموح؛ لا يتسع لحسابات تحليلية تحته.")
            If chartMode = 2 AndAlso result.TreeLevel < 2 Then result.Errors.Add("لا يُسجل حساب رئيسي من رأس الدليل حسابًا إجماليًا؛ اختر حسابًا مثل «مدينون النشاط».")

            ' Walks up the parent chain from the account, one Depth step per ancestor, with the
            ' walk capped at depth 20. Example: an account with two ancestors gives 2, which must
            ' equal the stored TreeLevel. A stored 3 produces the mismatch error.
            Dim realLevel = Convert.ToInt32(Scalar(connection, ";WITH up AS (SELECT TreeID, TreeParentID, 0 AS Depth FROM dbo.TblTree WHERE TreeID=@id UNION ALL SELECT p.TreeID, p.TreeParentID, u.Depth+1 FROM dbo.TblTree p JOIN up u ON p.TreeID=u.TreeParentID WHERE u.Depth<20) SELECT MAX(Depth) FROM up OPTION(MAXRECURSION 25)", treeID), CultureInfo.InvariantCulture)
            If realLevel <> result.TreeLevel Then result.Errors.Add("مستوى الحساب المحفوظ (" & result.TreeLevel & ") لا يطابق موقعه في الشجرة (" & realLevel & "). صحّح الدليل أولًا.")

            ' Decision table: a leaf with entries is an error; a parent with entries is a warning
            ' that gives the count; a leaf without entries is a warning; a parent without entries
            ' passes.
            Dim children = Convert.ToInt32(Scalar(connection, "SELECT COUNT(*) FROM dbo.TblTree WHERE TreeParentID=@id", treeID), CultureInfo.InvariantCulture)
            Dim entries = Convert.ToInt32(Scalar(connection, "SELECT COUNT(*) FROM dbo.TblQaid WHERE TreeID=@id AND Del<>1", treeID), CultureInfo.InvariantCulture)
            If children = 0 AndAlso entries > 0 Then
                result.Errors.Add("هذا حساب فرعي عليه قيود؛ لا يصلح حسابًا إجماليًا.")
            ElseIf entries > 0 Then
                result.Warnings.Add("عليه " & entries & " سطر قيد مباشر؛ ستظهر في فحص المطابقة.")
            ElseIf children = 0 Then
                result.Warnings.Add("لا حسابات تحليلية تحته بعد.")
            End If

            ' لا يُسمح بوجود حسابين إجماليين متداخلين؛ يظهر خطأ واحد عند أي تداخل.
            Dim otherIds = If(otherControlIds, Enumerable.Empty(Of Long)()).Where(Function(id) id > 0 AndAlso id <> treeID).Distinct().ToList()
            If otherIds.Count > 0 Then
                Dim list = String.Join(",", otherIds.Select(Function(id) id.ToString(CultureInfo.InvariantCulture)))
                ' "up" collects the ancestors, starting at the parent, and "down" collects the
                ' descendants, each capped at depth 20. Any of them found among the other control
                ' ids means nesting. Example: if control 10 is this account's grandparent, the
                ' first count is 1 and the error is added. The account's own id was removed from
                ' the list earlier.
                If Convert.ToInt32(Scalar(connection, ";WITH up AS (SELECT TreeParentID AS TreeID, 0 AS Depth FROM dbo.TblTree WHERE TreeID=@id UNION ALL SELECT p.TreeParentID, u.Depth+1 FROM dbo.TblTree p JOIN up u ON p.TreeID=u.TreeID WHERE u.Depth<20), down AS (SELECT TreeID, 0 AS Depth FROM dbo.TblTree WHERE TreeParentID=@id UNION ALL SELECT t.TreeID, d.Depth+1 FROM dbo.TblTree t JOIN down d ON t.TreeParentID=d.TreeID WHERE d.Depth<20) SELECT (SELECT COUNT(*) FROM up WHERE TreeID IN (" & list & ")) + (SELECT COUNT(*) FROM down WHERE TreeID IN (" & list & ")) OPTION(MAXRECURSION 25)", treeID), CultureInfo.InvariantCulture) > 0 Then
                    result.Errors.Add("الحساب داخل حساب إجمالي آخر أو يحتوي واحدًا؛ لا يُسمح بالتداخل.")
                End If
            End If

            ' In mode 2 this fires for any level above 2, because levels below 2 were already
            ' errors. Example: level 3 gives the warning.
            If chartMode = 2 AndAlso result.TreeLevel <> 2 AndAlso result.TreeLevel >= 2 Then
                result.Warnings.Add("الفاتورة تبحث عن الحسابات التحليلية تحت حسابات المستوى الثاني؛ هذا الحساب في المستوى " & result.TreeLevel & ".")
            End If
            ' Counts direct children that have children of their own, meaning subgroups whose
            ' leaves become parties.
            Dim parentsWithChildren = Convert.ToInt32(Scalar(connection, "SELECT COUNT(*) FROM dbo.TblTree c WHERE c.TreeParentID=@id AND EXISTS(SELECT 1 FROM dbo.TblTree g WHERE g.TreeParentID=c.TreeID)", treeID), CultureInfo.InvariantCulture)
            If parentsWithChildren > 0 Then result.Warnings.Add("تحته " & parentsWithChildren & " مجموعة فرعية؛ أوراقها تُعد حسابات تحليلية.")
            ' Uses the same level limit and predicate as LoadPartyCounts, so the preview count
            ' matches the one shown for saved controls.
            If result.TreeLevel <= 8 Then
                Dim probe = New SilaSubLedgerControl With {.TreeID = treeID, .TreeLevel = result.TreeLevel}
                result.PartyCount = Convert.ToInt32(Scalar(connection, "SELECT COUNT(*) FROM dbo.ViewTree v JOIN dbo.TblTree t ON t.TreeID=v.TreeID WHERE " & PartyScopePredicate(probe, chartMode, "v", "t"), treeID), CultureInfo.InvariantCulture)
            End If
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Returns 0 for no row or a NULL. As a result, MAX over an empty walk and every COUNT here can
    ''' always be converted to an Int32.
    ''' </summary>
    Private Shared Function Scalar(connection As SqlConnection, sql As String, treeID As Long) As Object
        Using command As New SqlCommand(sql, connection)
            command.Parameters.Add("@id", SqlDbType.BigInt).Value = treeID
            Dim value = command.ExecuteScalar()
            If value Is Nothing OrElse Information.IsDBNull(value) Then Return 0
            Return value
        End Using
    End Function

    ''' <summary>
    ''' Rejects repeated TreeIDs, then validates every control against the full id list. Nesting
    ''' between two new entries is therefore caught before anything is written. Validation runs on
    ''' separate connections before the transaction starts; only the custom-type check runs inside
    ''' it.
    ''' </summary>
    Public Shared Sub SaveControls(connectionString As String, controls As IList(Of SilaSubLedgerControl), userNo As Long, chartMode As Integer)
        EnsureCustomTypesFor(connectionString)
        Dim ids = controls.Select(Function(c) c.TreeID).ToList()
        If ids.Distinct().Count() <> ids.Count Then Throw New InvalidOperationException("الحساب نفسه مكرر في القائمة.")
        For Each control In controls
            Dim validation = Validate(connectionString, control.TreeID, control.PartyType, ids, chartMode)
            If Not validation.IsValid Then Throw New InvalidOperationException(validation.TreeNum & " - " & validation.TreeName & ": " & String.Join(" ", validation.Errors))
        Next

        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Dim now = Date.Now
                AssertCustomTypesCurrent(connection, transaction, controls)
                ' An empty list becomes "0", so the next statement soft-deletes every active
                ' control row, assuming no account has TreeID 0.
                Dim idListSql = If(ids.Count = 0, "0", String.Join(",", ids.Select(Function(id) id.ToString(CultureInfo.InvariantCulture))))

                ' Active controls that are missing from the new list are soft-deleted with the
                ' delete audit rather than removed.
                Using command As New SqlCommand("UPDATE dbo.TblSubLedgerControl SET Del=1, DeleteUser=@user, DeleteDate=@date, DeleteTime=@time WHERE ISNULL(Del,0)=0 AND TreeID NOT IN (" & idListSql & ")", connection, transaction)
                    AddAudit(command, userNo, now)
                    command.ExecuteNonQuery()
                End Using

                Dim orderNo = 0
                For Each control In controls
                    ' SortOrder is rewritten as 10, 20, 30 and so on, following the list order.
                    orderNo += 10
                    ' Updates any existing row for the account, including a soft-deleted one,
                    ' which is revived and has its delete audit cleared. When no row exists,
                    ' @@ROWCOUNT is 0 and a new row is inserted. The lock hints stop a concurrent
                    ' save from inserting the same TreeID in between.
                    Using command As New SqlCommand("UPDATE dbo.TblSubLedgerControl WITH (UPDLOCK, HOLDLOCK) SET PartyType=@type, SortOrder=@order, Note=@note, Del=0, EditUser=@user, EditDate=@date, EditTime=@time, DeleteUser=NULL, DeleteDate=NULL, DeleteTime=NULL WHERE TreeID=@id; IF @@ROWCOUNT=0 INSERT INTO dbo.TblSubLedgerControl (TreeID, PartyType, SortOrder, Note, SaveUser, SaveDate, SaveTime, Del) VALUES (@id, @type, @order, @note, @user, @date, @time, 0);", connection, transaction)
                        command.Parameters.Add("@id", SqlDbType.BigInt).Value = control.TreeID
                        ' The type is stored in normalized form; validation has already refused
                        ' types that normalize to "".
                        command.Parameters.Add("@type", SqlDbType.NVarChar, 20).Value = NormalizePartyType(control.PartyType)
                        command.Parameters.Add("@order", SqlDbType.Int).Value = orderNo
                        ' Size -1 declares nvarchar(max). A null note is saved as "".
                        command.Parameters.Add("@note", SqlDbType.NVarChar, -1).Value = If(control.Note, "")
                        AddAudit(command, userNo, now)
                        command.ExecuteNonQuery()
                    End Using
                Next
                transaction.Commit()
            End Using
        End Using
    End Sub

    Private Shared Sub AddAudit(command As SqlCommand, userNo As Long, now As Date)
        command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
        command.Parameters.Add("@date", SqlDbType.Date).Value = now.Date
        command.Parameters.Add("@time", SqlDbType.Time).Value = now.TimeOfDay
    End Sub
End Class
