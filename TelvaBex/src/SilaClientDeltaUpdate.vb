' Stages a file-level delta update from a remote manifest into a staging folder. TryStage
' downloads and parses the manifest, lets RequiresFullSetup veto the delta, compares manifest
' hashes with the installed files, then downloads and verifies each changed body before writing a
' plan. The installed hashes come from a local manifest when one is readable, and otherwise from
' HashInstalledFiles. Every outcome, including exceptions, is reported through a DeltaResult
' rather than thrown.
Imports System.IO

Friend NotInheritable Class SilaClientDeltaUpdate

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Success with AlreadyCurrent means nothing needed staging. On failure, Success stays False
    ''' and FailureCode names the step that stopped the run.
    ''' </summary>
    Public NotInheritable Class DeltaResult
        Public Success As Boolean
        Public AlreadyCurrent As Boolean
        Public FailureCode As String = ""
        Public StagedFiles As Integer
        Public StagedBytes As Long
        Public Manifest As SilaClientUpdateManifest
    End Class

    ''' <summary>
    ''' Each early exit returns with Success False and a FailureCode set. The staging folder is only
    ''' touched once the manifest has passed the full-setup and ratio checks.
    ''' </summary>
    Public Shared Function TryStage(offer As SilaClientUpdateOffer, applicationRoot As String, updateRoot As String,
                             currentVersion As String, reportProgress As Action(Of Integer, Integer, Long)) As DeltaResult
        Dim result As New DeltaResult
        Try
            If offer Is Nothing OrElse Not offer.IsOffer Then result.FailureCode = "OFFER_REJECTED" : Return result
            If Not SilaClientUpdateChannel.IsAllowedUrl(offer.ManifestUrl) Then result.FailureCode = "MANIFEST_HOST_REJECTED" : Return result

            Dim manifestBytes As Byte() = Nothing
            ' The manifest download is capped at 8388608 bytes, which is 8 MiB.
            If Not SilaClientUpdateChannel.TryDownloadBytes(offer.ManifestUrl, 8388608L, manifestBytes) Then
                result.FailureCode = "MANIFEST_DOWNLOAD_FAILED" : Return result
            End If
            Dim errorCode As String = Nothing
            Dim manifest As SilaClientUpdateManifest = Nothing
            If Not SilaClientUpdateChannel.TryParseManifest(manifestBytes, manifest, errorCode) Then
                result.FailureCode = errorCode : Return result
            End If

            ' This runs before any local hashing or disk writes, so a forced full install costs no
            ' staging work.
            If RequiresFullSetup(manifest, offer, applicationRoot, currentVersion) Then
                result.FailureCode = "FULL_SETUP_REQUIRED" : Return result
            End If

            Dim localVersion As String = Nothing
            Dim installed As Dictionary(Of String, String) = Nothing
            ' When the local manifest cannot be read, every installed file is hashed instead.
            If Not SilaClientUpdateChannel.TryReadLocalManifest(applicationRoot, localVersion, installed) Then
                installed = HashInstalledFiles(applicationRoot, manifest)
            End If

            Dim changed As New List(Of SilaClientUpdateManifestEntry)
            Dim changedBytes As Long = 0
            Dim manifestTotal As Long = 0
            ' manifestTotal counts protected and no-body entries too, although those entries are
            ' never added to changed.
            For Each entry In manifest.Files
                manifestTotal += entry.Size
                If manifest.IsProtected(entry.Path) OrElse manifest.HasNoBody(entry.Path) Then Continue For
                Dim present As String = Nothing
                ' A path missing from the installed set counts as changed, as does a hash that
                ' differs when compared without regard to case.
                If Not installed.TryGetValue(entry.Path, present) OrElse
                   Not String.Equals(present, entry.Sha256, StringComparison.OrdinalIgnoreCase) Then
                    changed.Add(entry)
                    changedBytes += entry.Size
                End If
            Next

            ' Nothing changed, so success is reported without creating or clearing updateRoot.
            If changed.Count = 0 Then
                result.Success = True
                result.AlreadyCurrent = True
                result.Manifest = manifest
                Return result
            End If

            ' Too much changed content signals a restructure a file level diff
            ' does not help with, so the delta is refused.
            If manifestTotal > 0 AndAlso changedBytes / CDbl(manifestTotal) > 0.6 Then
                ' The comparison is strict. For example, 700 changed bytes out of 1000 gives 0.7
                ' and is refused, while exactly 600 out of 1000 is accepted.
                result.FailureCode = "OVER_RATIO" : Return result
            End If

            ' The old staging tree is deleted only if none of its entries is a reparse point.
            ' Finding one aborts the run and leaves the tree in place.
            If Directory.Exists(updateRoot) Then
                For Each existing In Directory.GetFileSystemEntries(updateRoot, "*", SearchOption.AllDirectories)
                    If (File.GetAttributes(existing) And FileAttributes.ReparsePoint) = FileAttributes.ReparsePoint Then
                        result.FailureCode = "STAGE_REPARSE_POINT" : Return result
                    End If
                Next
                Directory.Delete(updateRoot, True)
            End If
            Directory.CreateDirectory(updateRoot)

            Dim stagedBytes As Long = 0
            For index As Integer = 0 To changed.Count - 1
                Dim entry = changed(index)
                Dim body As Byte() = Nothing
                ' Bodies are addressed by FilesBase followed by the upper-cased hash. The download
                ' cap is the entry size, raised to at least 1 so a zero-length entry still gets a
                ' positive limit.
                If Not SilaClientUpdateChannel.TryDownloadBytes(manifest.FilesBase & entry.Sha256.ToUpperInvariant(), Math.Max(entry.Size, 1L), body) Then
                    result.FailureCode = "BODY_DOWNLOAD_FAILED" : Return result
                End If
                ' A body is only ever written when its length and hash both match
                ' the manifest, so a partial or tampered file can never be staged.
                If body.Length <> entry.Size OrElse
                   Not String.Equals(SilaClientUpdateChannel.ComputeSha256(body), entry.Sha256, StringComparison.OrdinalIgnoreCase) Then
                    result.FailureCode = "SHA256_MISMATCH" : Return result
                End If

                Dim target As String = Nothing
                ' The path check runs only after the body has verified, and it resolves target
                ' inside updateRoot.
                If Not SilaClientUpdateChannel.IsSafeRelativePath(updateRoot, entry.Path, target) Then
                    result.FailureCode = "UNSAFE_PATH" : Return result
                End If
                Dim targetDir = Path.GetDirectoryName(target)
                If Not String.IsNullOrEmpty(targetDir) AndAlso Not Directory.Exists(targetDir) Then Directory.CreateDirectory(targetDir)
                File.WriteAllBytes(target, body)

                stagedBytes += entry.Size
                ' Progress reports the 1-based file count, the total count and the cumulative
                ' bytes. Exceptions from the callback are swallowed, so a faulty callback cannot
                ' abort staging.
                If reportProgress IsNot Nothing Then
                    Try : reportProgress(index + 1, changed.Count, stagedBytes) : Catch : End Try
                End If
            Next

            ' The plan is written only after every changed body is on disk. If writing it fails,
            ' the staged files stay but the run is reported as failed.
            If Not SilaClientUpdateChannel.WritePlan(updateRoot, manifest) Then
                result.FailureCode = "PLAN_WRITE_FAILED" : Return result
            End If

            result.Success = True
            result.StagedFiles = changed.Count
            result.StagedBytes = stagedBytes
            result.Manifest = manifest
        Catch ex As Exception
            ' The exception type becomes the code. For example, an IOException yields
            ' "FAILED_IOEXCEPTION".
            result.FailureCode = "FAILED_" & ex.GetType().Name.ToUpperInvariant()
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Any one of three triggers forces a full install: a flag on the manifest or offer, a changed
    ''' service executable, or a running version below the minimum. If either version string fails
    ''' to parse, the version check is skipped.
    ''' </summary>
    Public Shared Function RequiresFullSetup(manifest As SilaClientUpdateManifest, offer As SilaClientUpdateOffer,
                                      applicationRoot As String, currentVersion As String) As Boolean
        If manifest.RequiresFullSetup OrElse (offer IsNot Nothing AndAlso offer.RequiresFullSetup) Then Return True
        ' A changed service executable always goes through the full installer.
        If ServiceExecutableChanged(manifest, applicationRoot) Then Return True
        Dim minimumClient As Version = Nothing, running As Version = Nothing
        If Version.TryParse(manifest.MinimumClientVersion, minimumClient) AndAlso
           Version.TryParse(currentVersion, running) AndAlso running < minimumClient Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Returns False when the manifest has no service executable entry. Returns True when that file
    ''' is missing locally, its hash differs, or hashing it throws.
    ''' </summary>
    Private Shared Function ServiceExecutableChanged(manifest As SilaClientUpdateManifest, applicationRoot As String) As Boolean
        Dim entry = manifest.Files.Find(Function(candidate) String.Equals(candidate.Path, "TelvaBex.Service.exe", StringComparison.OrdinalIgnoreCase))
        If entry Is Nothing Then Return False
        Dim target = Path.Combine(applicationRoot, "TelvaBex.Service.exe")
        If Not File.Exists(target) Then Return True
        Try
            Return Not String.Equals(SilaClientUpdateChannel.ComputeFileSha256(target), entry.Sha256, StringComparison.OrdinalIgnoreCase)
        Catch
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Keys are relative paths compared without regard to case. A file that cannot be hashed is
    ''' left out. If enumeration fails, whatever was collected so far is returned, and missing files
    ''' then count as changed in TryStage.
    ''' </summary>
    Public Shared Function HashInstalledFiles(applicationRoot As String, manifest As SilaClientUpdateManifest) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Try
            ' The root is given exactly one trailing separator so that Substring yields a clean
            ' relative path. For example, "C:\App" with "C:\App\bin\x.dll" gives "bin\x.dll".
            Dim rootPrefix = applicationRoot.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
            For Each filePath In Directory.GetFiles(applicationRoot, "*", SearchOption.AllDirectories)
                ' Reparse points are skipped so a junction cannot leak outside the root.
                If (File.GetAttributes(filePath) And FileAttributes.ReparsePoint) = FileAttributes.ReparsePoint Then Continue For
                Dim relative = filePath.Substring(rootPrefix.Length)
                ' Files in a top-level TelvaBex-Update folder are excluded from the installed
                ' set.
                If String.Equals(relative, "TelvaBex-Update", StringComparison.OrdinalIgnoreCase) OrElse
                   relative.StartsWith("TelvaBex-Update" & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) Then Continue For
                ' Protected and noBody files do not take part in the swap, so
                ' they are left out of the comparison set.
                If manifest.IsProtected(relative) OrElse manifest.HasNoBody(relative) Then Continue For
                ' A per-file hashing failure drops only that file.
                Try : result(relative) = SilaClientUpdateChannel.ComputeFileSha256(filePath) : Catch : End Try
            Next
        Catch
        End Try
        Return result
    End Function

End Class

Public NotInheritable Class SilaUpdateProductPolicy
    Private Sub New()
    End Sub

    Public Shared Function IsSilaProduct() As Boolean
        ' Compares the string forms of SystemTypeName and VelratoName, ignoring case.
        Return String.Equals(Convert.ToString(SystemTypeName), Convert.ToString(VelratoName), StringComparison.OrdinalIgnoreCase)
    End Function
End Class
