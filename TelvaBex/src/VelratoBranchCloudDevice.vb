' Keeps each cloud company's device enrollment record in one file under the profile store root, as
' JSON from DataContractJsonSerializer sealed with DPAPI at machine scope. Every public call takes
' one shared lock, reads the whole list and matches companies by trimmed database name, ignoring
' case. Writers rewrite the whole list through a temporary file. TryLoad hands back a copy of the
' stored row. An unreadable file makes TryLoad return Nothing and IsCloudCompany return True, and
' it throws out of Save. It makes Remove and NoteRotated return without writing.
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Json
Imports System.Security.Cryptography
Imports System.Text

''' <summary>The local enrollment grant for a cloud branch: one device record per
''' cloud company, kept in a file encrypted to the local machine.</summary>
<DataContract()>
Public NotInheritable Class VelratoBranchCloudDeviceData
    ''' <summary>
    ''' Lookup key for every operation. It is compared trimmed and ignoring case, and Save stores it
    ''' trimmed, so " Acme" and "acme" are the same company.
    ''' </summary>
    <DataMember> Public Property CompanyDatabase As String = String.Empty
    <DataMember> Public Property CompanyId As Guid
    <DataMember> Public Property BranchID As Integer
    <DataMember> Public Property ServiceUrl As String = String.Empty
    <DataMember> Public Property DeviceId As Guid
    <DataMember> Public Property Token As String = String.Empty
    <DataMember> Public Property RegisteredTicks As Long
    <DataMember> Public Property RotatedTicks As Long

    ''' <summary>
    ''' Member-wise copy. Every member is a string, Guid or number, so the copy shares no mutable
    ''' state with the source.
    ''' </summary>
    Public Function Copy() As VelratoBranchCloudDeviceData
        Return New VelratoBranchCloudDeviceData With {
            .CompanyDatabase = CompanyDatabase,
            .CompanyId = CompanyId,
            .BranchID = BranchID,
            .ServiceUrl = ServiceUrl,
            .DeviceId = DeviceId,
            .Token = Token,
            .RegisteredTicks = RegisteredTicks,
            .RotatedTicks = RotatedTicks}
    End Function
End Class

