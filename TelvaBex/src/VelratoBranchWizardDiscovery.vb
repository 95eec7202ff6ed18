Imports System.IO

''' <summary>
''' Discovery and decision logic for the branch wizard: finding the copy,
''' link and installer files on removable drives, choosing folders, and
''' suggesting the role of a machine.
''' </summary>
''' <remarks>
''' <para>
''' Every member is Shared. The drive roots and the desktop folder can be
''' overridden, so the logic can be exercised without touching a real drive.
''' </para>
''' </remarks>
Public NotInheritable Class VelratoBranchWizardDiscovery

    ''' <summary>The pattern of the restored backup copies the company computer makes.</summary>
    Public Const CopyFilePattern As String = "*_VelratoBranchCopy_*.bak"

    ''' <summary>The pattern of the link files the company computer makes.</summary>
    Public Const LinkFilePattern As String = "*.silabranch"

    ''' <summary>The folder name used for the optional second backup copy.</summary>
    Public Const SecondBackupFolderName As String = "VelratoBranchBackup"

    ''' <summary>The well-known names a SQL Server installer file can carry.</summary>
    Private Shared ReadOnly InstallerPatterns() As String = New String() _
        {"SQLEXPR*.exe", "SQLEXPRADV*.exe", "SQL*Express*.exe", "SQLServer*Express*.exe"}

    ''' <summary>
    ''' When not <c>Nothing</c> the drive roots to search; set by tests so
    ''' they never touch a real drive. Leave <c>Nothing</c> in production
    ''' and the removable drives found on this machine are used.
    ''' </summary>
    Public Shared Property RootsOverride As IList(Of String) = Nothing

    ''' <summary>
    ''' When not blank, the desktop folder used when no removable drive is
    ''' present. Set by tests so they never read the real desktop.
    ''' </summary>
    Public Shared Property DesktopOverride As String = String.Empty

    Private Sub New()
        ' static only
    End Sub

    ''' <summary>
    ''' The removable drives on this machine, as their root folders. When
    ''' <see cref="RootsOverride"/> is set it is used instead, so a test
    ''' never touches a real drive. Never throws.
    ''' </summary>
    Public Shared Function RemovableRoots() As List(Of String)
        ' A copy is returned, so a caller changing the list cannot alter RootsOverride.
        If RootsOverride IsNot Nothing Then Return New List(Of String)(RootsOverride)
        Dim roots As New List(Of String)()
        Try
            For Each drive As DriveInfo In DriveInfo.GetDrives()
                Try
                    ' AndAlso queries IsReady only for removable drives. A removable drive with no
                    ' media present is skipped.
                    If drive.DriveType = DriveType.Removable AndAlso drive.IsReady Then
                        roots.Add(drive.RootDirectory.FullName)
                    End If
                Catch ex As IOException
                    ' A drive that cannot be read is not a problem -- step over it.
                Catch ex As UnauthorizedAccessException
                End Try
            Next
        Catch ex As IOException
        Catch ex As UnauthorizedAccessException
        End Try
        Return roots
    End Function

    ''' <summary>
    ''' Every file matching <paramref name="pattern"/> found directly in, or
    ''' one folder level under, each of the removable drives
    ''' (<paramref name="roots"/>, or the roots from
    ''' <see cref="RemovableRoots"/> when <c>Nothing</c>). Newest first.
    ''' Never throws.
    ''' </summary>
    Public Shared Function FindFiles(ByVal pattern As String, Optional ByVal roots As IList(Of String) = Nothing) As List(Of String)
        Dim found As New List(Of FileInfo)()
        ' An empty root list gives an empty result. Duplicate roots give duplicate paths.
        For Each root As String In If(roots, RemovableRoots())
            Try
                ' A root that no longer exists, such as an unplugged stick, is skipped quietly.
                If Not Directory.Exists(root) Then Continue For
                ' Two levels deep is enough: the drive itself and its first
                ' folders. There is no value in walking a whole memory stick.
                Dim folders As New List(Of String) From {root}
                Try
                    ' If the subfolders cannot be listed, the root itself is still searched.
                    folders.AddRange(Directory.GetDirectories(root))
                Catch ex As IOException
                Catch ex As UnauthorizedAccessException
                End Try
                For Each folder As String In folders
                    ' Each folder has its own catch, so one unreadable folder does not drop the
                    ' files found elsewhere.
                    Try
                        For Each file As String In Directory.GetFiles(folder, pattern)
                            found.Add(New FileInfo(file))
                        Next
                    Catch ex As IOException
                    Catch ex As UnauthorizedAccessException
                    End Try
                Next
            Catch ex As IOException
            Catch ex As UnauthorizedAccessException
            End Try
        Next
        ' The sort is stable, so files with equal write times keep their discovery order.
        Return found.OrderByDescending(Function(f) f.LastWriteTimeUtc).Select(Function(f) f.FullName).ToList()
    End Function

    ''' <summary>The full path of the newest copy file, or an empty string.</summary>
    Public Shared Function FindCopyFile(Optional ByVal roots As IList(Of String) = Nothing) As String
        Return If(FindFiles(CopyFilePattern, roots).FirstOrDefault(), String.Empty)
    End Function

    ''' <summary>The full path of the newest link file, or an empty string.</summary>
    Public Shared Function FindLinkFile(Optional ByVal roots As IList(Of String) = Nothing) As String
        Return If(FindFiles(LinkFilePattern, roots).FirstOrDefault(), String.Empty)
    End Function

    ''' <summary>
    ''' The full path of a SQL Server installer found on a removable drive,
    ''' or an empty string when none is present.
    ''' </summary>
    Public Shared Function FindSqlInstaller(Optional ByVal roots As IList(Of String) = Nothing) As String
        ' Patterns are tried in array order. A match for an earlier pattern wins over a newer file
        ' that matches only a later one.
        For Each pattern As String In InstallerPatterns
            For Each candidate As String In FindFiles(pattern, roots)
                ' A candidate is returned only when DescribeInstallerFile gives an empty string
                ' for it. Otherwise the search moves on.
                If VelratoBranchServerMachine.DescribeInstallerFile(candidate) = String.Empty Then Return candidate
            Next
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' The folder all wizard files are saved to and read from: the first
    ''' removable drive that exists (or <paramref name="roots"/>), else the
    ''' desktop. Never throws.
    ''' </summary>
    Public Shared Function SaveFolder(Optional ByVal roots As IList(Of String) = Nothing) As String
        ' Only the first root that still exists is used. The desktop is consulted only when no
        ' root exists, and DesktopOverride is checked before the real desktop.
        Dim drive As String = If(roots, RemovableRoots()).FirstOrDefault(Function(r) Directory.Exists(r))
        If Not String.IsNullOrEmpty(drive) Then Return drive
        If Not String.IsNullOrEmpty(DesktopOverride) Then Return DesktopOverride
        Return Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
    End Function

    ''' <summary>
    ''' Suggests where the optional second backup copy should be kept: a
    ''' folder on another fixed drive of this machine with room, or, when
    ''' none has room, a folder on a removable drive. An empty string means
    ''' there is nowhere to suggest. Never throws, and writes nothing.
    ''' </summary>
    Public Shared Function SuggestSecondBackupPlace(Optional ByVal roots As IList(Of String) = Nothing) As String
        Try
            ' When either override is set, fixed drives are never scanned, so a test never sees
            ' the real disks of the machine.
            If RootsOverride Is Nothing AndAlso roots Is Nothing Then
                Dim systemRoot As String = Path.GetPathRoot(Environment.SystemDirectory)
                For Each drive As DriveInfo In DriveInfo.GetDrives()
                    Try
                        ' The system drive is never suggested. The first other ready fixed drive
                        ' in GetDrives order with enough room wins.
                        If drive.DriveType = DriveType.Fixed AndAlso drive.IsReady _
                           AndAlso Not String.Equals(drive.RootDirectory.FullName, systemRoot, StringComparison.OrdinalIgnoreCase) _
                           AndAlso drive.AvailableFreeSpace > CLng(5) * 1024 * 1024 * 1024 Then
                            Return Path.Combine(drive.RootDirectory.FullName, SecondBackupFolderName)
                        End If
                    Catch ex As IOException
                    Catch ex As UnauthorizedAccessException
                    End Try
                Next
            End If
        Catch ex As IOException
        Catch ex As UnauthorizedAccessException
        End Try
        ' This is the fallback when no fixed drive qualified. With no existing root the answer is
        ' the empty string.
        Dim removable As String = If(roots, RemovableRoots()).FirstOrDefault(Function(r) Directory.Exists(r))
        Return If(String.IsNullOrEmpty(removable), String.Empty, Path.Combine(removable, SecondBackupFolderName))
    End Function

    ''' <summary>
    ''' Which role a branch machine most plausibly plays.
    ''' </summary>
    Public Enum SuggestedRole
        ''' <summary>The company computer.</summary>
        Company = 1
        ''' <summary>The branch server.</summary>
        BranchServer = 2
        ''' <summary>A branch computer.</summary>
        BranchPc = 3
    End Enum

    ''' <summary>
    ''' Which role a branch machine most plausibly plays, decided from the
    ''' facts the wizard has gathered. Pure so it is fully testable.
    ''' </summary>
    Public Shared Function DecideRole(ByVal localEngineCount As Integer, ByVal hasBranchDatabase As Boolean, ByVal linkFileFound As Boolean) As SuggestedRole
        ' The order matters. An engine with the branch database means BranchServer even when a
        ' link file was found.
        If localEngineCount > 0 AndAlso hasBranchDatabase Then Return SuggestedRole.BranchServer
        ' With no local engine the role is always BranchPc. For example, count 2, no database and
        ' no link file gives Company, and so does a negative count with no link file.
        If linkFileFound OrElse localEngineCount = 0 Then Return SuggestedRole.BranchPc
        Return SuggestedRole.Company
    End Function

    ''' <summary>
    ''' The standard name for the link file the company computer writes on
    ''' the drive. Centralised so the naming is identical everywhere.
    ''' </summary>
    Public Shared Function LinkFileName() As String
        ' The extension must stay ".silabranch" so that FindLinkFile, through LinkFilePattern,
        ' finds the file written under this name.
        Return "ربط-خادم-الفرع.silabranch"
    End Function

    ''' <summary>A short, human-readable line describing one file: "name (size)".</summary>
    Public Shared Function Describe(ByVal file As String) As String
        Try
            ' A missing file raises FileNotFoundException, an IOException, so the answer falls
            ' back to the bare name.
            Return Path.GetFileName(file) & " (" & VelratoBranchServerMachine.Megabytes(New FileInfo(file).Length) & ")"
        Catch ex As IOException
            Return Path.GetFileName(file)
        Catch ex As UnauthorizedAccessException
            Return Path.GetFileName(file)
        End Try
    End Function

End Class
