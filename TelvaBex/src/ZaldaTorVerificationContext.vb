' Keeps one small JSON record per verification request in a fixed folder under common application
' data, or in RootOverride when that is set. Record writes a record named after the request GUID,
' FindLatest scans for the newest valid record of a ticket, and Complete deletes the record
' FindLatest returned. Each scan first refuses a folder that is, or sits under, a reparse point,
' and only files named as 32 lowercase hex digits plus .json are considered. Record also prunes
' files older than 30 days and the oldest beyond 64.
Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Linq
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization

Friend NotInheritable Class ZaldaTorVerificationContext
    Private Const MaxFiles As Integer = 64
    Private Const MaxAgeDays As Integer = 30
    Private Const MaxFileBytes As Integer = 2048
    Private Shared ReadOnly NamePattern As New Regex("\A[0-9a-f]{32}\.json\z")

    ''' <summary>
    ''' A non-blank value replaces the default folder for every method, since all of them go through
    ''' Root.
    ''' </summary>
    Friend Shared RootOverride As String = Nothing

    Private Sub New()
    End Sub

    Friend NotInheritable Class Entry
        Public Property TicketId As Long
        Public Property RequestId As Guid
        Public Property ReceivedUtc As Date
        Public Property AcknowledgmentId As Guid
        Public Property FilePath As String
    End Class

    Friend Shared Function Root() As String
        If Not String.IsNullOrWhiteSpace(RootOverride) Then
            Return RootOverride
        End If
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                            "Velrato Technology", "TelvaBex", "Support", "verification-requests")
    End Function

    ''' <summary>
    ''' Walks from the folder through each parent to the drive root; parts that do not exist are
    ''' skipped, and any existing reparse point throws IOException.
    ''' </summary>
    Private Shared Sub EnsureOrdinaryDirectory(folder As String)
        Dim current = New DirectoryInfo(folder)
        While current IsNot Nothing
            If current.Exists AndAlso (current.Attributes And FileAttributes.ReparsePoint) <> 0 Then
                Throw New IOException("Ordinary verification directory required")
            End If
            current = current.Parent
        End While
    End Sub

    ''' <summary>
    ''' The pattern matches the lowercase "N" GUID form Record writes, so uppercase names, temporary
    ''' files and reparse-point files are ignored.
    ''' </summary>
    Private Shared Function CandidateFiles(folder As String) As List(Of String)
        Dim files As New List(Of String)()
        For Each candidate As String In Directory.GetFiles(folder, "*.json")
            If NamePattern.IsMatch(Path.GetFileName(candidate)) AndAlso
               (File.GetAttributes(candidate) And FileAttributes.ReparsePoint) = 0 Then
                files.Add(candidate)
            End If
        Next
        Return files
    End Function

    Private Shared Sub TryDelete(path As String)
        Try
            File.Delete(path)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' A non-positive ticket ID or empty request ID is ignored silently, but I/O failures,
    ''' including a rejected folder, propagate to the caller.
    ''' </summary>
    Friend Shared Sub Record(ticketId As Long, requestId As Guid, nowUtc As Date)
        If ticketId <= 0 OrElse requestId = Guid.Empty Then
            Return
        End If
        Dim folder = Root()
        Directory.CreateDirectory(folder)
        EnsureOrdinaryDirectory(folder)
        For Each candidate As String In CandidateFiles(folder)
            ' Age pruning uses each file's last write time, not the receivedUtc stored inside it.
            If File.GetLastWriteTimeUtc(candidate) < nowUtc.AddDays(-MaxAgeDays) Then
                TryDelete(candidate)
            End If
        Next
        Dim finalPath = Path.Combine(folder, requestId.ToString("N") & ".json")
        ' A request ID already on disk keeps its first record; a repeat call neither refreshes nor
        ' replaces it.
        If File.Exists(finalPath) Then
            Return
        End If
        Dim existing = CandidateFiles(folder)
        ' Deleting count - 64 + 1 of the oldest files leaves room for the new one: with 64 files
        ' one is removed, with 70 seven are, so the folder ends at 64.
        If existing.Count >= MaxFiles Then
            For Each extra As String In existing.OrderBy(
                Function(value) File.GetLastWriteTimeUtc(value)).Take(existing.Count - MaxFiles + 1).ToList()
                TryDelete(extra)
            Next
        End If
        Dim payload = New JavaScriptSerializer().Serialize(
            New With {Key .ticketId = ticketId,
                      Key .requestId = requestId.ToString("N"),
                      Key .receivedUtc = nowUtc.ToUniversalTime().ToString("O", CultureInfo.InvariantCulture),
                      Key .acknowledgmentId = Guid.NewGuid().ToString("N")})
        ' Writing to a unique temporary name with CreateNew, flushing to disk and then moving
        ' means scans never see a partial record; if the move fails because the final name
        ' appeared meanwhile, the exception propagates and Finally removes the temporary file.
        Dim temporaryPath = finalPath & "." & Guid.NewGuid().ToString("N") & ".tmp"
        Try
            Dim bytes = New UTF8Encoding(False).GetBytes(payload)
            Using stream As New FileStream(temporaryPath, FileMode.CreateNew, FileAccess.Write, FileShare.None)
                stream.Write(bytes, 0, bytes.Length)
                stream.Flush(True)
            End Using
            File.Move(temporaryPath, finalPath)
        Finally
            If File.Exists(temporaryPath) Then
                TryDelete(temporaryPath)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' An oversized file (over 2048 bytes), malformed JSON, a missing key, a bad GUID or date, or a
    ''' file name that does not match its requestId all yield Nothing.
    ''' </summary>
    Private Shared Function ReadEntry(candidate As String, serializer As JavaScriptSerializer) As Entry
        Try
            If New FileInfo(candidate).Length > MaxFileBytes Then
                Return Nothing
            End If
            Dim value = TryCast(serializer.DeserializeObject(File.ReadAllText(candidate, Encoding.UTF8)),
                                Dictionary(Of String, Object))
            If value Is Nothing Then
                Return Nothing
            End If
            Dim ticketId = Convert.ToInt64(value("ticketId"), CultureInfo.InvariantCulture)
            Dim requestId = Guid.ParseExact(Convert.ToString(value("requestId"), CultureInfo.InvariantCulture), "N")
            Dim acknowledgmentId = Guid.ParseExact(
                Convert.ToString(value("acknowledgmentId"), CultureInfo.InvariantCulture), "N")
            Dim receivedUtc = DateTime.Parse(Convert.ToString(value("receivedUtc"), CultureInfo.InvariantCulture),
                                             CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind).ToUniversalTime()
            If requestId = Guid.Empty OrElse acknowledgmentId = Guid.Empty Then
                Return Nothing
            End If
            If Not String.Equals(Path.GetFileName(candidate), requestId.ToString("N") & ".json", StringComparison.Ordinal) Then
                Return Nothing
            End If
            Return New Entry() With {
                .TicketId = ticketId,
                .RequestId = requestId,
                .ReceivedUtc = receivedUtc,
                .AcknowledgmentId = acknowledgmentId,
                .FilePath = candidate}
        Catch
            Return Nothing
        End Try
    End Function

    Friend Shared Function FindLatest(ticketId As Long, nowUtc As Date) As Entry
        Try
            Dim folder = Root()
            If ticketId <= 0 OrElse Not Directory.Exists(folder) Then
                Return Nothing
            End If
            EnsureOrdinaryDirectory(folder)
            Dim serializer As New JavaScriptSerializer()
            Dim best As Entry = Nothing
            For Each candidate As String In CandidateFiles(folder)
                Dim item = ReadEntry(candidate, serializer)
                ' Only records from the last 30 days up to 5 minutes ahead count, tolerating small
                ' clock differences; the latest receivedUtc wins, and a tie keeps the first file
                ' found.
                If item IsNot Nothing AndAlso item.TicketId = ticketId AndAlso
                   item.ReceivedUtc >= nowUtc.AddDays(-MaxAgeDays) AndAlso
                   item.ReceivedUtc <= nowUtc.AddMinutes(5) Then
                    If best Is Nothing OrElse item.ReceivedUtc > best.ReceivedUtc Then
                        best = item
                    End If
                End If
            Next
            Return best
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletion errors are swallowed, so a record that could not be deleted can be returned by
    ''' FindLatest again.
    ''' </summary>
    Friend Shared Sub Complete(item As Entry)
        If item IsNot Nothing AndAlso Not String.IsNullOrEmpty(item.FilePath) Then
            TryDelete(item.FilePath)
        End If
    End Sub
End Class
