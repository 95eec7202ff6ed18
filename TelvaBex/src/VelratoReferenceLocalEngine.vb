' Drives SQL Server Express LocalDB through its command-line tool and a SQL probe, reaching the
' registry, file system, process runner and SQL client only through a VelratoLocalEngineSeams
' object that each Core function takes as a parameter. Resolve reads LocalDB editions from both
' registry views and, when none has a tool, probes every other registered SQL Server instance.
' EnsureInstance finds the tool, lists instances, creates the named instance once, starts it,
' reads its pipe and connects. Stop and RemoveInstance reuse the same tool lookup and instance
' listing. Each outcome is mapped to a SilaLocalEngineCode with text from VelratoLocalEngineText.
Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' The embedded reference database engine: Microsoft SQL Server Express LocalDB. Resolve
''' reports which edition is installed and what the current state is; EnsureInstance creates
''' and starts the Velrato instance; Stop stops it; RemoveInstance removes only its own instance
''' and its own folders. Every outcome comes back as a typed code with a message; nothing
''' from here throws.
''' </summary>
Public NotInheritable Class VelratoReferenceLocalEngine
    ''' <summary>The fixed instance name: VelratoReference. Never the automatic instance
    ''' (MSSQLLocalDB).</summary>
    Public Const InstanceName As String = "VelratoReference"
    ''' <summary>The instance a newly installed runtime creates on its own; Velrato never uses it.</summary>
    Friend Const AutomaticInstanceName As String = "MSSQLLocalDB"
    ''' <summary>The instance tool, inside every LocalDB install of any edition.</summary>
    Friend Const ToolFileName As String = "SqlLocalDB.exe"

    ''' <summary>
    ''' EnsureInner trims this single value and accepts only "1". A server that answers with
    ''' anything else ends in VerifyFailed, even though the connection itself worked.
    ''' </summary>
    Private Const VerifyQuery As String = "SELECT CAST(SERVERPROPERTY('IsLocalDB') AS int)"
    ''' <summary>Probe for an existing SQL Server: the product version and whether it can
    ''' create a database, joined with "|" so a single probe reads both.</summary>
    Private Const CandidateQuery As String = "SELECT CAST(SERVERPROPERTY('ProductVersion') AS nvarchar(50)) + N'|' + CAST(ISNULL(HAS_PERMS_BY_NAME(NULL, NULL, 'CREATE ANY DATABASE'), 0) AS nvarchar(10))"

    ''' <summary>
    ''' The constructor is private and every member is Shared, so no object of this class is made.
    ''' Each public entry builds its own seams, and no state is kept between calls.
    ''' </summary>
    Private Sub New()
    End Sub

#Region " Public entry points "

    ''' <summary>Read-only readiness state: whether the component is installed, can be
    ''' installed, or whether another SQL Server on this machine could hold the reference.</summary>
    Public Shared Function Resolve(Optional ByVal companyDataSource As String = "", Optional ByVal token As Threading.CancellationToken = Nothing) As VelratoLocalEngineResolution
        Return ResolveCore(VelratoLocalEngineSeams.CreateReal(), companyDataSource, token)
    End Function

    ''' <summary>Creates Velrato's own instance the first time and starts it every time, then
    ''' connects to it and verifies that it is a LocalDB instance.</summary>
    Public Shared Function EnsureInstance(Optional ByVal token As Threading.CancellationToken = Nothing) As VelratoLocalEngineInstanceResult
        Return EnsureCore(VelratoLocalEngineSeams.CreateReal(), token)
    End Function

    ''' <summary>Stops the VelratoReference instance without removing the component or its data.</summary>
    Public Shared Function [Stop](Optional ByVal token As Threading.CancellationToken = Nothing) As VelratoLocalEngineResult
        Return StopCore(VelratoLocalEngineSeams.CreateReal(), token)
    End Function

    ''' <summary>Removes the VelratoReference instance and its data folder. A different name is
    ''' refused; no other argument reaches sqllocaldb delete.</summary>
    Public Shared Function RemoveInstance(ByVal expectedName As String, Optional ByVal token As Threading.CancellationToken = Nothing) As VelratoLocalEngineResult
        Return RemoveCore(VelratoLocalEngineSeams.CreateReal(), expectedName, token)
    End Function

    ''' <summary>The data folder (LocalDb\Data) where the reference database lives.</summary>
    Public Shared Function DatabaseFolder() As String
        Return DatabaseFolder(VelratoLocalEngineSeams.CreateReal())
    End Function
#End Region

#Region " Paths "

    ''' <summary>The local root (LocalAppData\Velrato Technology\ReferenceCopy, or
    ''' Options.RootFolder in the tests).</summary>
    Friend Shared Function DataRoot(ByVal seams As VelratoLocalEngineSeams) As String
        Dim rootFolder As String = If(String.IsNullOrEmpty(seams.Options.RootFolder),
            System.IO.Path.Combine(seams.Host.LocalAppData, "Velrato Technology", "ReferenceCopy"),
            seams.Options.RootFolder)
        Return rootFolder
    End Function

    ''' <summary>LocalDb\Data under the local root; the store of the reference database.</summary>
    Friend Shared Function DatabaseFolder(ByVal seams As VelratoLocalEngineSeams) As String
        ' RemoveCore passes DataRoot as the area for deleting this folder. The data folder can
        ' therefore be removed, but the root above it never is.
        Return System.IO.Path.Combine(DataRoot(seams), "LocalDb", "Data")
    End Function
#End Region

#Region " Resolve "

    ''' <summary>
    ''' A null or unparsable key becomes 0.0. It then sorts last in the newest-first order and gives
    ''' a MajorVersion of 0.
    ''' </summary>
    Private Shared Function ParseVersion(ByVal key As String) As Version
        Dim parsed As Version = Nothing
        If Version.TryParse(If(key, ""), parsed) Then Return parsed
        Return New Version(0, 0)
    End Function

    ''' <summary>Reads both registry views and merges them into LocalDB editions, newest
    ''' edition first.</summary>
    Friend Shared Function CollectLocalDb(ByVal seams As VelratoLocalEngineSeams) As List(Of VelratoLocalDbInfo)
        ' Both dictionaries are keyed by version text and ignore case. byVersion holds one info
        ' per edition across both registry views. apiPaths keeps every API folder from both views,
        ' so the tool search below can try each of them.
        Dim byVersion As New Dictionary(Of String, VelratoLocalDbInfo)(StringComparer.OrdinalIgnoreCase)
        Dim apiPaths As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)

        For Each useWow6432 As Boolean In {True, False}
            For Each record As LocalDbRegistryRecord In seams.Registry.LocalDbVersions(useWow6432)
                Dim versionKey As String = If(record.VersionKey, "").Trim()
                ' Only keys shaped like "15.0" or "11.0" are editions. Keys such as "15.0.2000" or
                ' words are skipped, and whitespace around the key is trimmed first.
                If Not Regex.IsMatch(versionKey, "^\d{1,3}\.\d{1,3}$") Then Continue For
                If Not byVersion.ContainsKey(versionKey) Then
                    byVersion(versionKey) = New VelratoLocalDbInfo() With {.Version = versionKey, .MajorVersion = ParseVersion(versionKey).Major}
                    apiPaths(versionKey) = New List(Of String)()
                End If
                Dim info As VelratoLocalDbInfo = byVersion(versionKey)
                ' The flag records which pass saw the edition. An edition listed in both passes
                ' ends with both flags set.
                If useWow6432 Then info.ClientKey64Present = True Else info.ClientKey32Present = True
                If Not String.IsNullOrWhiteSpace(record.InstanceApiPath) Then
                    apiPaths(versionKey).Add(record.InstanceApiPath.Trim())
                    ' The first view's folder is always taken; the other view only fills a gap.
                    If info.InstanceApiPath = "" OrElse useWow6432 Then info.InstanceApiPath = record.InstanceApiPath.Trim()
                End If
            Next
        Next

        For Each info As VelratoLocalDbInfo In byVersion.Values
            ' Bitness follows ClientKey64Present alone, which was set above during the useWow6432
            ' = True pass.
            info.Bitness = If(info.ClientKey64Present, "x64", "x86")
            Dim toolCandidates As New List(Of String)()
            For Each apiPath As String In apiPaths(info.Version)
                ' For an API path "...\150\LocalDB\Binn\x.dll", binnDirectory is
                ' "...\150\LocalDB\Binn" and the release folder two levels up is "...\150". That
                ' adds "...\150\Tools\Binn\SqlLocalDB.exe" and then
                ' "...\150\LocalDB\Binn\SqlLocalDB.exe". A path GetDirectoryName rejects with
                ' ArgumentException is skipped.
                Try
                    Dim binnDirectory As String = IO.Path.GetDirectoryName(apiPath)
                    If binnDirectory IsNot Nothing Then
                        ' The shared folder a SQL Server installation has
                        ' (Program Files\Microsoft SQL Server\160\Tools\Binn\SqlLocalDB.exe).
                        Dim releaseFolder As String = IO.Path.GetDirectoryName(IO.Path.GetDirectoryName(binnDirectory))
                        If releaseFolder IsNot Nothing Then
                            toolCandidates.Add(IO.Path.Combine(releaseFolder, "Tools", "Binn", ToolFileName))
                        End If
                        toolCandidates.Add(IO.Path.Combine(binnDirectory, ToolFileName))
                    End If
                Catch ex As ArgumentException
                End Try
            Next
            ' The known path of an installed SQL Server Tools folder too.
            For Each programFiles As String In seams.Host.ProgramFilesDirectories
                ' MajorVersion times ten gives the release folder name. For example, edition
                ' "15.0" has major 15, which gives "...\Microsoft SQL
                ' Server\150\Tools\Binn\SqlLocalDB.exe" under each Program Files folder the host
                ' reports.
                toolCandidates.Add(IO.Path.Combine(programFiles, "Microsoft SQL Server", (info.MajorVersion * 10).ToString(Globalization.CultureInfo.InvariantCulture), "Tools", "Binn", ToolFileName))
            Next
            ' The first candidate that exists wins, in the order the candidates were added. If
            ' none exists, ToolPath is not set here. The edition then counts as stale in
            ' ResolveCore and is passed over by FindTool.
            For Each candidate As String In toolCandidates
                If String.Equals(IO.Path.GetFileName(candidate), ToolFileName, StringComparison.OrdinalIgnoreCase) AndAlso seams.Host.FileExists(candidate) Then
                    info.ToolPath = candidate
                    Exit For
                End If
            Next
        Next

        ' Sorting by parsed Version rather than by text puts "16.0" before "9.0", whereas text
        ' order would put "9.0" first. FindTool and ResolveCore take the first entry with a tool,
        ' so this order decides which edition is used.
        Return byVersion.Values.OrderByDescending(Function(i) ParseVersion(i.Version)).ToList()
    End Function

    ''' <summary>Whether the instance is the company's own server on this machine, as named by
    ''' the company data source; such an instance never holds the reference.</summary>
    Friend Shared Function IsCompanyServer(ByVal serverInstance As String, ByVal companyDataSource As String, ByVal machineName As String) As Boolean
        ' Example: "tcp:MYPC\SQLEXPRESS,1433" loses "tcp:" and splits at the backslash into server
        ' "MYPC" and instance "SQLEXPRESS,1433". The port is then cut to leave "SQLEXPRESS". With
        ' machine name "MYPC", the result is True only for serverInstance "SQLEXPRESS".
        Dim data As String = If(companyDataSource, "").Trim()
        If data = "" Then Return False
        If data.StartsWith("tcp:", StringComparison.OrdinalIgnoreCase) Then data = data.Substring(4)
        Dim backslash As Integer = data.IndexOf("\"c)
        Dim server As String = If(backslash >= 0, data.Substring(0, backslash), data)
        Dim instance As String = If(backslash >= 0, data.Substring(backslash + 1), "")
        ' A port after a comma can follow either the server or the instance part. It is cut from
        ' both, so "localhost,1433" and ".\X,1433" both compare on names only.
        If server.IndexOf(","c) >= 0 Then server = server.Substring(0, server.IndexOf(","c))
        If instance.IndexOf(","c) >= 0 Then instance = instance.Substring(0, instance.IndexOf(","c))
        server = server.Trim()
        instance = instance.Trim()
        ' The server counts as this machine for ".", "(local)", "localhost", the loopback
        ' addresses, the machine name, or the machine name followed by a domain (for example
        ' "MYPC.corp.local").
        Dim toThisMachine As Boolean =
            server = "." OrElse server.Equals("(local)", StringComparison.OrdinalIgnoreCase) OrElse
            server.Equals("localhost", StringComparison.OrdinalIgnoreCase) OrElse
            server = "127.0.0.1" OrElse server = "::1" OrElse
            server.Equals(machineName, StringComparison.OrdinalIgnoreCase) OrElse
            server.StartsWith(machineName & ".", StringComparison.OrdinalIgnoreCase)
        If Not toThisMachine Then Return False
        ' With no instance part, the data source names the default instance, which is registered
        ' as MSSQLSERVER.
        If instance = "" Then Return String.Equals(serverInstance, "MSSQLSERVER", StringComparison.OrdinalIgnoreCase)
        Return String.Equals(serverInstance, instance, StringComparison.OrdinalIgnoreCase)
    End Function

    Friend Shared Function ResolveCore(ByVal seams As VelratoLocalEngineSeams, ByVal companyDataSource As String, ByVal token As Threading.CancellationToken) As VelratoLocalEngineResolution
        Dim resolution As New VelratoLocalEngineResolution()
        Try
            ' A request cancelled before any work returns Cancelled with Kind left unset and no
            ' candidates.
            If token.IsCancellationRequested Then
                resolution.Code = SilaLocalEngineCode.Cancelled
                resolution.Message = VelratoLocalEngineText.ForCode(SilaLocalEngineCode.Cancelled, 0)
                Return resolution
            End If

            Dim editions As List(Of VelratoLocalDbInfo) = CollectLocalDb(seams)
            ' Of the installed editions the newest with a tool is the component; editions
            ' without a tool are recorded, nothing is removed.
            For Each stale As VelratoLocalDbInfo In editions.Where(Function(i) i.ToolPath = "")
                resolution.StaleVersions.Add(stale.Version)
            Next
            ' The list is newest first, so this picks the newest edition that has a tool. FindTool
            ' uses the same rule, so Resolve reports the edition that EnsureInstance will use.
            Dim installed As VelratoLocalDbInfo = editions.FirstOrDefault(Function(i) i.ToolPath <> "")
            If installed IsNot Nothing Then
                resolution.Kind = SilaLocalEngineKind.LocalDb
                resolution.LocalDb = installed
                resolution.Message = "مكوّن قاعدة البيانات المحلية مثبت على هذا الجهاز."
                Return resolution
            End If

            ' Not installed yet.
            resolution.InstallDescription = "Microsoft SQL Server Express LocalDB (مكوّن قاعدة البيانات المحلية المجاني من مايكروسوفت)"
            ' A Nothing package means there is nothing to install. In that case InstallSizeBytes
            ' is left unset and the final message says nothing can be installed.
            Dim plannedPackage As VelratoLocalDbPackage = VelratoReferenceLocalEngineInstaller.PlannedPackage(seams)
            resolution.InstallerPublished = (plannedPackage IsNot Nothing)
            If plannedPackage IsNot Nothing Then resolution.InstallSizeBytes = plannedPackage.SizeBytes

            ' The set ignores case, so an instance listed in both registry views, even with
            ' different casing, is probed only once.
            Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each useWow6432 As Boolean In {True, False}
                For Each sqlInstance As SqlInstanceRecord In seams.Registry.SqlInstances(useWow6432)
                    Dim sqlName As String = If(sqlInstance.Name, "").Trim()
                    ' The pattern allows only letters, digits and _$#@-, up to 64 characters. A
                    ' name with ';', '=', spaces or quotes is skipped, so it cannot add keywords
                    ' to the connection string built below.
                    If Not Regex.IsMatch(sqlName, "^[A-Za-z0-9_$#@-]{1,64}$") Then Continue For
                    If seen.Add(sqlName) = False Then Continue For ' a name in both views repeats, one probe is enough
                    ' Cancellation is checked before every probe because each probe can wait up to
                    ' the probe connect timeout. A cancelled Resolve keeps the candidates found so
                    ' far.
                    If token.IsCancellationRequested Then
                        resolution.Code = SilaLocalEngineCode.Cancelled
                        resolution.Message = VelratoLocalEngineText.ForCode(SilaLocalEngineCode.Cancelled, 0)
                        Return resolution
                    End If
                    Dim candidate As New VelratoLocalSqlCandidate() With {
                        .InstanceName = sqlName,
                        .IsCompanyServer = IsCompanyServer(sqlName, companyDataSource, seams.Host.MachineName)}
                    ' The default instance is reached as "." and a named one as ".\name". Both
                    ' connect with Windows authentication on this machine.
                    Dim server As String = If(sqlName.Equals("MSSQLSERVER", StringComparison.OrdinalIgnoreCase),
                        ".",
                        ".\" & sqlName)
                    ' One probe: the product version and whether it can create a database.
                    Dim candidateInfo As LocalEngineSqlResult = seams.Probe.Query(
                        "Data Source=" & server & ";Integrated Security=True;Application Name=VelratoReferenceProbe",
                        CandidateQuery, seams.Options.ProbeConnectTimeoutSeconds, seams.Options.CommandTimeoutSeconds, token)
                    ' The probe returns "version|flag", for example "16.0.1000.6|1", which gives
                    ' ProductVersion "16.0.1000.6" and CanCreateDatabase True. A reply that does
                    ' not split into exactly two parts leaves the candidate connected but with no
                    ' version and no create right.
                    If candidateInfo.Connected Then
                        candidate.CanConnect = True
                        Dim parts As String() = candidateInfo.Value.Split("|"c)
                        If parts.Length = 2 Then
                            candidate.ProductVersion = parts(0)
                            candidate.CanCreateDatabase = (parts(1) = "1")
                        End If
                    End If
                    ' Every valid, distinct instance is added, including those that could not be
                    ' reached; those keep CanConnect False.
                    resolution.Candidates.Add(candidate)
                Next
            Next

            ' Among the SQL servers already on this machine, only the ones that can create a
            ' database will do; a company server never counts.
            If resolution.Candidates.Where(Function(c) c.CanCreateDatabase AndAlso Not c.IsCompanyServer).ToList().Count > 0 Then
                resolution.Kind = SilaLocalEngineKind.ExistingInstance
                resolution.Message = "مكوّن قاعدة البيانات المحلية غير مثبت، وعلى هذا الجهاز قاعدة بيانات مثبتة من قبل يمكن أن يُحفظ فيها المرجع إن اختار المدير ذلك."
                Return resolution
            End If
            ' This flag marks the case where company servers were the only instances able to hold
            ' the reference.
            resolution.OnlyCompanyServerUsable = resolution.Candidates.Any(Function(c) c.CanCreateDatabase AndAlso c.IsCompanyServer)
            resolution.Kind = SilaLocalEngineKind.NeedsInstall
            ' The message depends only on whether a package is published. A NeedsInstall result
            ' without a package tells the user nothing can be installed here.
            resolution.Message = If(resolution.InstallerPublished,
                "مكوّن قاعدة البيانات المحلية غير مثبت؛ يُثبَّت مرة واحدة بموافقة واحدة من ويندوز.",
                "مكوّن قاعدة البيانات المحلية غير مثبت، ولا يتوفر لهذا الجهاز ما يُثبَّت. تواصل مع دعم alronor.")
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException AndAlso Not TypeOf ex Is StackOverflowException
            resolution.Code = SilaLocalEngineCode.Failed
            resolution.Message = VelratoLocalEngineText.ForCode(SilaLocalEngineCode.Failed, 0)
        End Try
        Return resolution
    End Function
#End Region

#Region " Form Velrato's instance "

    ''' <summary>The name of the Velrato instance, VelratoReference; the option is only for the
    ''' tests that need another name.</summary>
    Friend Shared Function InstanceNameOf(ByVal seams As VelratoLocalEngineSeams) As String
        ' The option is used only if it starts with a letter, holds at most 40 letters, digits or
        ' underscores, and is not MSSQLLocalDB in any casing. For example, "Test_1" is used, while
        ' "mssqllocaldb", "1abc" or Nothing fall back to VelratoReference.
        Dim optionName As String = seams.Options.InstanceName
        If optionName IsNot Nothing AndAlso
           Regex.IsMatch(optionName, "^[A-Za-z][A-Za-z0-9_]{0,39}$") AndAlso
           Not String.Equals(optionName, AutomaticInstanceName, StringComparison.OrdinalIgnoreCase) Then
            Return optionName
        End If
        Return InstanceName
    End Function

    Private Shared Function Quote(ByVal name As String) As String
        ' Names reaching this function come from InstanceNameOf, whose pattern forbids quote
        ' characters, so wrapping the name in double quotes gives one intact tool argument.
        Return """" & name & """"
    End Function

    ''' <summary>
    ''' The checks go in order: cancelled, then timed out, then start failed, then a nonzero exit.
    ''' Only the first that applies sets the code. A run that passes all of them returns Nothing,
    ''' which every caller reads as "go on".
    ''' </summary>
    Private Shared Function ToolFailure(ByVal run As LocalEngineRunResult, ByVal stage As String) As VelratoLocalEngineResult
        Dim code As Nullable(Of SilaLocalEngineCode) = Nothing
        If run.Cancelled Then
            code = SilaLocalEngineCode.Cancelled
        ElseIf run.TimedOut Then
            code = SilaLocalEngineCode.ToolTimeout
        ElseIf run.StartFailed Then
            code = SilaLocalEngineCode.ToolMissing
        ElseIf run.ExitCode <> 0 Then
            code = SilaLocalEngineCode.ToolFailed
        End If
        If code Is Nothing Then Return Nothing
        ' Detail holds the stage, the exit code and at most the first 200 characters of trimmed
        ' stderr. A Nothing stderr compares equal to "" in Visual Basic and adds nothing.
        Return New VelratoLocalEngineResult() With {
            .Ok = False,
            .Code = code.Value,
            .Message = VelratoLocalEngineText.ForCode(code.Value, run.ExitCode),
            .Detail = stage & " exit=" & run.ExitCode.ToString(Globalization.CultureInfo.InvariantCulture) & If(run.StdErr <> "", " " & Left(run.StdErr.Trim(), 200), "")}
    End Function

    ''' <summary>
    ''' This is the Cancelled result for Stop and Remove. EnsureInstance uses Fail instead, because
    ''' it returns the instance result type.
    ''' </summary>
    Private Shared Function Cancelled() As VelratoLocalEngineResult
        Return New VelratoLocalEngineResult() With {.Ok = False, .Code = SilaLocalEngineCode.Cancelled, .Message = VelratoLocalEngineText.ForCode(SilaLocalEngineCode.Cancelled, 0)}
    End Function

    Friend Shared Function ExtractPipe(ByVal text As String) As String
        ' The match starts at "np:\\.\pipe\" and runs to the next whitespace. Text without that
        ' prefix, including Nothing, gives "", which callers treat as "no pipe".
        Dim match As Match = Regex.Match(If(text, ""), "np:\\\\\.\\pipe\\\S+")
        If Not match.Success Then Return ""
        Return match.Value
    End Function

    Private Shared Function ListNames(ByVal seams As VelratoLocalEngineSeams,
            ByVal tool As String, ByVal token As Threading.CancellationToken,
            ByRef names As HashSet(Of String)) As VelratoLocalEngineResult
        ' names is always assigned, so even on failure the caller gets an empty set and not
        ' Nothing. On success Nothing is returned.
        names = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim run As LocalEngineRunResult = seams.Runner.Run(tool, "info", seams.Options.ToolTimeoutMilliseconds, token)
        Dim failure As VelratoLocalEngineResult = ToolFailure(run, "info")
        If failure IsNot Nothing Then Return failure
        ' "info" without an argument prints one instance name per line. Both CR and LF split the
        ' lines, blank lines are dropped, and the set ignores case, so matching a name does not
        ' depend on its casing.
        For Each line As String In If(run.StdOut, "").Split(New Char() {ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            Dim name As String = line.Trim()
            If name <> "" Then names.Add(name)
        Next
        Return Nothing
    End Function

    Private Shared Function PipeOfInstance(ByVal seams As VelratoLocalEngineSeams, ByVal tool As String, ByVal name As String, ByVal token As Threading.CancellationToken, ByRef failure As VelratoLocalEngineResult) As String
        ' "info name" prints that instance's details. An empty result with no failure means the
        ' output held no pipe, which StopCore reads as "not running".
        Dim run As LocalEngineRunResult = seams.Runner.Run(tool, "info " & Quote(name), seams.Options.ToolTimeoutMilliseconds, token)
        failure = ToolFailure(run, "info " & name)
        If failure IsNot Nothing Then Return ""
        Return ExtractPipe(run.StdOut)
    End Function

    Private Shared Function FindTool(ByVal seams As VelratoLocalEngineSeams, ByRef info As VelratoLocalDbInfo) As VelratoLocalEngineResult
        ' The newest edition with a tool is chosen. If there is none, ToolMissing is returned when
        ' some edition is registered and NotInstalled when none is, and info stays Nothing.
        Dim editions As List(Of VelratoLocalDbInfo) = CollectLocalDb(seams)
        info = editions.FirstOrDefault(Function(i) i.ToolPath <> "")
        If info IsNot Nothing Then Return Nothing
        Dim code As SilaLocalEngineCode = If(editions.Any(), SilaLocalEngineCode.ToolMissing, SilaLocalEngineCode.NotInstalled)
        Return New VelratoLocalEngineResult() With {.Ok = False, .Code = code, .Message = VelratoLocalEngineText.ForCode(code, 0)}
    End Function

    Friend Shared Function EnsureCore(ByVal seams As VelratoLocalEngineSeams, ByVal token As Threading.CancellationToken) As VelratoLocalEngineInstanceResult
        Try
            ' Any exception other than out-of-memory or stack overflow becomes Failed. Detail
            ' carries only the exception type name.
            Return EnsureInner(seams, token)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException AndAlso Not TypeOf ex Is StackOverflowException
            Return New VelratoLocalEngineInstanceResult() With {
                .Ok = False,
                .Code = SilaLocalEngineCode.Failed,
                .Message = VelratoLocalEngineText.ForCode(SilaLocalEngineCode.Failed, 0),
                .Detail = ex.GetType().Name}
        End Try
    End Function

    ''' <summary>
    ''' The message is always built with exit code 0. Any exit code or tool output goes into detail
    ''' instead.
    ''' </summary>
    Private Shared Function Fail(ByVal code As SilaLocalEngineCode, ByVal detail As String) As VelratoLocalEngineInstanceResult
        Return New VelratoLocalEngineInstanceResult() With {
            .Ok = False,
            .Code = code,
            .Message = VelratoLocalEngineText.ForCode(code, 0),
            .Detail = detail}
    End Function

    ''' <summary>
    ''' This copies a tool or lookup failure into the instance result type, keeping its code,
    ''' message and detail unchanged.
    ''' </summary>
    Private Shared Function FromFailure(ByVal failure As VelratoLocalEngineResult) As VelratoLocalEngineInstanceResult
        Return New VelratoLocalEngineInstanceResult() With {
            .Ok = False,
            .Code = failure.Code,
            .Message = failure.Message,
            .Detail = failure.Detail}
    End Function

    Private Shared Function EnsureInner(ByVal seams As VelratoLocalEngineSeams, ByVal token As Threading.CancellationToken) As VelratoLocalEngineInstanceResult
        ' Cancellation is checked before each step that runs the tool: before the lookup, before
        ' the create and before the start.
        If token.IsCancellationRequested Then Return Fail(SilaLocalEngineCode.Cancelled, "")
        Dim info As VelratoLocalDbInfo = Nothing
        Dim findFailure As VelratoLocalEngineResult = FindTool(seams, info)
        If findFailure IsNot Nothing Then Return FromFailure(findFailure)
        Dim tool As String = info.ToolPath
        Dim name As String = InstanceNameOf(seams)
        Dim timeout As Integer = seams.Options.ToolTimeoutMilliseconds
        Dim names As HashSet(Of String) = Nothing
        Dim listFailure As VelratoLocalEngineResult = ListNames(seams, tool, token, names)
        If listFailure IsNot Nothing Then Return FromFailure(listFailure)

        ' The instance is created only when "info" does not list it. The installed edition's
        ' version text is passed, for example create "VelratoReference" 15.0.
        If Not names.Contains(name) Then
            If token.IsCancellationRequested Then Return Fail(SilaLocalEngineCode.Cancelled, "")
            ' First time: create Velrato's own instance on the installed version.
            Dim createFailure As VelratoLocalEngineResult = ToolFailure(seams.Runner.Run(tool, "create " & Quote(name) & " " & info.Version, timeout, token), "create")
            If createFailure IsNot Nothing Then Return FromFailure(createFailure)
        End If

        If token.IsCancellationRequested Then Return Fail(SilaLocalEngineCode.Cancelled, "")
        ' Start (idempotent, also when it is already running).
        Dim start As LocalEngineRunResult = seams.Runner.Run(tool, "start " & Quote(name), timeout, token)
        Dim startFailure As VelratoLocalEngineResult = ToolFailure(start, "start")
        If startFailure IsNot Nothing Then Return FromFailure(startFailure)

        ' On every start the pipe is read again: it can change between starts.
        Dim pipe As String = ExtractPipe(start.StdOut)
        ' When the start output holds no pipe, a separate "info name" call is tried. Without a
        ' pipe after both, the result is NotStarted, with up to 200 characters of the start output
        ' in detail.
        If pipe = "" Then
            Dim infoFailure As VelratoLocalEngineResult = Nothing
            pipe = PipeOfInstance(seams, tool, name, token, infoFailure)
            If infoFailure IsNot Nothing Then Return FromFailure(infoFailure)
        End If
        If pipe = "" Then Return Fail(SilaLocalEngineCode.NotStarted, "no pipe after start; tool said: " & Left(If(start.StdOut, "").Trim(), 200))

        ' First the (localdb) form; if that fails, start again and connect through the pipe.
        Dim extra As String = ";Integrated Security=True;Connect Timeout=" & seams.Options.ConnectTimeoutSeconds.ToString(
            Globalization.CultureInfo.InvariantCulture) & ";Application Name=VelratoReference"
        ' The first attempt uses the "(localdb)\name" form with ConnectAttempts tries.
        Dim connectionString As String = "Data Source=(localdb)\" & name & extra
        Dim fellBackToRuntime As Boolean = False
        Dim userCancelled As Boolean = False
        Dim connection As LocalEngineSqlResult = TryConnect(seams, connectionString, seams.Options.ConnectAttempts, token, fellBackToRuntime, userCancelled)
        If userCancelled Then Return Fail(SilaLocalEngineCode.Cancelled, "")
        Dim via As String = "localdb"
        ' If the localdb form did not connect, the instance is started again and its current pipe
        ' is read. The connection string is then rebuilt on that pipe, and Via becomes "pipe".
        If connection Is Nothing OrElse Not connection.Connected Then
            Dim restart As LocalEngineRunResult = seams.Runner.Run(tool, "start " & Quote(name), timeout, token)
            Dim restartFailure As VelratoLocalEngineResult = ToolFailure(restart, "start")
            If restartFailure IsNot Nothing Then Return FromFailure(restartFailure)
            Dim restartPipe As String = ExtractPipe(restart.StdOut)
            If restartPipe = "" Then
                Dim infoFailure As VelratoLocalEngineResult = Nothing
                restartPipe = PipeOfInstance(seams, tool, name, token, infoFailure)
                If infoFailure IsNot Nothing Then Return FromFailure(infoFailure)
            End If
            If restartPipe = "" Then Return Fail(SilaLocalEngineCode.ConnectFailed, "no pipe name; localdb form: " & If(connection Is Nothing, "", connection.Message))
            pipe = restartPipe
            connectionString = "Data Source=" & pipe & extra
            Dim retryFellBack As Boolean = False
            ' The pipe attempt gets half of ConnectAttempts but never fewer than two. For example,
            ' 5 gives 2, 8 gives 4, and 1 gives 0, which is raised to 2. retryFellBack is not
            ' read, so Detail reflects only the first attempt.
            connection = TryConnect(seams, connectionString, Math.Max(2, seams.Options.ConnectAttempts \ 2), token, retryFellBack, userCancelled)
            If userCancelled Then Return Fail(SilaLocalEngineCode.Cancelled, "")
            via = "pipe"
        End If
        ' The caller must get both a live connection and the IsLocalDB value "1". Otherwise the
        ' result is ConnectFailed or VerifyFailed, with the client message or the value in detail.
        If connection Is Nothing OrElse Not connection.Connected Then Return Fail(SilaLocalEngineCode.ConnectFailed, "connect: " & If(connection Is Nothing, "", connection.Message))
        If connection.Value.Trim() <> "1" Then Return Fail(SilaLocalEngineCode.VerifyFailed, "IsLocalDB=" & connection.Value)

        ' ConnectionString is the form that actually connected. PipeName is set even when Via is
        ' "localdb", and then holds the pipe read after the first start.
        Return New VelratoLocalEngineInstanceResult() With {
            .Ok = True,
            .Code = SilaLocalEngineCode.Ok,
            .Message = VelratoLocalEngineText.ForCode(SilaLocalEngineCode.Ok, 0),
            .ConnectionString = connectionString,
            .Via = via,
            .PipeName = pipe,
            .InstanceName = name,
            .LocalDbVersion = info.Version,
            .Detail = "via=" & via & If(fellBackToRuntime, " (client runtime not found)", "")}
    End Function

    ''' <summary>
    ''' The ByRef flags are only ever set to True here, so callers pass them in as False. Nothing is
    ''' returned only on cancellation.
    ''' </summary>
    Private Shared Function TryConnect(ByVal seams As VelratoLocalEngineSeams, ByVal connectionString As String, ByVal attempts As Integer, ByVal token As Threading.CancellationToken, ByRef runtimeNotFound As Boolean, ByRef wasCancelled As Boolean) As LocalEngineSqlResult
        Dim last As LocalEngineSqlResult = Nothing
        For i As Integer = 1 To Math.Max(1, attempts)
            If token.IsCancellationRequested Then
                wasCancelled = True
                Return Nothing
            End If
            last = seams.Probe.Query(connectionString, VerifyQuery,
                seams.Options.ConnectTimeoutSeconds, seams.Options.CommandTimeoutSeconds, token)
            If last.Connected Then Return last
            ' Error number 52, or a client message that mentions LocalDB, stops retrying at once.
            ' The attempt is flagged so EnsureInner can move to the pipe route.
            If last.ErrorNumber = 52 OrElse last.Message.IndexOf("LocalDB", StringComparison.OrdinalIgnoreCase) >= 0 Then
                runtimeNotFound = True
                Return last
            End If
            ' The delay comes between attempts, never after the last. A WaitOrCancel that returns
            ' False counts as cancellation.
            If i < attempts AndAlso Not seams.Host.WaitOrCancel(seams.Options.RetryDelayMilliseconds, token) Then
                wasCancelled = True
                Return Nothing
            End If
        Next
        ' After the last attempt, the last failed result is returned so its message can reach the
        ' caller's detail.
        Return last
    End Function
#End Region

#Region " Stop "

    ''' <summary>
    ''' Success for Stop and Remove, with Ok set to True and code Ok.
    ''' </summary>
    Private Shared Function OkResult(ByVal message As String) As VelratoLocalEngineResult
        Return New VelratoLocalEngineResult() With {.Ok = True, .Code = SilaLocalEngineCode.Ok, .Message = message}
    End Function

    Friend Shared Function StopCore(ByVal seams As VelratoLocalEngineSeams, ByVal token As Threading.CancellationToken) As VelratoLocalEngineResult
        Try
            Dim localInfo As VelratoLocalDbInfo = Nothing
            Dim findFailure As VelratoLocalEngineResult = FindTool(seams, localInfo)
            If findFailure IsNot Nothing Then
                ' With no LocalDB edition registered, there is nothing to stop, so the result is
                ' success. ToolMissing is still returned as a failure.
                If findFailure.Code = SilaLocalEngineCode.NotInstalled Then Return OkResult(VelratoLocalEngineText.ForCode(SilaLocalEngineCode.Ok, 0))
                Return findFailure
            End If
            If token.IsCancellationRequested Then Return Cancelled()

            Dim name As String = InstanceNameOf(seams)
            Dim names As HashSet(Of String) = Nothing
            Dim listFailure As VelratoLocalEngineResult = ListNames(seams, localInfo.ToolPath, token, names)
            If listFailure IsNot Nothing Then Return listFailure
            ' An instance that "info" does not list counts as already stopped and is reported as
            ' success.
            If Not names.Contains(name) Then Return OkResult(VelratoLocalEngineText.ForCode(SilaLocalEngineCode.Ok, 0))

            Dim stopFailure As VelratoLocalEngineResult = ToolFailure(seams.Runner.Run(localInfo.ToolPath, "stop " & Quote(name), seams.Options.ToolTimeoutMilliseconds, token), "stop")
            If stopFailure IsNot Nothing Then Return stopFailure
            ' An instance that still has a pipe after the stop is still running: no success.
            Dim infoFailure As VelratoLocalEngineResult = Nothing
            ' A nonzero stop exit has already failed above. Here a pipe still reported by "info
            ' name" means the instance runs on, and the result is ToolFailed.
            Dim pipe As String = PipeOfInstance(seams, localInfo.ToolPath, name, token, infoFailure)
            If infoFailure IsNot Nothing Then Return infoFailure
            If pipe <> "" Then
                Return New VelratoLocalEngineResult() With {.Ok = False, .Code = SilaLocalEngineCode.ToolFailed, .Message = VelratoLocalEngineText.ForCode(SilaLocalEngineCode.ToolFailed, 0), .Detail = "still running after stop"}
            End If
            Return OkResult("أُوقف مكوّن قاعدة البيانات المحلية.")
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException AndAlso Not TypeOf ex Is StackOverflowException
            Return New VelratoLocalEngineResult() With {.Ok = False, .Code = SilaLocalEngineCode.Failed, .Message = VelratoLocalEngineText.ForCode(SilaLocalEngineCode.Failed, 0), .Detail = ex.GetType().Name}
        End Try
    End Function
#End Region

#Region " Remove instance "

    Friend Shared Function RemoveCore(ByVal seams As VelratoLocalEngineSeams, ByVal expectedName As String, ByVal token As Threading.CancellationToken) As VelratoLocalEngineResult
        ' The comparison is Ordinal, so "velratoreference" is refused while "VelratoReference"
        ' passes. A Nothing expectedName is refused as well. The refusal happens before any tool
        ' lookup.
        Dim name As String = InstanceNameOf(seams)
        ' Guard: no argument but the protected name reaches the delete. A caller that
        ' expects another name is refused.
        If Not String.Equals(expectedName, name, StringComparison.Ordinal) Then
            Return New VelratoLocalEngineResult() With {.Ok = False, .Code = SilaLocalEngineCode.RefusedName, .Message = VelratoLocalEngineText.ForCode(SilaLocalEngineCode.RefusedName, 0), .Detail = "refused name"}
        End If

        Try
            Dim localInfo As VelratoLocalDbInfo = Nothing
            Dim findFailure As VelratoLocalEngineResult = FindTool(seams, localInfo)
            ' NotInstalled is not a failure here. localInfo then stays Nothing, the tool steps are
            ' skipped, and only the folders are removed.
            If findFailure IsNot Nothing AndAlso findFailure.Code <> SilaLocalEngineCode.NotInstalled Then Return findFailure

            If localInfo IsNot Nothing Then
                Dim tool As String = localInfo.ToolPath
                Dim timeout As Integer = seams.Options.ToolTimeoutMilliseconds
                If token.IsCancellationRequested Then Return Cancelled()
                Dim names As HashSet(Of String) = Nothing
                Dim listFailure As VelratoLocalEngineResult = ListNames(seams, tool, token, names)
                If listFailure IsNot Nothing Then Return listFailure
                ' The result of the first stop is not checked; the delete runs whatever the stop
                ' returned.
                If names.Contains(name) Then
                    ' First stop, then delete. A failed first delete may be because of
                    ' lingering processes: then stop again with -k and delete again.
                    seams.Runner.Run(tool, "stop " & Quote(name), timeout, token)
                    If token.IsCancellationRequested Then Return Cancelled()
                    Dim deleteRun As LocalEngineRunResult = seams.Runner.Run(tool, "delete " & Quote(name), timeout, token)
                    ' Only cancellation, timeout or a failed start stops the removal here. A
                    ' nonzero delete exit is not checked; the next listing decides whether the
                    ' instance is gone.
                    If deleteRun.Cancelled OrElse deleteRun.TimedOut OrElse deleteRun.StartFailed Then
                        Return ToolFailure(deleteRun, "delete")
                    End If
                    ' The list is read again after the delete. An instance still listed gets a
                    ' forced stop with -k and a second delete.
                    listFailure = ListNames(seams, tool, token, names)
                    If listFailure IsNot Nothing Then Return listFailure
                    If names.Contains(name) Then
                        seams.Runner.Run(tool, "stop " & Quote(name) & " -k", timeout, token)
                        deleteRun = seams.Runner.Run(tool, "delete " & Quote(name), timeout, token)
                        listFailure = ListNames(seams, tool, token, names)
                        If listFailure IsNot Nothing Then Return listFailure
                        ' Only if the instance is still listed after the second delete does the
                        ' removal fail. The message uses the exit code of that second delete.
                        If names.Contains(name) Then
                            Return New VelratoLocalEngineResult() With {.Ok = False, .Code = SilaLocalEngineCode.ToolFailed, .Message = VelratoLocalEngineText.ForCode(SilaLocalEngineCode.ToolFailed, deleteRun.ExitCode), .Detail = "delete exit=" & deleteRun.ExitCode.ToString(Globalization.CultureInfo.InvariantCulture) & " instance still listed"}
                        End If
                    End If
                End If
            End If

            ' After the deletion, remove the instance's own folder and the reference data
            ' folder; DeleteOwnFolder keeps each inside its area.
            DeleteOwnFolder(seams, System.IO.Path.Combine(seams.Host.LocalAppData, "Microsoft", "Microsoft SQL Server Local DB", "Instances", name), seams.Host.LocalAppData)
            ' The instance folder is checked against LocalAppData and the data folder against
            ' DataRoot. A folder that is missing, outside its area or a reparse point is left in
            ' place, and the removal still reports success.
            DeleteOwnFolder(seams, DatabaseFolder(seams), DataRoot(seams))

            Return OkResult("حُذف مرجع alronor من مكوّن قاعدة البيانات المحلية، ولم يُمس غيره.")
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException AndAlso Not TypeOf ex Is StackOverflowException
            Return New VelratoLocalEngineResult() With {.Ok = False, .Code = SilaLocalEngineCode.Failed, .Message = VelratoLocalEngineText.ForCode(SilaLocalEngineCode.Failed, 0), .Detail = ex.GetType().Name}
        End Try
    End Function

    ''' <summary>Removes a folder as a whole through the seam. A reparse point is not
    ''' followed, and the folder must lie inside the given area and not be the area itself.
    ''' A missing folder or an I/O failure is not an error.</summary>
    Private Shared Sub DeleteOwnFolder(ByVal seams As VelratoLocalEngineSeams, ByVal folder As String, ByVal mustBeInside As String)
        Try
            ' The area gets one trailing backslash, so only folders strictly inside it pass. For
            ' an area "C:\A\Local", the prefix is "C:\A\Local\". A sibling such as "C:\A\LocalX"
            ' fails the check, and so does "C:\A\Local" itself.
            Dim full As String = Path.GetFullPath(folder)
            Dim parent As String = Path.GetFullPath(mustBeInside).TrimEnd("\"c) & "\"
            If Not full.StartsWith(parent, StringComparison.OrdinalIgnoreCase) Then Return ' outside of the area: refused
            ' A missing folder and a reparse point are both skipped without error, so the link is
            ' never followed into another folder.
            If Not seams.Host.DirectoryExists(full) OrElse seams.Host.IsReparsePoint(full) Then Return
            ' IO, access, argument and not-supported exceptions from any of these steps are
            ' swallowed, so a folder that cannot be removed never turns the removal into a
            ' failure.
            seams.Host.DeleteDirectory(full)
        Catch ex As IOException
        Catch ex As UnauthorizedAccessException
        Catch ex As ArgumentException
        Catch ex As NotSupportedException
        End Try
    End Sub
#End Region

End Class
