' Locates a RustDesk executable that passes a file-version check, a SHA-256 check and a
' signer-thumbprint check. The constructor builds an ordered list of normalized Program Files
' roots with duplicates removed. Resolve probes RustDesk\rustdesk.exe under each root with the
' installed-copy rules, then falls back to rustdesk.exe in the application directory with the
' narrower bundled rules. Both public checks go through one private routine that tests version,
' then hash, then signer, and answers False on any mismatch or exception. The outcome is a
' SilaRustDeskExecutableResult that carries a full path, or an empty path when nothing qualified.
Imports System.Diagnostics

Imports System.IO

Imports System.Security.Cryptography

Imports System.Security.Cryptography.X509Certificates

Public NotInheritable Class SilaRustDeskExecutableResult
    Public Property IsAvailable As Boolean
    Public Property ExecutablePath As String
    Public Property ArabicMessage As String
End Class

Public NotInheritable Class SilaRustDeskExecutableResolver
    Implements ISilaRustDeskExecutableResolver

    ''' <summary>
    ''' Pinned identity values. A candidate must match one listed file version, one listed hash and
    ''' this signer thumbprint, each compared ordinally and case-insensitively.
    ''' </summary>
    Public Const ApprovedVersion As String = "1.4.9"
    ''' <summary>
    ''' Installed copies may report this extended FileVersion string. It must match exactly, because
    ''' no version parsing is done.
    ''' </summary>
    Public Const ApprovedInstalledFileVersion As String = "1.4.9+67"
    Public Const ApprovedSha256 As String = "EAEDEB0088E687BF46F7C46A9C6EA5493CE51F3134DFD6ACBEDB47B5B9136274"
    Public Const ApprovedInstalledSha256 As String = "3CCD9D5E1F14D1013D12E79C8426A07CC057510FE6D6676309771F03DB2BFBDD"
    Public Const ApprovedSignerThumbprint As String = "4230334F8A7DD84E50D0273EF379E8B4A82F5DA5"

    ''' <summary>
    ''' Never Nothing. A blank argument falls back to the AppDomain base directory, and an argument
    ''' that GetFullPath rejects becomes empty.
    ''' </summary>
    Private ReadOnly _applicationDirectory As String
    ''' <summary>
    ''' Probe order for Resolve, kept in first-seen order. Entries are never empty and never
    ''' case-insensitive duplicates.
    ''' </summary>
    Private ReadOnly _programFilesRoots() As String

    Public Sub New(applicationDirectory As String)
        ' The defaults are ProgramFiles then ProgramFilesX86. If both resolve to the same folder,
        ' the second constructor keeps only one entry.
        Me.New(applicationDirectory, DefaultProgramFilesRoots())
    End Sub

    Public Sub New(applicationDirectory As String, programFilesRoots As IEnumerable(Of String))
        _applicationDirectory = NormalizeDirectory(applicationDirectory, True)
        Dim roots As New List(Of String)()
        If programFilesRoots IsNot Nothing Then
            For Each root In programFilesRoots
                Dim normalizedRoot = NormalizeDirectory(root, False)
                ' Blank roots and roots that fail normalization come back empty and are skipped.
                ' "C:\X\" and "c:\x" normalize to the same path, so the second is dropped.
                If normalizedRoot.Length > 0 AndAlso Not ContainsPath(roots, normalizedRoot) Then
                    roots.Add(normalizedRoot)
                End If
            Next
        End If
        _programFilesRoots = roots.ToArray()
    End Sub

    ''' <summary>
    ''' Installed copies win over the bundled copy, and the first root that passes ends the search.
    ''' </summary>
    Public Function Resolve() As SilaRustDeskExecutableResult Implements ISilaRustDeskExecutableResolver.Resolve
        For Each root In _programFilesRoots
            Dim candidate = Path.Combine(root, "RustDesk", "rustdesk.exe")
            If IsApprovedInstalledPayload(candidate) Then Return Available(candidate)
        Next
        ' Empty only when normalization threw, so there is no directory to probe.
        If _applicationDirectory.Length > 0 Then
            Dim bundled = Path.Combine(_applicationDirectory, "rustdesk.exe")
            If IsApprovedPayload(bundled) Then Return Available(bundled)
        End If
        ' Unavailable result with an empty path and a localized message.
        Return New SilaRustDeskExecutableResult With {
            .IsAvailable = False,
            .ExecutablePath = String.Empty,
            .ArabicMessage = "برنامج RustDesk المعتمد غير متاح. ثبّت تحديث منظومة سِـيلا الكامل."
        }
    End Function

    Public Shared Function IsApprovedPayload(path As String) As Boolean
        Return IsApprovedPayload(path, {ApprovedSha256}, {ApprovedVersion})
    End Function

    ''' <summary>
    ''' Version and hash are matched independently. Any listed version paired with any listed hash
    ''' passes, including the bundled pair.
    ''' </summary>
    Public Shared Function IsApprovedInstalledPayload(path As String) As Boolean
        Return IsApprovedPayload(path, {ApprovedInstalledSha256, ApprovedSha256}, {ApprovedInstalledFileVersion, ApprovedVersion})
    End Function

    Private Shared Function IsApprovedPayload(path As String,
                                              approvedHashes As IEnumerable(Of String),
                                              approvedVersions As IEnumerable(Of String)) As Boolean
        ' Rejects missing files before any step that could throw on them.
        If String.IsNullOrWhiteSpace(path) OrElse Not File.Exists(path) Then Return False
        Try
            Dim versionInfo = FileVersionInfo.GetVersionInfo(path)
            Dim versionApproved = False
            For Each approvedVersion As String In approvedVersions
                ' FileVersion may be Nothing for files without version resources. String.Equals
                ' then returns False and the file is rejected.
                If String.Equals(versionInfo.FileVersion, approvedVersion, StringComparison.OrdinalIgnoreCase) Then
                    versionApproved = True
                    Exit For
                End If
            Next
            If Not versionApproved Then Return False

            Using hasher = SHA256.Create(), stream As New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read)
                ' ComputeHash bytes render as dashed uppercase hex, for example bytes AB 01 become
                ' "AB-01". Stripping the dashes gives "AB01", the same shape as the constants.
                Dim hash = BitConverter.ToString(hasher.ComputeHash(stream)).Replace("-", String.Empty)
                Dim hashApproved = False
                For Each approvedHash In approvedHashes
                    If String.Equals(hash, approvedHash, StringComparison.OrdinalIgnoreCase) Then
                        hashApproved = True
                        Exit For
                    End If
                Next
                ' Returning inside Using still disposes the hasher and the stream.
                If Not hashApproved Then Return False
            End Using

            ' CreateFromSignedFile throws for a file without an embedded signature. The Catch
            ' turns that into False.
            Using certificate = X509Certificate.CreateFromSignedFile(path)
                Using certificate2 As New X509Certificate2(certificate)
                    Return String.Equals(certificate2.Thumbprint, ApprovedSignerThumbprint, StringComparison.OrdinalIgnoreCase)
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    Private Shared Function Available(executablePath As String) As SilaRustDeskExecutableResult
        Return New SilaRustDeskExecutableResult With {
            .IsAvailable = True,
            .ExecutablePath = Path.GetFullPath(executablePath),
            .ArabicMessage = "RustDesk جاهز."
        }
    End Function

    Private Shared Function DefaultProgramFilesRoots() As IEnumerable(Of String)
        Return {
            Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles),
            Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86)
        }
    End Function

    ''' <summary>
    ''' Trims input, makes it absolute and strips trailing separators, so "  C:\Apps\Sila\ " becomes
    ''' "C:\Apps\Sila". This keeps ContainsPath comparisons consistent.
    ''' </summary>
    Private Shared Function NormalizeDirectory(value As String, useApplicationFallback As Boolean) As String
        If String.IsNullOrWhiteSpace(value) Then
            If useApplicationFallback Then
                Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
            End If
            Return String.Empty
        End If
        Try
            Return Path.GetFullPath(value.Trim()).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
        Catch
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Linear, case-insensitive scan, which is adequate for the few roots involved.
    ''' </summary>
    Private Shared Function ContainsPath(values As IEnumerable(Of String), candidate As String) As Boolean
        For Each value In values
            If String.Equals(value, candidate, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function
End Class
