' Reads six nullable decimal-digit settings from the company-wide row of dbo.TblProgSetting and
' writes changes back with a concurrency check. Capture opens a connection and confirms that all
' six columns exist, a result it may cache per server and database. It then reads the
' lowest-IDNumber row whose ProgGroupNo is 0 or NULL into a Snapshot. Read failures come back as a
' non-readable Snapshot carrying a user-facing message instead of an exception. TrySave takes a
' Snapshot from Capture plus the requested values. Inside a serializable transaction it confirms
' the stored values still equal the snapshot, updates only the changed columns, reads them back to
' verify, commits, and then raises SettingsSaved.
Option Strict On

Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.Globalization

''' <summary>Company-scoped decimal-display preferences. Reads and saves them; callers receive an
'''   immutable <see cref="Snapshot" />.</summary>
Public NotInheritable Class VelratoNumberFormat
    ''' <summary>
    ''' Every values array has this length and every loop runs to it. Index i is cast to
    ''' VelratoNumberKind, so kinds must map to 0 through 5 for KindIndex, ColumnName and
    ''' MaximumDigits to agree.
    ''' </summary>
    Public Const SettingCount As Integer = 6
    ''' <summary>
    ''' Raised only by TrySave after a commit; a save with no changed values returns without raising
    ''' it.
    ''' </summary>
    Public Shared Event SettingsSaved As SettingsSavedEventHandler

    Private Shared ReadOnly ColumnsReadySync As New Object()
    ''' <summary>
    ''' Holds "DataSource|Database" markers for databases whose columns were confirmed. Only
    ''' positive results are stored, so a database without the columns is queried again on every
    ''' Capture.
    ''' </summary>
    Private Shared ReadOnly ColumnsReady As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    Private Sub New()
    End Sub

    Public Delegate Sub SettingsSavedEventHandler(snapshot As Snapshot)

    ''' <summary>
    ''' Turns an out-of-range kind into ArgumentOutOfRangeException before it can index a snapshot's
    ''' array.
    ''' </summary>
    Private Shared Function KindIndex(kind As VelratoNumberKind) As Integer
        Dim result = CType(kind, Integer)
        If result < 0 OrElse result >= SettingCount Then Throw New ArgumentOutOfRangeException(NameOf(kind))
        Return result
    End Function

    ''' <summary>
    ''' These names are concatenated into SELECT, sys.columns and UPDATE text, so each kind's column
    ''' name appears identically in all three.
    ''' </summary>
    Public Shared Function ColumnName(kind As VelratoNumberKind) As String
        Select Case kind
            Case VelratoNumberKind.Quantity : Return "DecimalsQuantity"
            Case VelratoNumberKind.Amount : Return "DecimalsAmount"
            Case VelratoNumberKind.Cost : Return "DecimalsCost"
            Case VelratoNumberKind.Price : Return "DecimalsPrice"
            Case VelratoNumberKind.Rate : Return "DecimalsRate"
            Case VelratoNumberKind.Percent : Return "DecimalsPercent"
            Case Else : Throw New ArgumentOutOfRangeException(NameOf(kind))
        End Select
    End Function

    ''' <summary>
    ''' Upper bound Validate enforces per kind. The largest value is 6, so a validated value always
    ''' fits the CByte conversion in TrySave.
    ''' </summary>
    Public Shared Function MaximumDigits(kind As VelratoNumberKind) As Integer
        Select Case kind
            Case VelratoNumberKind.Quantity, VelratoNumberKind.Amount : Return 3
            Case VelratoNumberKind.Cost, VelratoNumberKind.Price : Return 6
            Case VelratoNumberKind.Rate : Return 4
            Case VelratoNumberKind.Percent : Return 2
            Case Else : Throw New ArgumentOutOfRangeException(NameOf(kind))
        End Select
    End Function

    ''' <summary>
    ''' A null entry is allowed and means "no override"; only present values are range-checked, and
    ''' the first failure sets errorText. Example: 3 at the Percent position fails because its
    ''' maximum is 2.
    ''' </summary>
    Public Shared Function Validate(values As Integer?(), ByRef errorText As String) As Boolean
        errorText = String.Empty
        If values Is Nothing OrElse values.Length <> SettingCount Then
            errorText = "تعذر قراءة إعدادات الخانات العشرية. أعد فتح الإعدادات."
            Return False
        End If
        For i = 0 To SettingCount - 1
            Dim v = values(i)
            If v.HasValue AndAlso (v.Value < 0 OrElse v.Value > MaximumDigits(CType(i, VelratoNumberKind))) Then
                errorText = "عدد الخانات العشرية خارج الحد المسموح. راجع القيمة أو اتركها فارغة لاستعمال العرض الحالي."
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Array of SettingCount Nothing entries, because the VB bound SettingCount - 1 is the last
    ''' index.
    ''' </summary>
    Private Shared Function EmptyValues() As Integer?()
        Return New Integer?(SettingCount - 1) {}
    End Function

    ''' <summary>
    ''' Columns are listed in index order after IDNumber, so ReadSnapshot finds value i at reader
    ''' ordinal i + 1.
    ''' </summary>
    Private Shared Function SelectColumns() As String
        Dim columns As New List(Of String)()
        For i = 0 To SettingCount - 1
            columns.Add("[" & ColumnName(CType(i, VelratoNumberKind)) & "]")
        Next
        Return String.Join(",", columns)
    End Function

    Private Shared Function HasColumns(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        Dim names As New List(Of String)()
        For i = 0 To SettingCount - 1
            names.Add("N'" & ColumnName(CType(i, VelratoNumberKind)) & "'")
        Next
        ' Counts only nullable columns with type id 48 among the six names, so a partial or
        ' differently typed schema yields a count below six and False.
        Dim sql = "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblProgSetting') AND system_type_id=48 AND is_nullable=1 AND name IN(" & String.Join(",", names) & ")"
        Using command As New SqlCommand(sql, connection, transaction)
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = SettingCount
        End Using
    End Function

    ''' <summary>
    ''' When SchemaOnce is off, the schema is queried on every call. The check and the add are
    ''' separate locks, so two threads may both query; the second Add of the same marker leaves the
    ''' set unchanged.
    ''' </summary>
    Private Shared Function HasColumnsRemembered(connection As SqlConnection) As Boolean
        If Not VelratoStartupPerformanceSwitches.SchemaOnce Then Return HasColumns(connection, Nothing)
        Dim marker = connection.DataSource & "|" & connection.Database
        SyncLock ColumnsReadySync
            If ColumnsReady.Contains(marker) Then Return True
        End SyncLock
        If Not HasColumns(connection, Nothing) Then Return False
        SyncLock ColumnsReadySync
            ColumnsReady.Add(marker)
        End SyncLock
        Return True
    End Function


    ''' <summary>
    ''' An expectedID of 0 takes the first company row by IDNumber, and a positive one pins that
    ''' row. lockRow adds UPDLOCK,HOLDLOCK so the row stays locked until TrySave's transaction ends.
    ''' A missing row or out-of-range stored values give a snapshot that is not readable and has
    ''' RowID 0, which TrySave refuses.
    ''' </summary>
    Private Shared Function ReadSnapshot(connection As SqlConnection, transaction As SqlTransaction,
                                         capturedSource As String, expectedID As Long,
                                         lockRow As Boolean) As Snapshot
        Dim lockHint = If(lockRow, " WITH(UPDLOCK,HOLDLOCK)", String.Empty)
        Dim predicate = If(expectedID > 0, " AND IDNumber=@id", String.Empty)
        Using command As New SqlCommand("SELECT TOP(1) IDNumber," & SelectColumns() &
                                        " FROM dbo.TblProgSetting" & lockHint &
                                        " WHERE ISNULL(ProgGroupNo,0)=0" & predicate & " ORDER BY IDNumber",
                                        connection, transaction)
            If expectedID > 0 Then command.Parameters.Add("@id", SqlDbType.BigInt).Value = expectedID
            Using reader = command.ExecuteReader()
                If Not reader.Read() Then
                    Return New Snapshot(capturedSource, 0, EmptyValues(), True, False,
                                        "لم يُعثر على صف الإعدادات العامة للشركة. أعد فتح الإعدادات بعد التحقق من قاعدة البيانات.")
                End If
                Dim values = EmptyValues()
                For i = 0 To SettingCount - 1
                    ' A DBNull column leaves Nothing, meaning no override for that kind.
                    If Not reader.IsDBNull(i + 1) Then values(i) = Convert.ToInt32(reader.GetValue(i + 1), CultureInfo.InvariantCulture)
                Next
                Dim validationError As String = Nothing
                If Not Validate(values, validationError) Then
                    Return New Snapshot(capturedSource, 0, EmptyValues(), True, False, validationError)
                End If
                Return New Snapshot(capturedSource, Convert.ToInt64(reader.GetValue(0), CultureInfo.InvariantCulture), values, True, True, String.Empty)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Any exception inside is turned into a non-readable snapshot. The success path stores the
    ''' connection string normalized by SqlConnectionStringBuilder so BelongsTo compares like with
    ''' like.
    ''' </summary>
    Public Shared Function Capture(connectionString As String) As Snapshot
        Dim hasColumnsKnown = False
        Try
            If String.IsNullOrWhiteSpace(connectionString) Then Throw New ArgumentException("Source required")
            Dim capturedSource = New SqlConnectionStringBuilder(connectionString).ConnectionString
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                hasColumnsKnown = HasColumnsRemembered(connection)
                ' RequiresSchemaUpdate marks this case apart from connection or read failures,
                ' which land in the Catch.
                If Not hasColumnsKnown Then Return New Snapshot(capturedSource, 0, EmptyValues(), False, False,
                                                                "يلزم تحديث قاعدة الشركة لإتاحة إعدادات الخانات العشرية.",
                                                                requiresSchemaUpdate:=True)
                Return ReadSnapshot(connection, Nothing, capturedSource, 0, False)
            End Using
        Catch ex As Exception
            ' hasColumnsKnown reports whether the schema check had already passed before the
            ' failure.
            Return New Snapshot(connectionString, 0, EmptyValues(), hasColumnsKnown, False,
                                "تعذر قراءة إعدادات الخانات العشرية. يبقى العرض الحالي كما هو؛ أعد فتح الإعدادات بعد التحقق من الاتصال.")
        End Try
    End Function

    ''' <summary>
    ''' expected must come from a successful Capture. refreshed returns the verified state, or
    ''' expected itself when nothing changed.
    ''' </summary>
    Friend Shared Function TrySave(expected As Snapshot, requested As Integer?(),
                                   ByRef refreshed As Snapshot, ByRef errorText As String) As Boolean
        refreshed = Nothing
        errorText = String.Empty
        ' RowID <= 0 covers snapshots from a missing row or from invalid stored values.
        If expected Is Nothing OrElse Not expected.IsReadable OrElse Not expected.SchemaReady OrElse expected.RowID <= 0 Then
            errorText = "لم تُحمّل إعدادات الخانات العشرية بصورة مكتملة. أعد فتح الإعدادات قبل الحفظ."
            Return False
        End If
        If Not Validate(requested, errorText) Then Return False
        ' Cloning the array stops later caller edits from changing what is written or compared in
        ' verification.
        requested = CType(requested.Clone(), Integer?())

        Dim changed As New List(Of Integer)()
        For i = 0 To SettingCount - 1
            If Not Nullable.Equals(expected.GetOverride(CType(i, VelratoNumberKind)), requested(i)) Then changed.Add(i)
        Next
        ' No connection is opened and SettingsSaved is not raised.
        If changed.Count = 0 Then
            refreshed = expected
            Return True
        End If

        Try
            Using connection As New SqlConnection(expected.CapturedConnection)
                connection.Open()
                ' Returning or throwing inside this Using disposes the uncommitted transaction,
                ' which rolls it back.
                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    If Not HasColumns(connection, transaction) Then Throw New InvalidOperationException("Schema changed")
                    ' The re-read is pinned to expected.RowID and locked. If that row was deleted
                    ' or moved out of the company group, it is not readable and the save fails.
                    Dim current = ReadSnapshot(connection, transaction, expected.CapturedConnection, expected.RowID, True)
                    If Not current.IsReadable Then Throw New InvalidOperationException("Company row changed")
                    ' All six stored values must still equal the snapshot, not just the changed
                    ' ones. Example: another screen altered Rate while this save changes only
                    ' Price, so this save is rejected.
                    For i = 0 To SettingCount - 1
                        If Not Nullable.Equals(expected.GetOverride(CType(i, VelratoNumberKind)), current.GetOverride(CType(i, VelratoNumberKind))) Then
                            errorText = "تغيرت إعدادات الخانات العشرية من شاشة أخرى. أعد فتح الإعدادات لمراجعة القيم الحالية ثم احفظ."
                            Return False
                        End If
                    Next
                    Using command As New SqlCommand()
                        command.Connection = connection
                        command.Transaction = transaction
                        Dim assignments As New List(Of String)()
                        For Each i In changed
                            Dim parameter = "@v" & i.ToString(CultureInfo.InvariantCulture)
                            assignments.Add("[" & ColumnName(CType(i, VelratoNumberKind)) & "]=" & parameter)
                            ' Parameters are named @v plus the index, and Nothing is written as
                            ' DBNull.
                            command.Parameters.Add(parameter, SqlDbType.TinyInt).Value = If(requested(i).HasValue, CObj(CByte(requested(i).GetValueOrDefault())), DBNull.Value)
                        Next
                        ' The OUTPUT rows count how many rows the UPDATE touched. Anything other
                        ' than exactly one raises error 51000, which reaches the Catch as a
                        ' SqlException before commit.
                        command.CommandText = "DECLARE @written TABLE(IDNumber bigint NOT NULL); UPDATE dbo.TblProgSetting SET " &
                            String.Join(",", assignments) & " OUTPUT inserted.IDNumber INTO @written(IDNumber) WHERE IDNumber=@id AND ISNULL(ProgGroupNo,0)=0; " &
                            "IF (SELECT COUNT(*) FROM @written)<>1 THROW 51000,N'NUMBER_FORMAT_COMPANY_ROW_CHANGED',1;"
                        command.Parameters.Add("@id", SqlDbType.BigInt).Value = expected.RowID
                        command.ExecuteNonQuery()
                    End Using
                    ' The read-back runs inside the same transaction and is compared against every
                    ' requested value; any mismatch throws, so nothing is committed.
                    refreshed = ReadSnapshot(connection, transaction, expected.CapturedConnection, expected.RowID, False)
                    If Not refreshed.IsReadable Then Throw New InvalidOperationException("Verification failed")
                    For i = 0 To SettingCount - 1
                        If Not Nullable.Equals(requested(i), refreshed.GetOverride(CType(i, VelratoNumberKind))) Then Throw New InvalidOperationException("Verification failed")
                    Next
                    transaction.Commit()
                End Using
            End Using
        Catch ex As Exception
            ' Every failure after opening the connection reports the same generic message and
            ' clears refreshed.
            refreshed = Nothing
            errorText = "تعذر تأكيد حفظ إعدادات الخانات العشرية. أعد فتح الإعدادات للتحقق من القيم المحفوظة قبل إعادة الحفظ."
            Return False
        End Try
        ' Observers run after the commit. An exception from a handler is logged by type name only,
        ' so the save still returns True, though later handlers for that raise do not run.
        Try
            RaiseEvent SettingsSaved(refreshed)
        Catch ex As Exception
            Trace.TraceWarning("Number-format observer refresh: " & ex.GetType().Name)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Holds the source connection string, row id, per-kind digit overrides and the read status; no
    ''' member changes them after construction.
    ''' </summary>
    Public NotInheritable Class Snapshot
        Private ReadOnly _source As String
        Private ReadOnly _digits As Integer?()
        Private ReadOnly _rowID As Long
        Private ReadOnly _schemaReady As Boolean
        Private ReadOnly _readable As Boolean
        Private ReadOnly _errorText As String
        Private ReadOnly _requiresSchemaUpdate As Boolean

        Friend Sub New(source As String, rowID As Long, digits As Integer?(), schemaReady As Boolean,
                       readable As Boolean, errorText As String, Optional requiresSchemaUpdate As Boolean = False)
            ' The digits array is cloned so the caller's array cannot alter the snapshot; a
            ' Nothing array would throw here.
            _source = source : _rowID = rowID : _digits = CType(digits.Clone(), Integer?())
            _schemaReady = schemaReady : _readable = readable : _errorText = errorText
            _requiresSchemaUpdate = requiresSchemaUpdate
        End Sub

        Public ReadOnly Property SchemaReady As Boolean
            Get
                Return _schemaReady
            End Get
        End Property
        Public ReadOnly Property IsReadable As Boolean
            Get
                Return _readable
            End Get
        End Property

        Public ReadOnly Property RequiresSchemaUpdate As Boolean
            Get
                Return _requiresSchemaUpdate
            End Get
        End Property
        Public ReadOnly Property ErrorText As String
            Get
                Return _errorText
            End Get
        End Property
        ''' <summary>
        ''' Nothing means the kind has no override and callers keep their existing display.
        ''' </summary>
        Public Function GetOverride(kind As VelratoNumberKind) As Integer?
            Return _digits(KindIndex(kind))
        End Function
        Public Function CopyValues() As Integer?()
            Return CType(_digits.Clone(), Integer?())
        End Function
        ''' <summary>
        ''' Both strings are normalized by SqlConnectionStringBuilder and then compared ordinally. A
        ''' blank or unparsable string returns False instead of throwing.
        ''' </summary>
        Public Function BelongsTo(connectionString As String) As Boolean
            If String.IsNullOrWhiteSpace(connectionString) OrElse String.IsNullOrWhiteSpace(_source) Then Return False
            Try
                Return String.Equals(New SqlConnectionStringBuilder(_source).ConnectionString,
                                     New SqlConnectionStringBuilder(connectionString).ConnectionString,
                                     StringComparison.Ordinal)
            Catch ex As ArgumentException
                Return False
            End Try
        End Function
        Public Function SameSourceAs(other As Snapshot) As Boolean
            Return other IsNot Nothing AndAlso BelongsTo(other._source)
        End Function
        ''' <summary>
        ''' Example: an override of 2 gives "n2", and no override returns legacyFormat unchanged.
        ''' </summary>
        Public Function ResolveFormat(kind As VelratoNumberKind, legacyFormat As String) As String
            Dim digits = GetOverride(kind)
            Return If(digits.HasValue, "n" & digits.Value.ToString(CultureInfo.InvariantCulture), legacyFormat)
        End Function
        ''' <summary>
        ''' Returns False for no override, Nothing, DBNull or a non-numeric type such as a string
        ''' "12.5". Numbers use the current culture, for example 1234.5 with 2 digits gives
        ''' "1,234.50" under en-US.
        ''' </summary>
        Public Function TryFormatValue(kind As VelratoNumberKind, raw As Object, ByRef text As String) As Boolean
            text = Nothing
            Dim digits = GetOverride(kind)
            If Not digits.HasValue OrElse raw Is Nothing OrElse TypeOf raw Is DBNull Then Return False
            Select Case Type.GetTypeCode(raw.GetType())
                Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32,
                     TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                    text = DirectCast(raw, IFormattable).ToString("n" & digits.Value.ToString(CultureInfo.InvariantCulture), CultureInfo.CurrentCulture)
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' This is the normalized string except on Capture's Catch path, but those snapshots are
        ''' not readable and TrySave rejects them.
        ''' </summary>
        Friend ReadOnly Property CapturedConnection As String
            Get
                Return _source
            End Get
        End Property
        Friend ReadOnly Property RowID As Long
            Get
                Return _rowID
            End Get
        End Property
    End Class
End Class
