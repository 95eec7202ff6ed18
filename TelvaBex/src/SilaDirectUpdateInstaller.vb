' Applies a staged client update from the "TelvaBex-Update" folder into the application folder and
' reports the outcome as a SilaDirectUpdateResult. TryApply validates both roots, then runs in one
' of two modes. When SilaClientUpdateChannel reads an update plan, eligible files from the whole
' staging tree are copied, followed by the plan's removals and the local manifest; otherwise only
' eligible top-level files are copied. Optional files go through a staged temp copy one at a time,
' the executable is swapped last with a rollback copy, and obsolete metadata is cleaned from both
' folders. Reparse points are skipped throughout.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.IO
Imports ZaldaTor.Core

''' <summary>
''' Immutable outcome of TryApply; a Nothing list becomes an empty one, and the list passed in is
''' stored and exposed as is.
''' </summary>
Friend NotInheritable Class SilaDirectUpdateResult
    Private ReadOnly _executableInstalled As Boolean
    Private ReadOnly _filesApplied As Integer
    Private ReadOnly _skippedOptionalFiles As List(Of String)

    ''' <summary>
    ''' Used on early rejections and failures, so FilesApplied reads 0 there.
    ''' </summary>
    Public Sub New(executableInstalled As Boolean, skippedOptionalFiles As List(Of String))
        Me.New(executableInstalled, 0, skippedOptionalFiles)
    End Sub

    Public Sub New(executableInstalled As Boolean, filesApplied As Integer, skippedOptionalFiles As List(Of String))
        _executableInstalled = executableInstalled
        _filesApplied = filesApplied
        _skippedOptionalFiles = If(skippedOptionalFiles, New List(Of String)())
    End Sub

    Public ReadOnly Property ExecutableInstalled As Boolean
        Get
            Return _executableInstalled
        End Get
    End Property

    Public ReadOnly Property FilesApplied As Integer
        Get
            Return _filesApplied
        End Get
    End Property

    Public ReadOnly Property SkippedOptionalFiles As List(Of String)
        Get
            Return _skippedOptionalFiles
        End Get
    End Property
End Class

Friend NotInheritable Class SilaDirectUpdateInstaller
    Private Const ExecutableName As String = "TelvaBex.exe"
    Private Const PreviousExecutableName As String = "TelvaBex-Old.exe"

    ''' <summary>
    ''' Names removed from both folders after an update and never copied in legacy mode.
    ''' </summary>
    Private Shared ReadOnly ObsoleteMetadataNames As String() = {
        "latest-update.json",
        "TelvaBex-Update.failed.json"
    }

    ''' <summary>
    ''' The class is used only through its Shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Catches every exception and turns it into a result with ExecutableInstalled False; the
    ''' logger may be Nothing.
    ''' </summary>
    Public Shared Function TryApply(applicationRoot As String, updateRoot As String, logger As Action(Of String)) As SilaDirectUpdateResult
        Dim skippedOptionalFiles As New List(Of String)()

        Try
            Dim normalizedRoot As String = NormalizeRoot(applicationRoot)
            Dim normalizedUpdate As String = NormalizeRoot(updateRoot)
            Dim expectedUpdate As String = Path.Combine(normalizedRoot, "TelvaBex-Update")
            ' The update folder must be exactly "<root>\TelvaBex-Update" after normalization,
            ' compared case-insensitively.
            If Not String.Equals(normalizedUpdate, expectedUpdate, StringComparison.OrdinalIgnoreCase) OrElse
               Not Directory.Exists(normalizedUpdate) Then
                Log(logger, "DIRECT_UPDATE_REJECTED_ROOT")
                Return New SilaDirectUpdateResult(False, skippedOptionalFiles)
            End If

            ' A link or junction at either root, or unreadable attributes, rejects the update.
            If IsReparsePoint(normalizedRoot) OrElse IsReparsePoint(normalizedUpdate) Then
                Log(logger, "DIRECT_UPDATE_REJECTED_ROOT")
                Return New SilaDirectUpdateResult(False, skippedOptionalFiles)
            End If

            Dim updatePlan As SilaClientUpdateManifest = Nothing
            ' A readable plan switches to plan mode, where the staged executable becomes optional;
            ' without a plan, both executables must be present.
            Dim hasUpdatePlan As Boolean = SilaClientUpdateChannel.TryReadPlan(normalizedUpdate, updatePlan)

            Dim candidateExecutable As String = Path.Combine(normalizedUpdate, ExecutableName)
            Dim installedExecutable As String = Path.Combine(normalizedRoot, ExecutableName)
            If hasUpdatePlan Then
                If Not File.Exists(installedExecutable) OrElse IsReparsePoint(installedExecutable) Then
                    Log(logger, "DIRECT_UPDATE_MISSING_EXECUTABLE")
                    Return New SilaDirectUpdateResult(False, skippedOptionalFiles)
                End If
            ElseIf Not File.Exists(candidateExecutable) OrElse
               Not File.Exists(installedExecutable) OrElse
               IsReparsePoint(candidateExecutable) OrElse
               IsReparsePoint(installedExecutable) Then
                Log(logger, "DIRECT_UPDATE_MISSING_EXECUTABLE")
                Return New SilaDirectUpdateResult(False, skippedOptionalFiles)
            End If

            Dim optionalFiles As New List(Of String)()
            ' Relative paths are cut from full paths using this prefix, e.g.
            ' "C:\App\TelvaBex-Update\lib\a.dll" gives "lib\a.dll".
            Dim prefix As String = normalizedUpdate & Path.DirectorySeparatorChar
            If hasUpdatePlan Then
                For Each candidatePath As String In Directory.GetFiles(normalizedUpdate, "*", SearchOption.AllDirectories)
                    If IsReparsePoint(candidatePath) Then
                        Continue For
                    End If

                    Dim relativePath As String = candidatePath.Substring(prefix.Length)
                    ' In plan mode only the floor-file filter applies, not IsIgnoredUpdateFile, so
                    ' DevExpress and .resources.dll files in the plan tree are copied.
                    If String.Equals(relativePath, "update-plan.json", StringComparison.OrdinalIgnoreCase) OrElse
                       String.Equals(relativePath, ExecutableName, StringComparison.OrdinalIgnoreCase) OrElse
                       IsIgnoredPlanFloorFile(relativePath) OrElse
                       updatePlan.IsProtected(relativePath) OrElse
                       updatePlan.HasNoBody(relativePath) Then
                        Continue For
                    End If

                    optionalFiles.Add(relativePath)
                Next
            Else
                ' Legacy mode looks at the top level only and filters with IsIgnoredUpdateFile.
                For Each candidatePath As String In Directory.GetFiles(normalizedUpdate, "*", SearchOption.TopDirectoryOnly)
                    Dim fileName As String = Path.GetFileName(candidatePath)
                    If String.Equals(fileName, ExecutableName, StringComparison.OrdinalIgnoreCase) OrElse
                       IsIgnoredUpdateFile(fileName) Then
                        Continue For
                    End If

                    optionalFiles.Add(fileName)
                Next
            End If

            ' Sorting makes the copy order, and so the log order, the same on every run.
            optionalFiles.Sort(StringComparer.OrdinalIgnoreCase)
            Dim filesApplied As Integer = 0
            ' One failing file does not stop the rest; it is recorded as skipped and logged by
            ' name only.
            For Each relativePath As String In optionalFiles
                Try
                    If TryReplaceOptionalFile(normalizedRoot, normalizedUpdate, relativePath) Then
                        filesApplied += 1
                    Else
                        skippedOptionalFiles.Add(relativePath)
                        Log(logger, "SKIPPED_OPTIONAL_FILE " & SafeLogName(relativePath))
                    End If
                Catch ex As Exception
                    skippedOptionalFiles.Add(relativePath)
                    Log(logger, "SKIPPED_OPTIONAL_FILE " & SafeLogName(relativePath) & " " & ex.GetType().Name)
                End Try
            Next

            Dim executableInstalled As Boolean = False
            ' The executable is handled after all optional files; if its swap fails, the method
            ' returns at once and removals, the manifest write and metadata cleanup do not run.
            If File.Exists(candidateExecutable) AndAlso Not IsReparsePoint(candidateExecutable) Then
                If Not TryInstallExecutable(installedExecutable, candidateExecutable, logger) Then
                    Return New SilaDirectUpdateResult(False, filesApplied, skippedOptionalFiles)
                End If
                executableInstalled = True
            End If

            ' Removals run only after the executable step succeeded or had nothing to do, and the
            ' manifest is written after them.
            If hasUpdatePlan Then
                ApplyPlanRemovals(normalizedRoot, updatePlan, logger)
                TryWritePlanManifest(normalizedRoot, updatePlan, logger)
            End If
            RemoveObsoleteMetadata(normalizedRoot, normalizedUpdate, logger)
            If executableInstalled Then
                Log(logger, "DIRECT_UPDATE_EXECUTABLE_INSTALLED")
            Else
                Log(logger, "DIRECT_UPDATE_FILES_APPLIED")
            End If
            Return New SilaDirectUpdateResult(executableInstalled, filesApplied, skippedOptionalFiles)
        Catch ex As Exception
            Log(logger, "DIRECT_UPDATE_FAILED " & ex.GetType().Name)
            ' The two-argument constructor reports 0 applied files even if some were copied before
            ' the exception.
            Return New SilaDirectUpdateResult(False, skippedOptionalFiles)
        End Try
    End Function

    ''' <summary>
    ''' Copies one file into place; returns False when either side is rejected or the target is a
    ''' directory or a link, and lets copy or move exceptions reach TryApply.
    ''' </summary>
    Private Shared Function TryReplaceOptionalFile(applicationRoot As String, updateRoot As String, relativePath As String) As Boolean
        Dim sourcePath As String = Nothing
        Dim targetPath As String = Nothing

        If Not SilaClientUpdateChannel.IsSafeRelativePath(updateRoot, relativePath, sourcePath) OrElse
           Not File.Exists(sourcePath) OrElse
           IsReparsePoint(sourcePath) Then
            Return False
        End If

        ' IsSafeRelativePath fills targetPath; the File.Exists guard is needed because
        ' IsReparsePoint returns True for a missing file.
        If Not SilaClientUpdateChannel.IsSafeRelativePath(applicationRoot, relativePath, targetPath) OrElse
           Directory.Exists(targetPath) OrElse
           (File.Exists(targetPath) AndAlso IsReparsePoint(targetPath)) Then
            Return False
        End If

        Dim targetDirectory As String = Path.GetDirectoryName(targetPath)
        If Not String.IsNullOrEmpty(targetDirectory) AndAlso
           Not Directory.Exists(targetDirectory) Then
            Directory.CreateDirectory(targetDirectory)
        End If

        ' The staging name is random and lies in the application root, so the copy never
        ' overwrites an existing file and the target is touched only after the copy is complete.
        Dim stagedPath As String = Path.Combine(
            applicationRoot,
            ".SilaUpdate-" & Guid.NewGuid().ToString("N") & ".tmp")
        Try
            File.Copy(sourcePath, stagedPath, False)
            If File.Exists(targetPath) Then
                ' No backup file is kept, and True ignores metadata merge errors during the
                ' replace.
                File.Replace(stagedPath, targetPath, Nothing, True)
            Else
                File.Move(stagedPath, targetPath)
            End If
            ' Deleting the staged source after success means a later run does not apply the same
            ' file again.
            File.Delete(sourcePath)
            Return True
        Finally
            ' Cleans up the temp copy when Replace or Move threw after the copy succeeded.
            If File.Exists(stagedPath) Then
                Try
                    File.Delete(stagedPath)
                Catch
                End Try
            End If
        End Try
    End Function

    ''' <summary>
    ''' Renames the installed copy to the previous name, then moves the candidate into place; on
    ''' failure it tries to restore the old executable and returns False.
    ''' </summary>
    Private Shared Function TryInstallExecutable(installedExecutable As String, candidateExecutable As String, logger As Action(Of String)) As Boolean
        Dim previousExecutable As String = Path.Combine(Path.GetDirectoryName(installedExecutable), PreviousExecutableName)
        Dim movedOldExecutable As Boolean = False

        Try
            ' A directory or link at the previous name stops the swap before anything moves.
            If Directory.Exists(previousExecutable) OrElse
               (File.Exists(previousExecutable) AndAlso IsReparsePoint(previousExecutable)) Then
                Return False
            End If

            ' The old previous copy is removed first because File.Move does not overwrite an
            ' existing file.
            If File.Exists(previousExecutable) Then
                File.Delete(previousExecutable)
            End If

            File.Move(installedExecutable, previousExecutable)
            movedOldExecutable = True
            File.Move(candidateExecutable, installedExecutable)
            Return True
        Catch ex As Exception
            Log(logger, "DIRECT_UPDATE_EXECUTABLE_FAILED " & ex.GetType().Name)
            Try
                ' Rollback happens only when the original was moved: any new file at the installed
                ' path is deleted, then the previous copy is moved back; a failure here is logged
                ' separately.
                If movedOldExecutable Then
                    If File.Exists(installedExecutable) AndAlso Not IsReparsePoint(installedExecutable) Then
                        File.Delete(installedExecutable)
                    End If
                    If File.Exists(previousExecutable) AndAlso Not IsReparsePoint(previousExecutable) Then
                        File.Move(previousExecutable, installedExecutable)
                    End If
                End If
            Catch rollbackEx As Exception
                Log(logger, "DIRECT_UPDATE_EXECUTABLE_ROLLBACK_FAILED " & rollbackEx.GetType().Name)
            End Try
            Return False
        End Try
    End Function

    Private Shared Sub ApplyPlanRemovals(applicationRoot As String,
                                         plan As SilaClientUpdateManifest,
                                         logger As Action(Of String))
        ' Paths the plan ships, compared case-insensitively; a removal that names one of them is
        ' ignored.
        Dim replaced As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each entry As SilaClientUpdateManifestEntry In plan.Files
            replaced.Add(entry.Path)
        Next

        For Each relativePath As String In plan.Removed
            Try
                If replaced.Contains(relativePath) Then
                    Continue For
                End If
                ' Protected, body-less, floor and unsafe paths are never deleted.
                If plan.IsProtected(relativePath) OrElse
                   plan.HasNoBody(relativePath) OrElse
                   IsIgnoredPlanFloorFile(relativePath) Then
                    Continue For
                End If

                Dim targetPath As String = Nothing
                If Not SilaClientUpdateChannel.IsSafeRelativePath(
                    applicationRoot, relativePath, targetPath) Then
                    Continue For
                End If

                ' Directories are deleted recursively unless they hold shipped, protected or floor
                ' files; reparse points are left alone. The removal is logged even when nothing existed.
                If Directory.Exists(targetPath) Then
                    If Not IsReparsePoint(targetPath) AndAlso
                       Not DirectoryHoldsKeptFiles(applicationRoot, targetPath, plan, replaced) Then
                        Directory.Delete(targetPath, True)
                    End If
                ElseIf File.Exists(targetPath) AndAlso Not IsReparsePoint(targetPath) Then
                    File.Delete(targetPath)
                End If
                Log(logger, "DIRECT_UPDATE_REMOVED " & SafeLogName(relativePath))
            Catch ex As Exception
                Log(logger, "DIRECT_UPDATE_REMOVE_SKIPPED " &
                    SafeLogName(relativePath) & " " & ex.GetType().Name)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' True as soon as any file under the directory is shipped, protected, body-less or a floor
    ''' file; an empty directory gives False and is deleted.
    ''' </summary>
    Private Shared Function DirectoryHoldsKeptFiles(applicationRoot As String,
                                                    directoryPath As String,
                                                    plan As SilaClientUpdateManifest,
                                                    replaced As HashSet(Of String)) As Boolean
        Dim prefix As String = applicationRoot & Path.DirectorySeparatorChar
        For Each filePath As String In Directory.GetFiles(directoryPath, "*", SearchOption.AllDirectories)
            Dim relativePath As String = filePath.Substring(prefix.Length)
            If replaced.Contains(relativePath) OrElse
               replaced.Contains(relativePath.Replace(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)) OrElse
               plan.IsProtected(relativePath) OrElse
               plan.HasNoBody(relativePath) OrElse
               IsIgnoredPlanFloorFile(relativePath) Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Shared Sub TryWritePlanManifest(applicationRoot As String,
                                            plan As SilaClientUpdateManifest,
                                            logger As Action(Of String))
        Try
            ' A manifest write failure is only logged; the applied files stay in place.
            SilaClientUpdateChannel.WriteLocalManifest(applicationRoot, plan)
        Catch ex As Exception
            Log(logger, "LOCAL_MANIFEST_WRITE_SKIPPED " & ex.GetType().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Legacy-mode filter: floor files, obsolete metadata, DevExpress assemblies and satellite
    ''' resources are never copied.
    ''' </summary>
    Private Shared Function IsIgnoredUpdateFile(relativePath As String) As Boolean
        If IsIgnoredPlanFloorFile(relativePath) Then
            Return True
        End If

        Dim fileName As String = Path.GetFileName(relativePath)
        For Each obsoleteFileName As String In ObsoleteMetadataNames
            If String.Equals(fileName, obsoleteFileName, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next

        ' SilaDevExpressRuntimeResolver pins DevExpress loading to the
        ' installed runtime, so staged DevExpress assemblies and satellite
        ' resources are ignored.
        Return fileName.StartsWith("DevExpress.", StringComparison.OrdinalIgnoreCase) OrElse
            fileName.EndsWith(".resources.dll", StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Function IsIgnoredPlanFloorFile(relativePath As String) As Boolean
        ' A blank path counts as ignored, so an empty entry never drives a copy or a delete.
        If String.IsNullOrWhiteSpace(relativePath) Then
            Return True
        End If
        Dim fileName As String = Path.GetFileName(relativePath)
        ' The matches are broad: "UserLic.dll.bak" matches by prefix, and "fingerprint" or
        ' "SilaLegacyBridge" anywhere in the path, folder names included, excludes the file.
        Return fileName.StartsWith("UserLic.dll", StringComparison.OrdinalIgnoreCase) OrElse
               fileName.StartsWith("SilaJson.data", StringComparison.OrdinalIgnoreCase) OrElse
               relativePath.IndexOf("SilaLegacyBridge", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
               String.Equals(fileName, "SilaUpdateBootstrapper.ps1", StringComparison.OrdinalIgnoreCase) OrElse
               fileName.EndsWith(".sha256", StringComparison.OrdinalIgnoreCase) OrElse
               relativePath.IndexOf("fingerprint", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
               String.Equals(fileName, "release-manifest.json", StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Sub RemoveObsoleteMetadata(applicationRoot As String,
                                              updateRoot As String,
                                              logger As Action(Of String))
        ' Each name is removed from both the install folder and the staging folder.
        For Each fileName As String In ObsoleteMetadataNames
            TryDeleteMetadata(Path.Combine(applicationRoot, fileName), logger)
            TryDeleteMetadata(Path.Combine(updateRoot, fileName), logger)
        Next
    End Sub

    Private Shared Sub TryDeleteMetadata(pathValue As String, logger As Action(Of String))
        Try
            If File.Exists(pathValue) AndAlso Not IsReparsePoint(pathValue) Then
                File.Delete(pathValue)
            End If
        Catch ex As Exception
            Log(logger, "OBSOLETE_METADATA_CLEANUP_SKIPPED " &
                SafeLogName(pathValue) & " " & ex.GetType().Name)
        End Try
    End Sub

    Private Shared Function NormalizeRoot(pathValue As String) As String
        If String.IsNullOrWhiteSpace(pathValue) Then
            Throw New ArgumentException("Root path is empty.")
        End If
        ' For example, "C:\App\" becomes "C:\App", so a trailing separator does not affect the
        ' update-folder comparison in TryApply.
        Return Path.GetFullPath(pathValue).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
    End Function

    Private Shared Function IsReparsePoint(pathValue As String) As Boolean
        Try
            ' Any error reading attributes, a missing path included, counts as a reparse point, so
            ' callers skip the path.
            Return (File.GetAttributes(pathValue) And FileAttributes.ReparsePoint) = FileAttributes.ReparsePoint
        Catch
            Return True
        End Try
    End Function

    Private Shared Function SafeLogName(fileName As String) As String
        If String.IsNullOrWhiteSpace(fileName) Then
            Return "UNKNOWN"
        End If

        ' Only the final name is logged, with invalid file-name characters turned into
        ' underscores; "lib\report.dll" logs as "report.dll".
        Dim safeName As String = Path.GetFileName(fileName)
        For Each invalidCharacter As Char In Path.GetInvalidFileNameChars()
            safeName = safeName.Replace(invalidCharacter, "_"c)
        Next
        Return safeName
    End Function

    Private Shared Sub Log(logger As Action(Of String), message As String)
        If logger IsNot Nothing Then
            Try
                ' Logger exceptions are swallowed so logging can never abort an update step.
                logger(message)
            Catch
            End Try
        End If
    End Sub
End Class
