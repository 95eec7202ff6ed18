' Stores a DataTable of permission scope rows in a per-user file and reads it back, keyed by a
' seed key string. Save turns the column names, the assembly-qualified column types and every row
' value into a binary payload that starts with a format marker and the full seed key. It then
' encrypts the payload with Windows Data Protection for the current user plus fixed entropy, and
' replaces the target file through a temporary file. TryLoad reverses these steps, checks the
' marker and the stored seed key, and returns Nothing on any mismatch or exception. KindOf,
' WriteValue and ReadValue share a one-character code per column type, so both directions follow
' the same byte layout. Both entry points do nothing when the PermissionMemo switch is off.
Option Strict On
Option Explicit On

Imports System
Imports System.Data
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Durable local cache for the permission SCOPE seed table, so a fresh
''' desktop process can re-seed without reading the snapshot again. The
''' full seed key is stored with each entry and verified before serving;
''' any disk issue is simply a cache miss. Entries are protected for the
''' current Windows user via Data Protection.
''' </summary>
Friend NotInheritable Class VelratoPermissionScopeDiskCache
    ''' <summary>
    ''' The private constructor prevents instances, because every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The marker is written first and checked first, so changing it turns every existing file into
    ''' a cache miss.
    ''' </summary>
    Private Const FormatMarker As String = "VELRATO-SCOPE-1"
    ''' <summary>
    ''' Protect and Unprotect must use the same entropy bytes. Files written with different entropy
    ''' fail to decrypt, and TryLoad reports that as a miss.
    ''' </summary>
    Private Shared ReadOnly Entropy As Byte() =
        Encoding.UTF8.GetBytes("TelvaBex.PermissionScope.v1")
    ''' <summary>
    ''' When this holds a non-blank value, it replaces the default folder for both reading and
    ''' writing.
    ''' </summary>
    Friend Shared Property FolderOverrideForTests As String

    Private Shared Function Folder() As String
        If Not String.IsNullOrWhiteSpace(FolderOverrideForTests) Then
            Return FolderOverrideForTests
        End If
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                            "VelratoTechnology", "TelvaBex", "PermissionCache")
    End Function

    Private Shared Function FileFor(ByVal seedKey As String) As String
        ' The file is named after the part of the seed key before the first
        ' "|" (opaque hash, no raw identity on disk), but EVERY entry
        ' re-verifies the full key before serving.
        Dim identity As String = seedKey
        ' The "|" must appear after at least one character to split the key. A key with no "|", or
        ' one that starts with "|", is hashed whole. For example, "abc|x" hashes only "abc".
        Dim cut As Integer = seedKey.IndexOf("|"c)
        If cut > 0 Then identity = seedKey.Substring(0, cut)
        ' The hex form of the SHA-256 hash has 64 characters, and only the first 32 form the file
        ' name. Seed keys that share the same text before "|" therefore share one file, and the
        ' latest Save replaces the earlier entry. TryLoad's full-key check turns that clash into a
        ' miss.
        Using sha As SHA256 = SHA256.Create()
            Dim name As String = BitConverter.ToString(
                sha.ComputeHash(Encoding.UTF8.GetBytes(identity))).Replace("-", String.Empty).Substring(0, 32)
            Return Path.Combine(Folder(), name & ".bin")
        End Using
    End Function

    ''' <summary>Serve the persisted scope table, or Nothing on ANY doubt
    ''' (missing, foreign identity, decrypt/parse failure, unmapped type).</summary>
    Friend Shared Function TryLoad(ByVal seedKey As String) As DataTable
        ' FileFor needs a non-null key, so the empty check must come first; Save guards the same
        ' way.
        If String.IsNullOrEmpty(seedKey) OrElse Not VelratoStartupPerformanceSwitches.PermissionMemo Then Return Nothing
        Try
            Dim filePath = FileFor(seedKey)
            If Not File.Exists(filePath) Then Return Nothing
            ' Unprotect throws for a file written by another Windows user or altered on disk, and
            ' the Catch turns that into a miss.
            Dim plain = ProtectedData.Unprotect(File.ReadAllBytes(filePath), Entropy, DataProtectionScope.CurrentUser)
            Using ms As New MemoryStream(plain), reader As New BinaryReader(ms, Encoding.UTF8)
                If reader.ReadString() <> FormatMarker OrElse reader.ReadString() <> seedKey Then Return Nothing
                ' The table name is fixed here; it is not read from the file.
                Dim table As New DataTable("TblSecurityDataScope")
                Dim columnCount = reader.ReadInt32()
                ' A column count of 0 gives an empty array, while a corrupt negative count throws
                ' and ends as a miss.
                Dim kinds = New Char(columnCount - 1) {}
                For i = 0 To columnCount - 1
                    Dim columnName = reader.ReadString()
                    ' Reads back the assembly-qualified name written by Save. A type that cannot
                    ' be resolved gives Nothing and the whole entry is refused.
                    Dim columnType = Type.GetType(reader.ReadString(), throwOnError:=False)
                    If columnType Is Nothing Then Return Nothing
                    kinds(i) = KindOf(columnType)
                    If kinds(i) = "?"c Then Return Nothing
                    table.Columns.Add(columnName, columnType)
                Next
                Dim rowCount = reader.ReadInt32()
                ' Row notifications and constraints stay off while rows are added, and EndLoadData
                ' turns them back on.
                table.BeginLoadData()
                For r = 0 To rowCount - 1
                    Dim values = New Object(columnCount - 1) {}
                    For c = 0 To columnCount - 1
                        values(c) = ReadValue(reader, kinds(c))
                    Next
                    table.Rows.Add(values)
                Next
                table.EndLoadData()
                ' Marks every row Unchanged, so the table looks freshly loaded and not newly
                ' added.
                table.AcceptChanges()
                Return table
            End Using
        Catch ' A damaged, tampered or foreign file is simply a cache miss.
            Return Nothing
        End Try
    End Function

    Friend Shared Sub Save(ByVal seedKey As String, ByVal table As DataTable)
        ' Saving is skipped whenever SilaReferenceMode.Active is set, whatever the other arguments
        ' are.
        If SilaReferenceMode.Active OrElse String.IsNullOrEmpty(seedKey) OrElse
           table Is Nothing OrElse Not VelratoStartupPerformanceSwitches.PermissionMemo Then Return
        Try
            ' Every column type is checked before any bytes are written, so an unmapped type
            ' leaves any existing file untouched.
            Dim kinds = New Char(table.Columns.Count - 1) {}
            For c = 0 To table.Columns.Count - 1
                kinds(c) = KindOf(table.Columns(c).DataType)
                If kinds(c) = "?"c Then Return ' an unmapped type is simply never cached
            Next
            Dim payload As Byte()
            Using ms As New MemoryStream(), writer As New BinaryWriter(ms, Encoding.UTF8)
                writer.Write(FormatMarker)
                writer.Write(seedKey)
                writer.Write(table.Columns.Count)
                For Each column As DataColumn In table.Columns
                    writer.Write(column.ColumnName)
                    writer.Write(column.DataType.AssemblyQualifiedName)
                Next
                writer.Write(table.Rows.Count)
                For Each row As DataRow In table.Rows
                    For c = 0 To table.Columns.Count - 1
                        WriteValue(writer, kinds(c), row(c))
                    Next
                Next
                ' Flush before ToArray, so that buffered bytes end up in the payload.
                writer.Flush()
                payload = ms.ToArray()
            End Using
            Dim protectedBytes = ProtectedData.Protect(payload, Entropy, DataProtectionScope.CurrentUser)
            Dim filePath = FileFor(seedKey)
            Directory.CreateDirectory(Path.GetDirectoryName(filePath))
            ' The temporary file sits next to the target with a unique name, so concurrent saves
            ' do not write into the same temporary file.
            Dim temp = filePath & "." & Guid.NewGuid().ToString("N") & ".tmp"
            Try
                ' The full payload is written to the temporary file first, so a failed write never
                ' leaves a partial file at the target path. The old file is deleted first because
                ' File.Move refuses an existing destination.
                File.WriteAllBytes(temp, protectedBytes)
                If File.Exists(filePath) Then File.Delete(filePath)
                File.Move(temp, filePath)
            Catch
                ' Removes the leftover temporary file; if this Delete itself throws, the outer
                ' Catch absorbs it.
                File.Delete(temp)
            End Try
        Catch ' a cache that cannot be written is simply a cache that is not used
        End Try
    End Sub

    ''' <summary>
    ''' Matching is by exact Type identity. Any type not listed here, such as Single or byte arrays,
    ''' gets "?", which blocks both saving and loading for that table.
    ''' </summary>
    Private Shared Function KindOf(ByVal columnType As Type) As Char
        If columnType Is GetType(String) Then Return "s"c
        If columnType Is GetType(Integer) Then Return "i"c
        If columnType Is GetType(Long) Then Return "l"c
        If columnType Is GetType(Short) Then Return "h"c
        If columnType Is GetType(Byte) Then Return "b"c
        If columnType Is GetType(Boolean) Then Return "o"c
        If columnType Is GetType(Decimal) Then Return "d"c
        If columnType Is GetType(Date) Then Return "t"c
        If columnType Is GetType(Guid) Then Return "g"c
        If columnType Is GetType(Double) Then Return "f"c
        Return "?"c
    End Function

    Private Shared Sub WriteValue(ByVal writer As BinaryWriter, ByVal kind As Char, ByVal value As Object)
        ' Each value starts with a presence flag. False marks Nothing or DBNull, and ReadValue
        ' then returns DBNull.Value.
        If value Is Nothing OrElse TypeOf value Is DBNull Then
            writer.Write(False)
            Return
        End If
        writer.Write(True)
        Select Case kind
            Case "s"c : writer.Write(CStr(value))
            Case "i"c : writer.Write(CInt(value))
            Case "l"c : writer.Write(CLng(value))
            Case "h"c : writer.Write(CShort(value))
            Case "b"c : writer.Write(CByte(value))
            Case "o"c : writer.Write(CBool(value))
            Case "d"c : writer.Write(CDec(value))
            ' ToBinary keeps the DateTimeKind, and DateTime.FromBinary restores it.
            Case "t"c : writer.Write(CDate(value).ToBinary())
            ' A Guid is written as exactly 16 bytes, which matches ReadBytes(16) in ReadValue.
            Case "g"c : writer.Write(CType(value, Guid).ToByteArray())
            Case "f"c : writer.Write(CDbl(value))
        End Select
    End Sub

    Private Shared Function ReadValue(ByVal reader As BinaryReader, ByVal kind As Char) As Object
        ' The presence flag must be read before the value, matching the order used by WriteValue.
        If Not reader.ReadBoolean() Then Return DBNull.Value
        Select Case kind
            Case "s"c : Return reader.ReadString()
            Case "i"c : Return reader.ReadInt32()
            Case "l"c : Return reader.ReadInt64()
            Case "h"c : Return reader.ReadInt16()
            Case "b"c : Return reader.ReadByte()
            Case "o"c : Return reader.ReadBoolean()
            Case "d"c : Return reader.ReadDecimal()
            Case "t"c : Return DateTime.FromBinary(reader.ReadInt64())
            Case "g"c : Return New Guid(reader.ReadBytes(16))
            Case "f"c : Return reader.ReadDouble()
            Case Else : Return DBNull.Value ' TryLoad rejects unmapped kinds before reading rows.
        End Select
    End Function
End Class