<DataContract()>
Friend NotInheritable Class VelratoBranchCloudDeviceFile
    ''' <summary>
    ''' Written as 1 on every save; ReadFile never reads it back.
    ''' </summary>
    <DataMember> Public Property Version As Integer = 1
    ''' <summary>
    ''' When reading, the serializer does not run this initializer, so a file without Items yields
    ''' Nothing, which ReadFile turns into an empty list.
    ''' </summary>
    <DataMember> Public Property Items As New List(Of VelratoBranchCloudDeviceData)
End Class

Public NotInheritable Class VelratoBranchCloudDevice
    Public Const FileName As String = "branch-cloud-device.dat"
    ''' <summary>
    ''' Extra entropy for ProtectedData. Unprotect succeeds only with the same bytes, so changing
    ''' this string makes existing files unreadable.
    ''' </summary>
    Private Shared ReadOnly Entropy As Byte() = Encoding.UTF8.GetBytes("VelratoBranch|cloud-device|v1")
    ''' <summary>
    ''' Serializes the read-modify-write cycles of callers within this process; other processes are
    ''' not covered by it.
    ''' </summary>
    Private Shared ReadOnly Gate As New Object

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property FilePath As String
        Get
            Return IO.Path.Combine(VelratoBranchProfileStore.Root, FileName)
        End Get
    End Property

    ''' <summary>Reads this machine's grant for a cloud company. Null when the
    ''' company is not a cloud branch on this machine, or when the file is
    ''' unreadable.</summary>
    Public Shared Function TryLoad(companyDatabase As String) As VelratoBranchCloudDeviceData
        ' A blank name never matches, because ReadFile drops rows with a blank CompanyDatabase.
        If String.IsNullOrWhiteSpace(companyDatabase) Then Return Nothing
        SyncLock Gate
            Try
                If Not IO.File.Exists(FilePath) Then Return Nothing
                For Each row In ReadFile()
                    If String.Equals(row.CompanyDatabase, companyDatabase.Trim(), StringComparison.OrdinalIgnoreCase) Then
                        Return row.Copy()
                    End If
                Next
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                Trace.WriteLine("Branch cloud device unreadable: " & ex.GetType().Name)
            End Try
            Return Nothing
        End SyncLock
    End Function

    ''' <summary>True when this company is on this machine's device file. An
    ''' unreadable file counts as a cloud company.</summary>
    Public Shared Function IsCloudCompany(companyDatabase As String) As Boolean
        If String.IsNullOrWhiteSpace(companyDatabase) Then Return False
        SyncLock Gate
            Try
                If Not IO.File.Exists(FilePath) Then Return False
                For Each row In ReadFile()
                    If String.Equals(row.CompanyDatabase, companyDatabase.Trim(), StringComparison.OrdinalIgnoreCase) Then Return True
                Next
                Return False
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                ' An existing but unreadable file answers True, the opposite of TryLoad, which
                ' returns Nothing in that case.
                Return True
            End Try
        End SyncLock
    End Function

    ''' <summary>Inserts or replaces this company's grant in the device file; other
    ''' companies' grants are preserved.</summary>
    Public Shared Sub Save(data As VelratoBranchCloudDeviceData)
        If data Is Nothing Then Throw New ArgumentNullException(NameOf(data))
        If String.IsNullOrWhiteSpace(data.CompanyDatabase) OrElse String.IsNullOrWhiteSpace(data.Token) OrElse String.IsNullOrWhiteSpace(data.ServiceUrl) Then
            Throw New ArgumentException("device")
        End If
        SyncLock Gate
            ' A missing file reads as an empty list here; an unreadable file throws, so this write
            ' never drops other companies' grants.
            Dim rows = If(IO.File.Exists(FilePath), ReadFile(), New List(Of VelratoBranchCloudDeviceData))
            ' Removes every existing row for the company, duplicates included, before adding the
            ' new one. After a save the company has exactly one row.
            rows.RemoveAll(Function(r) String.Equals(r.CompanyDatabase, data.CompanyDatabase.Trim(), StringComparison.OrdinalIgnoreCase))
            Dim row = data.Copy()
            ' Stored trimmed so later trimmed lookups match it exactly, apart from case.
            row.CompanyDatabase = row.CompanyDatabase.Trim()
            rows.Add(row)
            WriteFile(rows)
        End SyncLock
    End Sub

    ''' <summary>Forgets this company's grant; the last grant removes the file.</summary>
    Public Shared Sub Remove(companyDatabase As String)
        If String.IsNullOrWhiteSpace(companyDatabase) Then Return
        SyncLock Gate
            If Not IO.File.Exists(FilePath) Then Return
            ' An unreadable file comes back empty, so the RemoveAll below finds nothing and the
            ' method returns without touching the file.
            Dim rows = ReadFileForWrite()
            If rows.RemoveAll(Function(r) String.Equals(r.CompanyDatabase, companyDatabase.Trim(), StringComparison.OrdinalIgnoreCase)) = 0 Then Return
            If rows.Count = 0 Then
                ' Deleting rather than writing an empty list makes later IsCloudCompany calls
                ' return False through the missing-file check.
                IO.File.Delete(FilePath)
            Else
                WriteFile(rows)
            End If
        End SyncLock
    End Sub

    ''' <summary>Records a token rotation and changes nothing else. Returns whether
    ''' a grant existed for the company to rotate.</summary>
    Public Shared Function NoteRotated(companyDatabase As String, newToken As String, whenUtc As Date) As Boolean
        SyncLock Gate
            Dim rows = ReadFileForWrite()
            ' A Nothing company becomes the empty string, which never matches, since ReadFile
            ' drops blank names.
            Dim grant = rows.Find(Function(r) String.Equals(r.CompanyDatabase, If(companyDatabase, String.Empty).Trim(), StringComparison.OrdinalIgnoreCase))
            ' An unknown company or a blank token returns False before any write, leaving the file
            ' unchanged.
            If grant Is Nothing OrElse String.IsNullOrWhiteSpace(newToken) Then Return False
            grant.Token = newToken
            ' Stored as UTC ticks. A Local or Unspecified date is converted from local time first,
            ' and a Utc date passes unchanged.
            grant.RotatedTicks = whenUtc.ToUniversalTime().Ticks
            WriteFile(rows)
            Return True
        End SyncLock
    End Function

    Private Shared Function ReadFile() As List(Of VelratoBranchCloudDeviceData)
        ' Unprotect throws when the file was sealed on another machine or with other entropy, or
        ' was altered; each caller decides how that surfaces.
        Dim json As Byte() = ProtectedData.Unprotect(IO.File.ReadAllBytes(FilePath), Entropy, DataProtectionScope.LocalMachine)
        Using mem As New MemoryStream(json)
            Dim parsed = TryCast(New DataContractJsonSerializer(GetType(VelratoBranchCloudDeviceFile)).ReadObject(mem), VelratoBranchCloudDeviceFile)
            If parsed Is Nothing OrElse parsed.Items Is Nothing Then Return New List(Of VelratoBranchCloudDeviceData)
            ' Drops rows that are Nothing or lack a company name, so every returned row has a
            ' usable key.
            parsed.Items.RemoveAll(Function(r) r Is Nothing OrElse String.IsNullOrWhiteSpace(r.CompanyDatabase))
            Return parsed.Items
        End Using
    End Function

    Private Shared Function ReadFileForWrite() As List(Of VelratoBranchCloudDeviceData)
        ' A missing file is an empty list, and any read failure below also yields an empty list.
        If Not IO.File.Exists(FilePath) Then Return New List(Of VelratoBranchCloudDeviceData)

        Try
            Return ReadFile()
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return New List(Of VelratoBranchCloudDeviceData)
        End Try
    End Function

    Private Shared Sub WriteFile(items As List(Of VelratoBranchCloudDeviceData))
        VelratoBranchMachineStore.EnsureSharedFolder(VelratoBranchProfileStore.Root)
        Dim json As Byte()
        Using mem As New MemoryStream()
            Call New DataContractJsonSerializer(GetType(VelratoBranchCloudDeviceFile)).WriteObject(mem, New VelratoBranchCloudDeviceFile With {.Items = items})
            json = mem.ToArray()
        End Using
        Dim path As String = FilePath
        ' The temporary file sits beside the target, e.g. branch-cloud-device.dat.1a2b3c4d.tmp, so
        ' Replace and Move stay on one volume.
        Dim tmp As String = path & "." & Guid.NewGuid().ToString("N").Substring(0, 8) & ".tmp"
        IO.File.WriteAllBytes(tmp, ProtectedData.Protect(json, Entropy, DataProtectionScope.LocalMachine))
        Try
            If IO.File.Exists(path) Then
                ' Swaps the new content in over the existing file without keeping a backup.
                IO.File.Replace(tmp, path, Nothing)
            Else
                IO.File.Move(tmp, path)
            End If
        Finally
            Try
                ' Removes the temporary file when Replace or Move failed. An IOException here is
                ' ignored so that the original exception, if any, is the one that propagates.
                If IO.File.Exists(tmp) Then IO.File.Delete(tmp)
            Catch ex As IO.IOException
            End Try
        End Try
    End Sub
End Class
