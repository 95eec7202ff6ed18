' Decides which clinical specialty modules a clinic uses and stores that choice in
' dbo.TblMedicalSpecialtyModule. LoadSelection reads the clinic and checks the mapping table's
' columns. It then returns either the saved enabled keys or keys suggested from the department and
' type names, and uses GeneralMedicine whenever nothing usable is found. It also returns a SHA-256
' revision of the assignment rows, which SaveMappings must get back; SaveMappings recomputes it
' under locks in a serializable transaction before rewriting any rows. NormalizeModuleKey serves
' both paths, so stored, alias and caller-supplied keys reduce to the same canonical keys.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Result of LoadSelection; its defaults already describe the unlinked general-model state, so
''' every early return carries a usable GeneralMedicine list and only changes Message.
''' </summary>
Public NotInheritable Class MedicalSpecialtySelection
    Public Property ModuleKeys As New List(Of String) From {"GeneralMedicine"}
    ''' <summary>
    ''' True when any non-deleted assignment row exists for the clinic, even if every one of them is
    ''' disabled.
    ''' </summary>
    Public Property IsLinked As Boolean
    ''' <summary>
    ''' Set only after the clinic row is found and the mapping table has every required column.
    ''' </summary>
    Public Property CanPersist As Boolean
    Public Property Message As String = "غير مربوط: يُستعمل النموذج العام (الباطنة العامة)."
    Public Property EiadaName As String = String.Empty
    Public Property EiadaTypeNo As Long
    ''' <summary>
    ''' Fingerprint of the assignment rows as read; left empty by any return before the schema
    ''' check, and meant to be passed unchanged to SaveMappings as expectedRevision.
    ''' </summary>
    Public Property Revision As String = String.Empty
End Class

Public NotInheritable Class MedicalSpecialtySettingsService
    Private Sub New()
    End Sub
    Public Shared Function CanSaveMappings() As Boolean
        Return HasPermission("BarHospitalEiada")
    End Function
    Public Shared Function CanConfigureLaboratory() As Boolean
        Return CanSaveMappings() OrElse HasPermission("BarHospitalLabDevice")
    End Function
    ''' <summary>
    ''' Any exception, a missing connection, or a flag that VelratoModuleAccessService does not make
    ''' available gives False. When MedicalClinicalSql.UserNo() is 0, every available flag is
    ''' granted; otherwise the flag must be a non-null, nonzero column on UserDr.
    ''' </summary>
    Private Shared Function HasPermission(flag As String) As Boolean
        Try
            If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing OrElse Not VelratoModuleAccessService.PermissionAvailable(flag) Then Return False
            If MedicalClinicalSql.UserNo() = 0 Then Return True
            Return UserDr IsNot Nothing AndAlso UserDr.Table.Columns.Contains(flag) AndAlso Not UserDr.IsNull(flag) AndAlso Convert.ToDecimal(UserDr(flag), Globalization.CultureInfo.InvariantCulture) <> 0D
        Catch
            Return False
        End Try
    End Function
    Public Shared Function LoadModules(cs As String, eiadaNo As Long, eiadaTypeNo As Long, eiadaName As String) As IEnumerable(Of String)
        Return LoadSelection(cs, eiadaNo, eiadaTypeNo, eiadaName).ModuleKeys
    End Function
    ''' <summary>
    ''' Canonical keys match case-insensitively after trimming and come back in their canonical
    ''' spelling; otherwise alias names map to a canonical key, e.g. " PregnancyFollowUp "
    ''' upper-cases to PREGNANCYFOLLOWUP and returns "GynecologyObstetrics". Null, blank or unknown
    ''' input returns an empty string, which callers treat as unrecognized.
    ''' </summary>
    Public Shared Function NormalizeModuleKey(key As String) As String
        If String.IsNullOrWhiteSpace(key) Then Return String.Empty
        For Each k In ClinicalSpecialtyFields.ModuleKeys
            If String.Equals(key.Trim(), k, StringComparison.OrdinalIgnoreCase) Then Return k
        Next
        Select Case key.Trim().ToUpperInvariant()
            Case "EYEEXAMINATION", "VISIONPRESCRIPTION", "OPHTHALMOLOGY" : Return "Eye"
            Case "DENTALODONTOGRAM", "PERIODONTALCHART" : Return "Dental"
            Case "MUSCULOSKELETALBODYMAP", "ORTHOPEDICS" : Return "Orthopedic"
            Case "GYNECOLOGY", "PREGNANCYFLOWSHEET", "PREGNANCYFOLLOWUP" : Return "GynecologyObstetrics"
            Case "AUDIOGRAM" : Return "Ent"
            Case "PEDIATRICGROWTHCHART" : Return "Pediatrics"
            Case "DERMATOLOGYBODYMAP", "WOUNDCHART" : Return "Dermatology"
            Case "DAILYENCOUNTER", "SOAP" : Return "GeneralMedicine"
            Case Else : Return String.Empty
        End Select
    End Function
    ''' <summary>
    ''' Checks run in this order: clinic number, connection string, clinic row, mapping schema, then
    ''' saved assignments.
    ''' </summary>
    Public Shared Function LoadSelection(cs As String, eiadaNo As Long, eiadaTypeNo As Long, eiadaName As String) As MedicalSpecialtySelection
        Dim s As New MedicalSpecialtySelection()
        If eiadaNo <= 0 Then
            s.Message = "غير مربوط: لم يُحدد قسم؛ يُستعمل النموذج العام."
            Return s
        End If
        If String.IsNullOrWhiteSpace(cs) Then
            s.Message = "غير متاح: لا اتصال بقاعدة البيانات؛ يُستعمل النموذج العام."
            Return s
        End If
        Using c = OpenConnection(cs)
            Dim liveTypeName As String = String.Empty
            ' The LEFT JOIN keeps a clinic whose type is missing or deleted loadable, with an
            ' empty type name for the later suggestion step.
            Using t As New SqlCommand("SELECT e.EiadaName,e.EiadaTypeNo,t.EiadaTypeName FROM dbo.TblEiada e LEFT JOIN dbo.TblEiadaType t ON t.EiadaTypeNo=e.EiadaTypeNo AND ISNULL(t.Del,0)<>1 WHERE e.EiadaNo=@clinic AND ISNULL(e.Del,0)<>1", c)
                t.CommandTimeout = 15 : t.Parameters.Add("@clinic", SqlDbType.BigInt).Value = eiadaNo
                Using r = t.ExecuteReader()
                    If Not r.Read() Then
                        s.Message = "غير مربوط: القسم غير موجود أو محذوف؛ يُستعمل النموذج العام."
                        Return s
                    End If
                    s.EiadaName = If(r.IsDBNull(0), String.Empty, r.GetString(0))
                    s.EiadaTypeNo = If(r.IsDBNull(1), 0L, Convert.ToInt64(r(1), Globalization.CultureInfo.InvariantCulture))
                    liveTypeName = If(r.IsDBNull(2), String.Empty, r.GetString(2))
                End Using
            End Using
            ' The schema check comes before CanPersist is set, so a missing column leaves the
            ' selection unsaveable; in this single-line If both the message and the Return are
            ' conditional.
            Dim missing = MissingColumns(c, Nothing)
            If missing <> String.Empty Then s.Message = "غير متاح: جدول الربط " + missing + " غير جاهز؛ يُستعمل النموذج العام." : Return s
            s.CanPersist = True
            Using rows = ReadAssignments(c, Nothing, eiadaNo, False)
                s.Revision = Fingerprint(rows)
                ' Disabled rows still count as a saved link, so a clinic whose modules were all
                ' disabled stays linked and gets GeneralMedicine below instead of name-based
                ' suggestions.
                s.IsLinked = rows.Rows.Count > 0
                If s.IsLinked Then
                    s.ModuleKeys.Clear()
                    Dim unknown As New List(Of String)()
                    For Each r As DataRow In rows.Rows
                        ' Rows arrive in SortOrder, so the first enabled occurrence fixes each
                        ' key's position and later duplicates after normalization are dropped;
                        ' unrecognized stored keys are reported in the message rather than failing
                        ' the load.
                        If r.IsNull("IsEnabled") OrElse Convert.ToInt32(r("IsEnabled"), Globalization.CultureInfo.InvariantCulture) <> 1 Then Continue For
                        Dim stored = Convert.ToString(r("ModuleKey"), Globalization.CultureInfo.InvariantCulture)
                        Dim k = NormalizeModuleKey(stored)
                        If k = String.Empty Then
                            unknown.Add(stored)
                        ElseIf Not s.ModuleKeys.Contains(k) Then
                            s.ModuleKeys.Add(k)
                        End If
                    Next
                    If s.ModuleKeys.Count = 0 Then s.ModuleKeys.Add("GeneralMedicine")
                    s.Message = "القسم مربوط بنماذجه المحفوظة."
                    If unknown.Count > 0 Then s.Message += " Unrecognized keys: " + String.Join(", ", unknown) + "."
                    Return s
                End If
            End Using
            ' With no saved rows, keys are suggested from the department and type names, and
            ' CanPersist stays True so the suggestion can be saved as the first mapping.
            s.ModuleKeys = New List(Of String)(ClinicalSpecialtyFields.GetModuleKeysForDepartment(s.EiadaName, liveTypeName))
            s.Message = "غير مربوط: نماذج مقترحة من اسم القسم، ولم يُحفظ ربط بعد."
            If s.ModuleKeys.Count = 1 AndAlso s.ModuleKeys(0) = "GeneralMedicine" Then s.Message = "غير مربوط: يُستعمل النموذج العام، ولم يُحفظ ربط بعد."
        End Using
        Return s
    End Function
    ''' <summary>
    ''' Rejects callers without BarHospitalEiada or passing a user number other than the current
    ''' one, then normalizes the keys, throwing on any unknown key and keeping the first occurrence
    ''' of duplicates in input order.
    ''' </summary>
    Public Shared Sub SaveMappings(cs As String, eiadaNo As Long, moduleKeys As IEnumerable(Of String), expectedRevision As String, userNo As Long)
        If Not CanSaveMappings() OrElse userNo <> MedicalClinicalSql.UserNo() Then Throw New UnauthorizedAccessException("BarHospitalEiada permission is required to save mappings.")
        If eiadaNo <= 0 OrElse userNo < 0 Then Throw New ArgumentOutOfRangeException("Clinic/user ID is invalid.")
        If moduleKeys Is Nothing Then Throw New ArgumentNullException(NameOf(moduleKeys))
        Dim selected As New List(Of String)(), normalized As String
        For Each k In moduleKeys
            normalized = NormalizeModuleKey(k)
            If normalized = String.Empty Then Throw New ArgumentException("Unknown module key: " + If(k, String.Empty))
            If Not selected.Contains(normalized) Then selected.Add(normalized)
        Next
        If selected.Count = 0 Then Throw New ArgumentException("Select at least one module, including General medicine when appropriate.")
        ' Serializable isolation plus UPDLOCK,HOLDLOCK on the clinic row and its assignment rows
        ' stop a concurrent save from changing them between the revision check and the writes; if
        ' anything throws before Commit, disposing the transaction rolls it back.
        Using c = OpenConnection(cs), tr = c.BeginTransaction(IsolationLevel.Serializable)
            Dim missing = MissingColumns(c, tr)
            If missing <> String.Empty Then Throw New NotSupportedException("Mapping schema unavailable: " + missing)
            Dim liveType As Object
            Using k As New SqlCommand("SELECT EiadaTypeNo FROM dbo.TblEiada WITH (UPDLOCK,HOLDLOCK) WHERE EiadaNo=@clinic AND ISNULL(Del,0)<>1", c, tr)
                k.CommandTimeout = 15 : k.Parameters.Add("@clinic", SqlDbType.BigInt).Value = eiadaNo
                liveType = k.ExecuteScalar()
                If liveType Is Nothing OrElse Convert.IsDBNull(liveType) Then Throw New InvalidOperationException("Clinic is missing, deleted or has no type.")
            End Using
            ' The stored EiadaTypeNo comes from the clinic's current row, not from the caller.
            Dim typeNo As Long = Convert.ToInt64(liveType, Globalization.CultureInfo.InvariantCulture)
            Using rows = ReadAssignments(c, tr, eiadaNo, True)
                ' The locked rows must hash to the revision the caller loaded. Any insert, delete,
                ' enable change or new edit stamp since then makes the hashes differ and raises
                ' DBConcurrencyException.
                If Fingerprint(rows) <> expectedRevision Then Throw New DBConcurrencyException("Assignments changed. Reload before saving.")
            End Using
            ' Every existing key is first disabled, so keys left out of the selection stay stored
            ' but disabled; the loop below re-enables only the chosen ones.
            Using d As New SqlCommand("UPDATE dbo.TblMedicalSpecialtyModule SET IsEnabled=0,EditUser=@user,EditDate=CONVERT(date,SYSDATETIME()),EditTime=CONVERT(time(7),SYSDATETIME()) WHERE EiadaNo=@clinic AND ISNULL(Del,0)<>1", c, tr)
                d.CommandTimeout = 15 : d.Parameters.Add("@clinic", SqlDbType.BigInt).Value = eiadaNo : d.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo : d.ExecuteNonQuery()
            End Using
            ' Sort orders step by 10 in selection order, so three distinct normalized keys get 10,
            ' 20 and 30.
            Dim sort = 0
            For Each k In selected
                sort += 10
                ' This is an update-then-insert: it reuses the clinic's non-deleted row for this
                ' key when one exists and stamps it as edited; otherwise it inserts a new enabled
                ' row with save stamps.
                Using i As New SqlCommand("UPDATE dbo.TblMedicalSpecialtyModule SET EiadaTypeNo=@type,ModuleCaption=@caption,IsEnabled=1,SortOrder=@sort,EditUser=@user,EditDate=CONVERT(date,SYSDATETIME()),EditTime=CONVERT(time(7),SYSDATETIME()) WHERE EiadaNo=@clinic AND ModuleKey=@key AND ISNULL(Del,0)<>1; IF @@ROWCOUNT=0 INSERT dbo.TblMedicalSpecialtyModule(EiadaNo,EiadaTypeNo,ModuleKey,ModuleCaption,IsEnabled,SortOrder,SaveUser,SaveDate,SaveTime,Del) VALUES(@clinic,@type,@key,@caption,1,@sort,@user,CONVERT(date,SYSDATETIME()),CONVERT(time(7),SYSDATETIME()),0)", c, tr)
                    i.CommandTimeout = 15 : i.Parameters.Add("@clinic", SqlDbType.BigInt).Value = eiadaNo : i.Parameters.Add("@type", SqlDbType.BigInt).Value = typeNo : i.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo : i.Parameters.Add("@key", SqlDbType.NVarChar, 100).Value = k : i.Parameters.Add("@caption", SqlDbType.NVarChar, 200).Value = ClinicalSpecialtyFields.ModuleCaption(k) : i.Parameters.Add("@sort", SqlDbType.BigInt).Value = sort : i.ExecuteNonQuery()
                End Using
            Next
            tr.Commit()
        End Using
    End Sub
    ''' <summary>
    ''' Caps the connect timeout at 15 seconds and also replaces 0, which would wait without limit;
    ''' a connection that fails to open is disposed before the exception is rethrown.
    ''' </summary>
    Private Shared Function OpenConnection(cs As String) As SqlConnection
        If String.IsNullOrWhiteSpace(cs) Then Throw New InvalidOperationException("Database connection is unavailable.")
        Dim b As New SqlConnectionStringBuilder(cs)
        If b.ConnectTimeout = 0 OrElse b.ConnectTimeout > 15 Then b.ConnectTimeout = 15
        Dim c As New SqlConnection(b.ConnectionString)
        Try : c.Open() : Return c : Catch : c.Dispose() : Throw : End Try
    End Function
    ''' <summary>
    ''' Returns a message naming the first required column missing from the mapping table, or an
    ''' empty string. If the table does not exist or is not visible, OBJECT_ID yields NULL, no names
    ''' come back, and IDNumber is reported. The open transaction must be passed so the command can
    ''' run on that connection.
    ''' </summary>
    Private Shared Function MissingColumns(connection As SqlConnection, transaction As SqlTransaction) As String
        Dim required = {"IDNumber", "EiadaNo", "EiadaTypeNo", "ModuleKey", "ModuleCaption", "IsEnabled", "SortOrder", "Del", "SaveUser", "SaveDate", "SaveTime", "EditUser", "EditDate", "EditTime"}
        Dim columns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Using c As New SqlCommand("SELECT name FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblMedicalSpecialtyModule',N'U')", connection, transaction)
            c.CommandTimeout = 15
            Using r = c.ExecuteReader()
                While r.Read() : columns.Add(r.GetString(0)) : End While
            End Using
        End Using
        For Each c In required
            If Not columns.Contains(c) Then Return "TblMedicalSpecialtyModule." + c + " missing or inaccessible"
        Next
        Return String.Empty
    End Function
    Private Shared Function ReadAssignments(connection As SqlConnection, transaction As SqlTransaction, eiadaNo As Long, locked As Boolean) As DataTable
        ' TOP (1001) reads one row past the limit, so an excess over 1000 is detected without
        ' loading an unbounded set. The ORDER BY keeps row order stable for Fingerprint, and
        ' locked adds UPDLOCK,HOLDLOCK for the save path.
        Dim sql = "SELECT TOP (1001) IDNumber,ModuleKey,ModuleCaption,IsEnabled,SortOrder,EditUser,EditDate,EditTime FROM dbo.TblMedicalSpecialtyModule " + If(locked, "WITH (UPDLOCK,HOLDLOCK) ", "") + "WHERE EiadaNo=@clinic AND ISNULL(Del,0)<>1 ORDER BY SortOrder,IDNumber"
        Using c As New SqlCommand(sql, connection, transaction)
            c.CommandTimeout = 15 : c.Parameters.Add("@clinic", SqlDbType.BigInt).Value = eiadaNo
            Dim result As New DataTable("Assignments")
            Using a As New SqlDataAdapter(c) : a.Fill(result) : End Using
            If result.Rows.Count > 1000 Then result.Dispose() : Throw New InvalidOperationException("Too many department assignments; review duplicate mappings before continuing.")
            Return result
        End Using
    End Function
    ''' <summary>
    ''' Each value is written as a DBNull flag followed by its length-prefixed invariant string, so
    ''' NULL differs from an empty string and adjacent values cannot run together. The edit stamps
    ''' are among the columns, so a save that rewrites identical keys still changes the Base64
    ''' SHA-256 result.
    ''' </summary>
    Private Shared Function Fingerprint(rows As DataTable) As String
        Using s As New MemoryStream(), w As New BinaryWriter(s, Encoding.UTF8, True)
            For Each r As DataRow In rows.Rows
                For Each v In r.ItemArray : w.Write(Convert.IsDBNull(v)) : w.Write(Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)) : Next
            Next
            Using h = SHA256.Create() : Return Convert.ToBase64String(h.ComputeHash(s.ToArray())) : End Using
        End Using
    End Function
End Class
