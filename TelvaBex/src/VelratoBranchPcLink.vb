Imports System.Data.SqlClient

''' <summary>
''' Finds the local-copy address a branch PC should use and persists it.
'''
''' It reads four things from the company database in one round trip:
''' the local-copy register, the account&#39;s home branch, the account&#39;s
''' branch memberships and the branch names. It then decides which
''' branch this PC belongs to. When that branch has a usable register
''' entry, the entry&#39;s address is saved into a per-company-database
''' profile. A profile that marks this PC as the server PC is never
''' replaced.
''' </summary>
Public NotInheritable Class VelratoBranchPcLink

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns four result sets in this order: register, home branch, memberships, branch names. If
    ''' the register table is missing, it returns a single empty one-column set instead. A missing
    ''' user column, membership table or branch table gives a zero home branch or an empty set
    ''' rather than an error.
    ''' </summary>
    Public Const ReadSql As String =
        "IF OBJECT_ID(N'dbo.TblVelratoBranchLocalCopy',N'U') IS NULL BEGIN " &
        "SELECT CONVERT(int,0) BranchID WHERE 1=0; END ELSE BEGIN " &
        "EXEC sys.sp_executesql N'SELECT BranchID,ServerName,DatabaseName,MachineName,LoginName,LoginSecret,RegisteredUtc,LastRefreshUtc,ProgramVersion FROM dbo.TblVelratoBranchLocalCopy ORDER BY BranchID'; " &
        "IF COL_LENGTH(N'dbo.TblUser',N'BranchID') IS NULL SELECT CONVERT(bigint,0) HomeBranchID ELSE EXEC sys.sp_executesql N'SELECT CONVERT(bigint,ISNULL(BranchID,0)) HomeBranchID FROM dbo.TblUser WHERE UserNo=@u',N'@u bigint',@u=@user; " &
        "IF OBJECT_ID(N'dbo.TblUserBranch',N'U') IS NULL SELECT CONVERT(bigint,0) BranchID WHERE 1=0 ELSE EXEC sys.sp_executesql N'SELECT CONVERT(bigint,BranchID) BranchID FROM dbo.TblUserBranch WHERE UserNo=@u AND ISNULL(Del,0)=0',N'@u bigint',@u=@user; " &
        "IF OBJECT_ID(N'dbo.TblBranch',N'U') IS NULL SELECT CONVERT(bigint,0) BranchID,CONVERT(nvarchar(200),N'') BranchName WHERE 1=0 ELSE EXEC sys.sp_executesql N'SELECT CONVERT(bigint,BranchID) BranchID,CONVERT(nvarchar(200),BranchName) BranchName FROM dbo.TblBranch WHERE ISNULL(Del,0)=0'; END"

    ''' <summary>Test seam: override the load so tests never touch disk.</summary>
    Friend Shared TestLoad As Func(Of String, SilaBranchLocalProfile)
    ''' <summary>Test seam: override the save so tests never touch disk.</summary>
    Friend Shared TestSave As Action(Of SilaBranchLocalProfile, String)
    ''' <summary>Test seam: override the refresh note so tests never touch disk.</summary>
    Friend Shared TestNoteRefreshed As Action(Of String, DateTime)

    ''' <summary>
    ''' Pure decision of which branch this PC should adopt. With no
    ''' home branch and no memberships the session branch is used. A
    ''' single assigned branch always wins. Among several, the profile
    ''' branch, then the session branch, then the home branch is taken
    ''' when it is assigned. Otherwise the lowest assigned branch is taken.
    ''' </summary>
    Public Shared Function DecideBranch(profileBranchId As Long, sessionBranchId As Long,
                                        homeBranchId As Long, allowed As ICollection(Of Long)) As Long
        ' SortedSet drops duplicates and keeps ascending order, so First() is the lowest branch
        ' ID. Zero and negative IDs are never added.
        Dim [set] As New SortedSet(Of Long)
        If homeBranchId > 0 Then [set].Add(homeBranchId)
        If allowed IsNot Nothing Then
            For Each b In allowed
                If b > 0 Then [set].Add(b)
            Next
        End If
        ' A negative session ID becomes 0, which Adopt treats as no branch.
        If [set].Count = 0 Then Return Math.Max(0L, sessionBranchId)
        ' A single branch wins even over a different profile or session branch. For example, home
        ' 4 with no memberships gives 4.
        If [set].Count = 1 Then Return [set].First()
        ' Example: profile 0, session 5, home 3 and memberships {5, 3} give 5. With profile 3
        ' instead, the result is 3.
        If profileBranchId > 0 AndAlso [set].Contains(profileBranchId) Then Return profileBranchId
        If sessionBranchId > 0 AndAlso [set].Contains(sessionBranchId) Then Return sessionBranchId
        If homeBranchId > 0 AndAlso [set].Contains(homeBranchId) Then Return homeBranchId
        ' Reached when none of the three is assigned. For example, set {7, 9} with session 2 gives
        ' 7.
        Return [set].First()
    End Function

    ''' <summary>True when the profile must be (re)written.</summary>
    Public Shared Function NeedsSave(existing As SilaBranchLocalProfile, entry As VelratoBranchLocalCopyEntry) As Boolean
        ' An unusable entry never causes a write, whatever the stored profile holds.
        If Not VelratoBranchLocalCopyRegistry.IsUsable(entry) Then
            Return False
        ElseIf existing Is Nothing Then
            Return True
        ElseIf existing.IsServerPc Then
            ' A server PC profile is never replaced from the register.
            Return False
        Else
            ' Server and database compare case-insensitively, and login compares case-sensitively.
            ' Refresh time and login secret are not compared, so a change in either alone does not
            ' rewrite the profile.
            Return existing.BranchID <> entry.BranchID _
                OrElse Not String.Equals(existing.Server, entry.ServerName, StringComparison.OrdinalIgnoreCase) _
                OrElse Not String.Equals(existing.Database, entry.DatabaseName, StringComparison.OrdinalIgnoreCase) _
                OrElse Not String.Equals(existing.Login, entry.LoginName, StringComparison.Ordinal)
        End If
    End Function

    ''' <summary>Profile address derived from one register entry.</summary>
    Public Shared Function ProfileFor(companyDatabase As String, branchName As String,
                                      entry As VelratoBranchLocalCopyEntry) As SilaBranchLocalProfile
        ' Always marks the profile as not a server PC. RememberedIdentity is left for the caller
        ' to set.
        Return New SilaBranchLocalProfile With {
            .CompanyDatabase = companyDatabase,
            .Server = entry.ServerName,
            .Database = entry.DatabaseName,
            .Login = entry.LoginName,
            .BranchID = entry.BranchID,
            .BranchName = If(branchName, String.Empty),
            .IsServerPc = False,
            .LastRefreshUtc = entry.LastRefreshUtc
        }
    End Function

    ''' <summary>
    ''' Runs <see cref="Adopt"/> on a background task. Failures are only
    ''' traced.
    ''' </summary>
    Public Shared Sub AdoptInBackground(companyCs As String, companyDatabase As String,
                                        userNo As Long, sessionBranchId As Long)
        ' The task is not returned, so callers cannot wait for it or see its result.
        Task.Run(Sub()
                     Try
                         Adopt(companyCs, companyDatabase, userNo, sessionBranchId)
                     Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                         ' Only the exception type name is traced. OutOfMemoryException is not
                         ' caught here.
                         System.Diagnostics.Trace.WriteLine("Branch PC link: " & ex.GetType().Name)
                     End Try
                 End Sub)
    End Sub

    ''' <summary>
    ''' Reads the register, home branch, memberships and branch names
    ''' over the company connection and decides the branch. The chosen
    ''' branch&#39;s local-copy address is saved into the profile when it
    ''' differs from the stored one. When the address is the same, a
    ''' newer refresh time is noted. A read failure changes nothing.
    ''' </summary>
    Public Shared Function Adopt(companyCs As String, companyDatabase As String,
                                 userNo As Long, sessionBranchId As Long) As VelratoBranchPcLinkResult
        ' Blank inputs return "none" without opening a connection.
        If String.IsNullOrWhiteSpace(companyCs) OrElse String.IsNullOrWhiteSpace(companyDatabase) Then
            Return Made("none", 0, String.Empty)
        End If
        Try
            Dim entries As New List(Of VelratoBranchLocalCopyEntry)
            Dim homeBranchId As Long = 0
            Dim allowed As New List(Of Long)
            Dim branchNames As New Dictionary(Of Long, String)
            ' Timeouts are in seconds: 8 to connect and 15 for the batch.
            Dim connectionBuilder As New SqlConnectionStringBuilder(companyCs) With {
                .ConnectTimeout = 8,
                .Pooling = True
            }
            Using cn As New SqlConnection(connectionBuilder.ConnectionString)
                cn.Open()
                Using cmd As New SqlCommand(ReadSql, cn)
                    cmd.CommandTimeout = 15
                    ' The batch hands @user to each inner sp_executesql as @u.
                    cmd.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
                    Using r = cmd.ExecuteReader()
                        ' Fewer than 9 columns means the register table is missing and only the
                        ' empty fallback set came back.
                        If r.FieldCount < 9 Then Return Made("none", 0, String.Empty)
                        While r.Read()
                            ' Columns 1 to 6 are read as non-null. A NULL there throws, and Adopt
                            ' returns "failed".
                            entries.Add(New VelratoBranchLocalCopyEntry With {
                                .BranchID = r.GetInt32(0),
                                .ServerName = r.GetString(1),
                                .DatabaseName = r.GetString(2),
                                .MachineName = r.GetString(3),
                                .LoginName = r.GetString(4),
                                .LoginSecret = r.GetString(5),
                                .RegisteredUtc = DateTime.SpecifyKind(r.GetDateTime(6), DateTimeKind.Utc),
                                .LastRefreshUtc = If(r.IsDBNull(7), CType(Nothing, DateTime?),
                                                     DateTime.SpecifyKind(r.GetDateTime(7), DateTimeKind.Utc)),
                                .ProgramVersion = If(r.IsDBNull(8), String.Empty, r.GetString(8))
                            })
                        End While
                        ' An empty register ends the call here, before the other sets are read.
                        If entries.Count = 0 Then Return Made("none", 0, String.Empty)
                        ' With no user row, the home branch stays 0.
                        If r.NextResult() AndAlso r.Read() Then homeBranchId = Convert.ToInt64(r.GetValue(0), Globalization.CultureInfo.InvariantCulture)
                        If r.NextResult() Then
                            While r.Read()
                                allowed.Add(Convert.ToInt64(r.GetValue(0), Globalization.CultureInfo.InvariantCulture))
                            End While
                        End If
                        If r.NextResult() Then
                            While r.Read()
                                ' A repeated branch ID keeps the last name read. Convert.ToString
                                ' turns a NULL name into an empty string.
                                branchNames(Convert.ToInt64(r.GetValue(0), Globalization.CultureInfo.InvariantCulture)) =
                                    Convert.ToString(r.GetValue(1), Globalization.CultureInfo.InvariantCulture)
                            End While
                        End If
                    End Using
                End Using
            End Using
            ' The profile is loaded only after the connection is closed, and only when the
            ' register had rows.
            Dim profile = LoadProfile(companyDatabase)
            Dim selectedBranchID As Long = DecideBranch(If(profile Is Nothing, 0L, profile.BranchID),
                                                        sessionBranchId, homeBranchId, allowed)
            ' Only possible when no branch is assigned and the session branch is not positive.
            If selectedBranchID <= 0 Then Return Made("none", 0, String.Empty)
            ' If the register has several rows for one branch, the first in BranchID order is
            ' used.
            Dim selectedEntry = entries.FirstOrDefault(Function(e) e.BranchID = selectedBranchID)
            If selectedEntry Is Nothing OrElse Not VelratoBranchLocalCopyRegistry.IsUsable(selectedEntry) Then
                Return Made("none", CInt(selectedBranchID), String.Empty)
            End If
            ' The reset block applies only to a PC without a profile. An existing profile is
            ' compared and updated without this check.
            If profile Is Nothing AndAlso SilaBranchReset.IsBlocked(companyDatabase, selectedEntry.RegisteredUtc) Then
                Return Made("none", CInt(selectedBranchID), String.Empty)
            End If

            If NeedsSave(profile, selectedEntry) Then
                Dim branchName As String = Nothing
                branchNames.TryGetValue(selectedBranchID, branchName)
                Dim fresh = ProfileFor(companyDatabase, branchName, selectedEntry)
                ' The identity is captured only when a profile is written.
                fresh.RememberedIdentity = SilaBranchStartupIdentity.CaptureCurrent(companyDatabase)
                ' The secret goes to the store separately, and the profile object carries none.
                SaveProfile(fresh, selectedEntry.LoginSecret)
                Return Made("saved", selectedEntry.BranchID,
                            "حُفظ عنوان النسخة المحلية لهذا الفرع على هذا الجهاز.")
            End If
            ' The stored refresh time only moves forward. An equal or older register time is
            ' ignored, and server PC profiles are never touched.
            If profile IsNot Nothing AndAlso Not profile.IsServerPc _
               AndAlso selectedEntry.LastRefreshUtc.HasValue _
               AndAlso (Not profile.LastRefreshUtc.HasValue OrElse
                        selectedEntry.LastRefreshUtc.Value > profile.LastRefreshUtc.Value) Then
                NoteRefreshed(companyDatabase, selectedEntry.LastRefreshUtc.Value)
            End If
            ' "same" is also returned for a server PC profile whose stored address differs from
            ' the register.
            Return Made("same", selectedEntry.BranchID, String.Empty)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            System.Diagnostics.Trace.WriteLine("Branch PC link read: " & ex.GetType().Name)
            Return Made("failed", 0, String.Empty)
        End Try
    End Function

    Private Shared Function LoadProfile(companyDatabase As String) As SilaBranchLocalProfile
        If TestLoad IsNot Nothing Then Return TestLoad(companyDatabase)
        Return VelratoBranchProfileStore.TryLoad(companyDatabase)
    End Function

    Private Shared Sub SaveProfile(profile As SilaBranchLocalProfile, secret As String)
        If TestSave IsNot Nothing Then
            TestSave(profile, secret)
        Else
            VelratoBranchProfileStore.Save(profile, secret)
        End If
    End Sub

    Private Shared Sub NoteRefreshed(companyDatabase As String, whenUtc As DateTime)
        If TestNoteRefreshed IsNot Nothing Then
            TestNoteRefreshed(companyDatabase, whenUtc)
        Else
            VelratoBranchProfileStore.NoteRefreshed(companyDatabase, whenUtc)
        End If
    End Sub

    Private Shared Function Made(status As String, branchId As Integer, line As String) As VelratoBranchPcLinkResult
        Return New VelratoBranchPcLinkResult With {.Status = status, .BranchID = branchId, .Line = line}
    End Function

End Class
