Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>مكان حفظ مثبّت خادم سيلا ويب بعد تنزيله: <c>%LOCALAPPDATA%\Velrato Technology\Downloads\VelratoWebServer</c>،
''' بمجلد فرعي لكل نسخة وتجزئة. الشكل: <c>Downloads\VelratoWebServer\&lt;الإصدار&gt;\&lt;تجزئة sha256&gt;\VelratoWebServer-Setup.exe</c>،
''' ومعه ملف <c>latest.txt</c> يبيّن آخر نسخة حُفظت.</summary>
Friend NotInheritable Class VelratoWebServerDownloadCache

    ''' <summary>
    ''' The cache layout is Root\&lt;version&gt;\&lt;sha256&gt;\VelratoWebServer-Setup.exe, with
    ''' latest.txt directly under Root.
    ''' </summary>
    Friend Const SetupFileName As String = "VelratoWebServer-Setup.exe"
    Friend Const LatestFileName As String = "latest.txt"

    ''' <summary>يحلّ محل مجلد الجذر الافتراضي عند ضبطه.</summary>
    Friend Shared RootOverride As String

    Private Sub New()
    End Sub

    ''' <summary>يُرجع مجلد الجذر <c>%LOCALAPPDATA%\Velrato Technology\Downloads\VelratoWebServer</c>، أو مسار
    ''' <see cref="RootOverride"/> عند ضبطه.</summary>
    Public Shared Function Root() As String
        If Not String.IsNullOrEmpty(RootOverride) Then Return RootOverride
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Velrato Technology", "Downloads", "VelratoWebServer")
    End Function

    ''' <summary>يُرجع مجلد النسخة والتجزئة المذكورتين في info.</summary>
    Public Shared Function SetupFolder(info As SilaWebServerVersionInfo) As String
        Return Path.Combine(Root(), info.Version, info.Sha256)
    End Function

    ''' <summary>يُرجع المسار المتوقع لمثبّت سيلا ويب الموصوف في info.</summary>
    Public Shared Function SetupPath(info As SilaWebServerVersionInfo) As String
        Return Path.Combine(SetupFolder(info), SetupFileName)
    End Function

    ''' <summary>يفتح المثبّت المحفوظ للقراءة إن طابقت تجزئته وإصداره ما في info، وإلا يحذفه ويُرجع Nothing.
    ''' يُرجع Nothing أيضاً عند غياب الملف أو تعذر قراءته.</summary>
    Friend Shared Function TryOpenValid(info As SilaWebServerVersionInfo) As FileStream
        Dim setupFile = SetupPath(info)
        Try
            If Not File.Exists(setupFile) Then Return Nothing
            ' The file is opened with FileShare.Delete, so other code can still delete it while
            ' the caller holds the returned stream.
            Dim stream As New FileStream(setupFile, FileMode.Open, FileAccess.Read, FileShare.Read Or FileShare.Delete)
            Dim keep As Boolean = False
            Try
                ' If either check throws, keep stays False and the Finally disposes the stream.
                ' Only IOException and UnauthorizedAccessException are swallowed below; any other
                ' exception reaches the caller.
                keep = ShaMatches(stream, info.Sha256) AndAlso VersionMatches(setupFile, info.Version)
            Finally
                If Not keep Then stream.Dispose()
            End Try
            ' The caller owns and must dispose the returned stream. Hashing leaves its Position at
            ' the end, so reset it before reading.
            If keep Then Return stream
            ' A mismatched file is deleted so the next download can write a fresh copy to the same
            ' path.
            TryDelete(setupFile)
        Catch ex As IOException
        Catch ex As UnauthorizedAccessException
        End Try
        Return Nothing
    End Function

    Friend Shared Function ShaMatches(stream As Stream, expected As String) As Boolean
        ' The stream is rewound because it may already have been read; without this, ComputeHash
        ' would hash only the remainder.
        stream.Position = 0
        Using sha As SHA256 = SHA256.Create()
            ' BitConverter gives "AB-CD-..." form. Removing the dashes leaves 64 hex characters,
            ' compared ignoring case.
            Return String.Equals(BitConverter.ToString(sha.ComputeHash(stream)).Replace("-", ""), expected, StringComparison.OrdinalIgnoreCase)
        End Using
    End Function

    Friend Shared Function VersionMatches(file As String, expected As String) As Boolean
        ' When a test installer exit code is set, the file version check is skipped entirely.
        If VelratoWebServerDownloader.TestInstallerExitCode.HasValue Then Return True
        Dim info = FileVersionInfo.GetVersionInfo(file)
        Return VelratoWebServerDownloader.CompareVersions(String.Join(".", info.FileMajorPart, info.FileMinorPart, info.FileBuildPart, info.FilePrivatePart), expected) = 0
    End Function

    ''' <summary>يُنشئ مجلد النسخة والتجزئة ويُرجع مساره، أو نصاً فارغاً إن تعذر إنشاؤه.</summary>
    Friend Shared Function PrepareFolder(info As SilaWebServerVersionInfo) As String
        Try
            Dim folder = SetupFolder(info)
            Directory.CreateDirectory(folder)
            Return folder
        Catch ex As IOException
        Catch ex As UnauthorizedAccessException
        Catch ex As NotSupportedException
        End Try
        ' An empty string signals failure, so callers must check it before combining paths.
        Return ""
    End Function

    ''' <summary>ينقل <paramref name="partialPath"/> إلى موضع المثبّت، ثم يكتب <c>latest.txt</c>
    ''' ويحذف مجلدات النسخ الأخرى. يُرجع False عند خطأ في الملفات.</summary>
    Friend Shared Function Commit(partialPath As String, info As SilaWebServerVersionInfo) As Boolean
        Try
            Dim finalPath = SetupPath(info)
            ' File.Move throws if the destination exists, so any old copy is deleted first.
            If File.Exists(finalPath) Then
                File.Delete(finalPath)
            End If
            File.Move(partialPath, finalPath)
            ' latest.txt is written only after the move succeeds. It holds three LF-terminated
            ' lines (version, sha256, url), UTF-8 without BOM.
            File.WriteAllText(Path.Combine(Root(), LatestFileName), info.Version & vbLf & info.Sha256 & vbLf & info.Url & vbLf, New UTF8Encoding(False))
            ' Prune swallows its own IO errors, so Commit still returns True when pruning fails.
            Prune(info)
            Return True
        Catch ex As IOException
            Return False
        Catch ex As UnauthorizedAccessException
            Return False
        End Try
    End Function

    ''' <summary>يُرجع بيانات <c>latest.txt</c> في الجذر، أو Nothing عند غيابه أو تعذر قراءته.</summary>
    Friend Shared Function ReadLatest() As SilaWebServerVersionInfo
        Try
            Dim latestFile = Path.Combine(Root(), LatestFileName)
            If Not File.Exists(latestFile) Then Return Nothing
            Return VelratoWebServerDownloader.ParseVersionFile(File.ReadAllText(latestFile, Encoding.UTF8))
        Catch ex As IOException
        Catch ex As UnauthorizedAccessException
        End Try
        Return Nothing
    End Function

    ''' <summary>يحذف مجلدات النسخ الأخرى، ومجلدات التجزئات الأخرى للنسخة <paramref name="keep"/>،
    ''' فلا يبقى إلا المحفوظ حالياً.</summary>
    Private Shared Sub Prune(keep As SilaWebServerVersionInfo)
        Try
            For Each folders In Directory.GetDirectories(Root())
                Dim version = Path.GetFileName(folders)
                ' Only folders whose names are dotted versions are removed, so other folders under
                ' Root survive.
                If VelratoWebServerDownloader.IsDottedVersion(version) AndAlso Not String.Equals(version, keep.Version, StringComparison.Ordinal) Then VelratoWebServerPrepared.DeleteFolder(folders)
            Next
            For Each folders In Directory.GetDirectories(Path.Combine(Root(), keep.Version))
                ' Hash folder names are compared ignoring case, matching ShaMatches.
                If Not String.Equals(Path.GetFileName(folders), keep.Sha256, StringComparison.OrdinalIgnoreCase) Then VelratoWebServerPrepared.DeleteFolder(folders)
            Next
        Catch ex As IOException
        Catch ex As UnauthorizedAccessException
        End Try
    End Sub

    Private Shared Sub TryDelete(filePath As String)
        Try
            File.Delete(filePath)
        Catch ex As IOException
        Catch ex As UnauthorizedAccessException
        End Try
    End Sub

End Class
