' Locates TelvaBex.exe under a given application root and builds its identity from three values:
' the module version ID parsed from the file's CLR metadata, a SHA-256 of the whole file, and the
' Win32 file version. Read does the file checks, caching and hashing, and passes the same byte
' array it hashes to ReadModuleVersionId, so the MVID and the hash describe one read of the file.
' A shared cache, guarded by one lock, holds the last identity that passed every check and is
' keyed by full path, length and last-write time. Failures come back as Nothing from Read or
' Guid.Empty from ReadModuleVersionId, never as exceptions.
Imports System
Imports System.Diagnostics
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Identifies TelvaBex.exe by its MVID, SHA-256 and file version. Only the last successful result is
''' cached.
''' </summary>
Friend NotInheritable Class VelratoProgramFileIdentity
    Public Property ModuleVersionId As Guid
    Public Property Sha256 As String = ""
    Public Property FileVersion As String = ""

    Private Shared ReadOnly CacheLock As New Object()
    Private Shared _cachedPath As String
    Private Shared _cachedLength As Long
    Private Shared _cachedWriteUtc As DateTime
    Private Shared _cached As VelratoProgramFileIdentity

    ''' <summary>
    ''' Returns Nothing for a blank root, a missing, empty, reparse-point or over 64 MiB (67,108,864
    ''' bytes) file, a file whose size changes during the read, an empty MVID, a version that is not
    ''' four numeric parts, or any exception; a failure leaves the cached identity untouched.
    ''' </summary>
    Friend Shared Function Read(applicationRoot As String) As VelratoProgramFileIdentity
        Try
            If String.IsNullOrWhiteSpace(applicationRoot) Then
                Return Nothing
            End If
            Dim info As New FileInfo(Path.Combine(applicationRoot.Trim(), "TelvaBex.exe"))
            If Not info.Exists OrElse (info.Attributes And FileAttributes.ReparsePoint) <> 0 OrElse
               info.Length <= 0 OrElse info.Length > 64 * 1024 * 1024 Then
                Return Nothing
            End If
            SyncLock CacheLock
                ' A cache hit needs the same full path (case-insensitive), length and UTC
                ' last-write time, so replacing or touching the file forces a fresh read and hash.
                If _cached IsNot Nothing AndAlso
                   String.Equals(_cachedPath, info.FullName, StringComparison.OrdinalIgnoreCase) AndAlso
                   _cachedLength = info.Length AndAlso _cachedWriteUtc = info.LastWriteTimeUtc Then
                    Return _cached
                End If
                Dim pe = File.ReadAllBytes(info.FullName)
                ' Re-reading the file info and comparing lengths catches a file that grew or
                ' shrank during ReadAllBytes; the refreshed length and write time are what gets
                ' cached.
                info.Refresh()
                If pe.Length <> info.Length Then
                    Return Nothing
                End If
                Dim moduleId = ReadModuleVersionId(pe)
                Dim versionText = FileVersionInfo.GetVersionInfo(info.FullName).FileVersion
                If moduleId = Guid.Empty OrElse versionText Is Nothing OrElse
                   Not Regex.IsMatch(versionText, "\A[0-9]{1,9}(\.[0-9]{1,9}){3}\z") Then
                    Return Nothing
                End If
                Dim identity As New VelratoProgramFileIdentity() With {
                    .ModuleVersionId = moduleId, .FileVersion = versionText}
                Using sha = System.Security.Cryptography.SHA256.Create()
                    identity.Sha256 = ZaldaTorCommandVerifier.HexUpper(sha.ComputeHash(pe))
                End Using
                _cachedPath = info.FullName
                _cachedLength = info.Length
                _cachedWriteUtc = info.LastWriteTimeUtc
                _cached = identity
                Return identity
            End SyncLock
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>Extracts the 16-byte MVID from CLR metadata, or Guid.Empty.
    '''
    ''' Walks DOS header -> NT headers -> CLR header -> #~ metadata tables to
    ''' the Module row's Mvid index. Any missing or malformed structure yields
    ''' Guid.Empty.</summary>
    Friend Shared Function ReadModuleVersionId(pe As Byte()) As Guid
        Try
            If pe Is Nothing OrElse pe.Length < 512 Then
                Return Guid.Empty
            End If
            ' Offset 0x3C of the DOS header holds the file offset of the NT headers, which must
            ' begin with the PE signature.
            Dim e_lfanew = BitConverter.ToInt32(pe, &H3C)
            If e_lfanew <= 0 OrElse BitConverter.ToUInt32(pe, e_lfanew) <> &H4550 Then
                Return Guid.Empty
            End If
            Dim coff = e_lfanew + 4
            Dim sectionCount As Integer = BitConverter.ToUInt16(pe, coff + 2)
            Dim optionalSize As Integer = BitConverter.ToUInt16(pe, coff + 16)
            Dim optionalHeader = coff + 20
            Dim magic = BitConverter.ToUInt16(pe, optionalHeader)
            Dim dataDir As Integer
            ' PE32+ (0x20B) and PE32 (0x10B) optional headers place the data directories 112 and
            ' 96 bytes in; any other magic yields Guid.Empty.
            If magic = &H20B Then
                dataDir = optionalHeader + 112
            ElseIf magic = &H10B Then
                dataDir = optionalHeader + 96
            Else
                Return Guid.Empty
            End If
            Dim sectionsStart = optionalHeader + optionalSize
            ' Maps an RVA to a file offset through the 40-byte section headers: VirtualAddress at
            ' +12, the larger of VirtualSize (+8) and SizeOfRawData (+16) as length,
            ' PointerToRawData at +20. Example: RVA 0x2050 in a section at 0x2000 with raw pointer
            ' 0x400 maps to 0x450; an RVA outside every section gives -1.
            Dim rvaToOffset = Function(rva As Integer) As Integer
                                  For index As Integer = 0 To sectionCount - 1
                                      Dim header = sectionsStart + index * 40
                                      Dim virtualAddress = BitConverter.ToInt32(pe, header + 12)
                                      Dim span = Math.Max(BitConverter.ToInt32(pe, header + 8),
                                                          BitConverter.ToInt32(pe, header + 16))
                                      If rva >= virtualAddress AndAlso rva < virtualAddress + span Then
                                          Return rva - virtualAddress + BitConverter.ToInt32(pe, header + 20)
                                      End If
                                  Next
                                  Return -1
                              End Function
            ' Data directory entry 14 (8 bytes each, so +112) is the CLR header, whose metadata
            ' RVA sits at +8.
            Dim cliHeaderOffset = rvaToOffset(BitConverter.ToInt32(pe, dataDir + 112))
            If cliHeaderOffset < 0 Then
                Return Guid.Empty
            End If
            Dim metadataOffset = rvaToOffset(BitConverter.ToInt32(pe, cliHeaderOffset + 8))
            If metadataOffset < 0 OrElse BitConverter.ToUInt32(pe, metadataOffset) <> &H424A5342UI Then
                Return Guid.Empty
            End If
            ' Skips the 16-byte fixed root fields, the version string whose length is stored at
            ' +12, and the 2-byte flags, landing on the stream count.
            Dim cursor = metadataOffset + 16 + BitConverter.ToInt32(pe, metadataOffset + 12) + 2
            Dim streamCount = BitConverter.ToUInt16(pe, cursor)
            cursor += 2
            Dim tableStreamOffset = -1, guidHeapOffset = -1
            For index As Integer = 1 To streamCount
                Dim relativeOffset = BitConverter.ToInt32(pe, cursor)
                cursor += 8
                Dim nameStart = cursor
                While pe(cursor) <> 0
                    cursor += 1
                End While
                Dim name = Encoding.ASCII.GetString(pe, nameStart, cursor - nameStart)
                ' Each header holds a 4-byte offset and 4-byte size, then a null-terminated name
                ' padded to a multiple of four: "#~" takes 4 bytes, "#GUID" takes 8.
                cursor = nameStart + ((cursor - nameStart + 4) And Not 3)
                If name = "#~" Then
                    tableStreamOffset = metadataOffset + relativeOffset
                End If
                If name = "#GUID" Then
                    guidHeapOffset = metadataOffset + relativeOffset
                End If
            Next
            If tableStreamOffset < 0 OrElse guidHeapOffset < 0 Then
                Return Guid.Empty
            End If
            ' Byte +6 of the #~ stream holds the heap-size flags and +8 the 64-bit mask of present
            ' tables, whose bit 0 is the Module table that carries the MVID.
            Dim heapSizes As Integer = pe(tableStreamOffset + 6)
            Dim valid = BitConverter.ToUInt64(pe, tableStreamOffset + 8)
            If (valid And 1UL) = 0UL Then
                Return Guid.Empty
            End If
            Dim tableCount As Integer = 0
            For bit As Integer = 0 To 63
                If ((valid >> bit) And 1UL) <> 0UL Then
                    tableCount += 1
                End If
            Next
            ' One 4-byte row count per present table follows the 24-byte #~ header, and Module is
            ' table 0, so its first row starts right after them.
            Dim moduleRowsStart = tableStreamOffset + 24 + tableCount * 4
            Dim stringIndexWidth = If((heapSizes And &H1) <> 0, 4, 2)
            ' A Module row is Generation (2 bytes), a Name string index (4 bytes when heap flag
            ' 0x01 is set, else 2), then the Mvid GUID index (4 bytes when flag 0x02 is set).
            Dim moduleRowOffset = moduleRowsStart + 2 + stringIndexWidth
            Dim guidIndex As Integer = If((heapSizes And &H2) <> 0,
                               BitConverter.ToInt32(pe, moduleRowOffset),
                               CInt(BitConverter.ToUInt16(pe, moduleRowOffset)))
            ' GUID heap indexes are 1-based with 0 meaning none, so index 1 reads the heap's first
            ' 16 bytes.
            If guidIndex <= 0 Then
                Return Guid.Empty
            End If
            Dim entry = New Byte(15) {}
            Buffer.BlockCopy(pe, guidHeapOffset + (guidIndex - 1) * 16, entry, 0, 16)
            Return New Guid(entry)
        Catch ex As ArgumentException
            Return Guid.Empty
        Catch ex As IndexOutOfRangeException
            Return Guid.Empty
        Catch ex As OverflowException
            Return Guid.Empty
        End Try
    End Function
End Class
