' Stores lease release records as encrypted files on local disk and retries them against the
' database. Records live in a folder derived from the server and company and are written as
' .pending. Replay renames each one to .ready once Resolve reports that the row no longer needs
' releasing or the record is over two days old. ReturnedNotes then reads the notes of either set,
' and Acknowledge deletes the files it returned. The shared Gate keeps replays in this process
' from overlapping.
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports System.Security.Cryptography
Imports System.Runtime.Serialization.Json
Imports System.Globalization

Friend NotInheritable Class SilaOutageDocuments

    Private Shared ReadOnly Gate As New Object()
    Private Shared ReadOnly Entropy() As Byte = Encoding.UTF8.GetBytes("SilaBranch|outage|1")

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Requires the company to match the connection's Initial Catalog, ignoring case. The trimmed,
    ''' upper-cased server and company are joined by a NUL, so "AB"+"C" and "A"+"BC" differ, and
    ''' then hashed into a 64-character hex folder name.
    ''' </summary>
    Private Shared Function Folder(ByVal Company As String, ByVal Source As String) As String
        Dim Builder As New SqlConnectionStringBuilder(Source)
        If String.IsNullOrWhiteSpace(Company) OrElse String.IsNullOrWhiteSpace(Builder.DataSource) OrElse Not String.Equals(Company, Builder.InitialCatalog, StringComparison.OrdinalIgnoreCase) Then Throw New ArgumentException("Company target")
        Dim Key As String = Builder.DataSource.Trim().ToUpperInvariant() & Chr(0) & Company.Trim().ToUpperInvariant()
        Using Hash As SHA256 = SHA256.Create()
            Dim Hex As String = BitConverter.ToString(Hash.ComputeHash(Encoding.UTF8.GetBytes(Key))).Replace("-", "")
            Return Path.Combine(VelratoBranchProfileStore.Root, "outage", Hex)
        End Using
    End Function

    Friend Shared Sub Remember(ByVal Company As String, ByVal Source As String, ByVal Item As SilaOutageDocument)
        Dim Directory As String = Folder(Company, Source)
        System.IO.Directory.CreateDirectory(Directory)
        Dim Name As String = Path.Combine(Directory, Guid.NewGuid().ToString("N"))
        Dim Temp As String = Name & ".tmp"
        Try
            Using Stream As New MemoryStream()
                Dim Serializer As New DataContractJsonSerializer(GetType(SilaOutageDocument))
                Serializer.WriteObject(Stream, Item)
                ' LocalMachine scope lets any account on this machine decrypt the record, but not
                ' another machine.
                Dim [Protected]() As Byte = ProtectedData.Protect(Stream.ToArray(), Entropy, DataProtectionScope.LocalMachine)
                ' The record is written and flushed under a .tmp name and then renamed, so a scan
                ' for *.pending never sees a partial file.
                Using Writer As New FileStream(Temp, FileMode.CreateNew, FileAccess.Write, FileShare.None)
                    Writer.Write([Protected], 0, [Protected].Length)
                    Writer.Flush(True)
                End Using
            End Using
            File.Move(Temp, Name & ".pending")
        Finally
            If File.Exists(Temp) Then File.Delete(Temp)
        End Try
    End Sub

    Private Shared Function ReadRecord(ByVal PathName As String) As SilaOutageDocument
        Dim Bytes() As Byte = ProtectedData.Unprotect(File.ReadAllBytes(PathName), Entropy, DataProtectionScope.LocalMachine)
        Using Stream As New MemoryStream(Bytes)
            Return DirectCast((New DataContractJsonSerializer(GetType(SilaOutageDocument))).ReadObject(Stream), SilaOutageDocument)
        End Using
    End Function

    Private Shared Sub Replay(ByVal Company As String, ByVal Source As String)
        Try
            Dim Directory As String = Folder(Company, Source)
            If Not System.IO.Directory.Exists(Directory) Then Return
            SyncLock Gate
                ' Each file has its own try, so a failing record does not stop the rest and stays
                ' .pending.
                For Each PathName As String In System.IO.Directory.GetFiles(Directory, "*.pending")
                    Try
                        Dim Item As SilaOutageDocument = ReadRecord(PathName)
                        ' IsAgedOut is checked only when Resolve returns False. If Resolve throws,
                        ' for example because the server is unreachable, the record stays pending
                        ' however old it is.
                        If Resolve(Source, Item) OrElse IsAgedOut(Item, PathName) Then File.Move(PathName, Path.ChangeExtension(PathName, ".ready"))
                    Catch Ex As Exception When Not TypeOf Ex Is OutOfMemoryException
                        Trace.TraceWarning("SILA_BRANCH_OUTAGE_RELEASE_PENDING " & Ex.GetType().Name)
                    End Try
                Next
            End SyncLock
        Catch Ex As Exception When Not TypeOf Ex Is OutOfMemoryException
            Trace.TraceWarning("SILA_BRANCH_OUTAGE_REPLAY " & Ex.GetType().Name)
        End Try
    End Sub

    Private Shared Function IsAgedOut(ByVal Item As SilaOutageDocument, ByVal FileName As String) As Boolean
        Dim AcceptedAtUtc As Date = File.GetLastWriteTimeUtc(FileName)
        ' A valid CutUtcTicks sets the age, and otherwise the file's write time does, so a record
        ' with zero ticks ages from when it was written.
        If Item.CutUtcTicks > 0 AndAlso Item.CutUtcTicks <= Date.MaxValue.Ticks Then AcceptedAtUtc = New Date(Item.CutUtcTicks, DateTimeKind.Utc)
        Return Date.UtcNow - AcceptedAtUtc > TimeSpan.FromDays(2)
    End Function

    ''' <summary>
    ''' Returns True when the record needs no further attempt. Its own connection uses a 5-second
    ''' timeout and no retries, so an unreachable server fails fast.
    ''' </summary>
    Friend Shared Function Resolve(ByVal Source As String, ByVal Item As SilaOutageDocument) As Boolean
        ' With no invoice there is no row to clear, so the record is done, while a missing sheet
        ' keeps it pending.
        If Item.Invoice <= 0 Then Return True
        If Item.Sheet <= 0 Then Return False
        Dim Builder As New SqlConnectionStringBuilder(Source) With {.ConnectTimeout = 5, .ConnectRetryCount = 0}
        Using Conn As New SqlConnection(Builder.ConnectionString)
            Conn.Open()
            Using Tx As SqlTransaction = Conn.BeginTransaction(IsolationLevel.Serializable), Command As New SqlCommand("", Conn, Tx) With {.CommandTimeout = 5}
                Command.Parameters.Add("@f", SqlDbType.BigInt).Value = Item.Invoice
                Command.Parameters.Add("@s", SqlDbType.BigInt).Value = Item.Sheet
                Command.Parameters.Add("@u", SqlDbType.BigInt).Value = Item.UserNumber
                Command.Parameters.Add("@h", SqlDbType.NVarChar, 64).Value = Left(Environment.MachineName, 64)
                Dim First As SqlParameter = Command.Parameters.Add("@first", SqlDbType.DateTime)
                Dim Second As SqlParameter = Command.Parameters.Add("@second", SqlDbType.DateTime)
                First.Value = If(Item.LeaseTicks > 0, CObj(New Date(Item.LeaseTicks)), DBNull.Value)
                Second.Value = If(Item.ProposedTicks > 0, CObj(New Date(Item.ProposedTicks)), DBNull.Value)
                ' The codes are 3 when the row still carries this user, host and one of the two
                ' stamps, 1 when it is not busy, 2 when another user or host holds it, and 0
                ' otherwise, such as this user and host with another stamp. A NULL stamp never
                ' matches in IN.
                Command.CommandText = "SELECT CASE WHEN FatoraBusyUser=@u AND FatoraBusyHost=@h AND FatoraBusyUntil IN(@first,@second) THEN 3 WHEN ISNULL(FatoraBusy,0)=0 THEN 1 WHEN FatoraBusyUser IS NOT NULL AND FatoraBusyUser<>@u THEN 2 WHEN NULLIF(FatoraBusyHost,N'') IS NOT NULL AND FatoraBusyHost<>@h THEN 2 ELSE 0 END FROM dbo.TblFatora WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@f AND DocumentType=@s"
                Dim Value As Object = Command.ExecuteScalar()
                If Value Is Nothing Then
                    Tx.Commit()
                    ' With no row, the answer depends on whether the record came from a tracked
                    ' lease.
                    Return Item.TrackedLease
                End If
                Dim Code As Integer = Convert.ToInt32(Value, CultureInfo.InvariantCulture)
                If Code = 3 Then
                    Command.Parameters.Add("@days", SqlDbType.Int).Value = SilaBranchInvoiceLease.ReleasedStampDays
                    ' Clears the flag and moves the stamp back by ReleasedStampDays days, so the
                    ' old stamps no longer match and a later acquire can restore the stamp and
                    ' exceed it.
                    Command.CommandText = "UPDATE dbo.TblFatora SET FatoraBusy=0,FatoraBusyUntil=DATEADD(day,-@days,FatoraBusyUntil) WHERE FatoraID=@f AND DocumentType=@s AND FatoraBusyUser=@u AND FatoraBusyHost=@h AND FatoraBusyUntil IN(@first,@second)"
                    Command.ExecuteNonQuery()
                    Command.CommandText = "SELECT CASE WHEN FatoraBusyUser=@u AND FatoraBusyHost=@h AND FatoraBusyUntil IN(@first,@second) THEN 3 WHEN ISNULL(FatoraBusy,0)=0 THEN 1 WHEN FatoraBusyUser IS NOT NULL AND FatoraBusyUser<>@u THEN 2 WHEN NULLIF(FatoraBusyHost,N'') IS NOT NULL AND FatoraBusyHost<>@h THEN 2 ELSE 0 END FROM dbo.TblFatora WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@f AND DocumentType=@s"
                    Value = Command.ExecuteScalar()
                    Code = If(Value Is Nothing, 0, Convert.ToInt32(Value, CultureInfo.InvariantCulture))
                End If
                Tx.Commit()
                ' A free row, or one held by someone else, ends the retries, while 0 leaves the
                ' record pending.
                Return Code = 1 OrElse Code = 2
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Keys are full file paths. Unreadable files are traced and left out, so Acknowledge never
    ''' deletes them.
    ''' </summary>
    Friend Shared Function ReturnedNotes(ByVal Company As String, ByVal Source As String, Optional ByVal Pending As Boolean = False) As Dictionary(Of String, String)
        Dim Notes As New Dictionary(Of String, String)()
        Dim Directory As String = Folder(Company, Source)
        If Not System.IO.Directory.Exists(Directory) Then Return Notes
        For Each PathName As String In System.IO.Directory.GetFiles(Directory, If(Pending, "*.pending", "*.ready"))
            Try
                Notes.Add(PathName, ReadRecord(PathName).Note)
            Catch Ex As Exception When Not TypeOf Ex Is OutOfMemoryException
                Trace.TraceWarning("SILA_BRANCH_OUTAGE_READ " & Ex.GetType().Name)
            End Try
        Next
        Return Notes
    End Function

    Friend Shared Sub Acknowledge(ByVal Notes As Dictionary(Of String, String))
        For Each PathName As String In Notes.Keys
            File.Delete(PathName)
        Next
    End Sub

    Public Shared Async Function ReplayAsync(ByVal Company As String, ByVal Source As String) As System.Threading.Tasks.Task
        ' Returns without work when either argument is blank or VelratoBranchProfileStore.HasAny()
        ' is False. Replay traces its own ordinary exceptions, so the task does not fault from
        ' them.
        If String.IsNullOrWhiteSpace(Source) OrElse String.IsNullOrWhiteSpace(Company) OrElse Not VelratoBranchProfileStore.HasAny() Then Return
        Await Task.Run(Sub() Replay(Company, Source)).ConfigureAwait(False)
    End Function

End Class
