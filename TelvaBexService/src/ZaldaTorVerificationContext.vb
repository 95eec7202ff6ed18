' Stores small per-request JSON acknowledgment files in one folder. Record writes at most one file
' per request GUID and prunes old or excess files; FindLatest scans the folder for the newest
' valid, in-window entry for a ticket; Complete deletes that entry's file once it has been used.
' Every path refuses a folder chain containing a reparse point, and only names in the lower-case
' 32-hex GUID form are considered.
Option Explicit On
Option Strict On

Imports System.Globalization
Imports System.IO

''' <summary>
''' Ephemeral acknowledgments for the separate verification request consent. Entries
''' are stored in the common application data folder, named only by the request GUID,
''' bounded, and deleted after use or passive expiry. They contain no verification,
''' consent, or file evidence.
''' </summary>
Friend NotInheritable Class ZaldaTorVerificationContext

    ''' <summary>
    ''' Limits shared by Record and FindLatest: at most 64 files, entries up to 30 days old, and at
    ''' most 2048 bytes read per file.
    ''' </summary>
    Private Const MaxFiles As Integer = 64
    Private Const MaxAgeDays As Integer = 30
    Private Const MaxFileBytes As Integer = 2048
    Private Shared ReadOnly NamePattern As New System.Text.RegularExpressions.Regex("\A[0-9a-f]{32}\.json\z")

    Friend NotInheritable Class Entry
        Public Property TicketId As Long
        Public Property RequestId As Guid
        Public Property ReceivedUtc As Date
        Public Property AcknowledgmentId As Guid
        Public Property FilePath As String
    End Class

    ''' <summary>
    ''' When set to a non-blank value, this replaces the common application data location for every
    ''' method.
    ''' </summary>
    Friend Shared RootOverride As String = Nothing

    Private Sub New()
    End Sub

    Friend Shared Function Root() As String
        If Not String.IsNullOrWhiteSpace(RootOverride) Then Return RootOverride
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                            "Velrato Technology", "TelvaBex", "Support", "verification-requests")
    End Function

    ''' <summary>
    ''' Walks from the folder up to the volume root and throws IOException if any existing level is
    ''' a reparse point. Levels that do not exist are skipped.
    ''' </summary>
    Private Shared Sub EnsureOrdinaryDirectory(folder As String)
        Dim current As DirectoryInfo = New DirectoryInfo(folder)
        While current IsNot Nothing
            If current.Exists AndAlso (current.Attributes And FileAttributes.ReparsePoint) <> 0 Then
                Throw New IOException("Ordinary verification directory required")
            End If
            current = current.Parent
        End While
    End Sub

    ''' <summary>
    ''' Only names such as 0123…cdef.json (32 lower-case hex digits) qualify, so upper-case names
    ''' and .tmp leftovers are never read or pruned. File-level reparse points are also skipped.
    ''' </summary>
    Private Shared Function CandidateFiles(folder As String) As List(Of String)
        Dim result As New List(Of String)()
        For Each candidate As String In Directory.GetFiles(folder, "*.json")
            If Not NamePattern.IsMatch(Path.GetFileName(candidate)) Then Continue For
            If (File.GetAttributes(candidate) And FileAttributes.ReparsePoint) <> 0 Then Continue For
            result.Add(candidate)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Swallows every error, so a file that cannot be deleted never fails pruning, cleanup or
    ''' Complete.
    ''' </summary>
    Private Shared Sub TryDelete(path0 As String)
        Try
            File.Delete(path0)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Ignores a non-positive ticket or an empty GUID. Errors from directory creation, the reparse
    ''' check or the write are not caught and reach the caller.
    ''' </summary>
    Friend Shared Sub Record(ticketId As Long, requestId As Guid, nowUtc As Date)
        If ticketId <= 0 OrElse requestId = Guid.Empty Then Return
        Dim folder = Root()
        Directory.CreateDirectory(folder)
        EnsureOrdinaryDirectory(folder)
        For Each stale In CandidateFiles(folder)
            ' Age is judged by last write time against the caller's nowUtc, not by the timestamp
            ' inside the file.
            If File.GetLastWriteTimeUtc(stale) < nowUtc.AddDays(-MaxAgeDays) Then TryDelete(stale)
        Next
        Dim finalPath As String = Path.Combine(folder, requestId.ToString("N") & ".json")
        ' An existing file for the same request is kept unchanged, so the first acknowledgment
        ' wins.
        If File.Exists(finalPath) Then Return
        Dim candidatesBeforeWrite = CandidateFiles(folder)
        ' Makes room so that the new file brings the total back to exactly 64, removing the oldest
        ' first. With 64 files, 64 - 64 + 1 = 1 is deleted; with 70 files, 7 are deleted.
        If candidatesBeforeWrite.Count >= MaxFiles Then
            For Each expired In candidatesBeforeWrite.OrderBy(Function(value) File.GetLastWriteTimeUtc(value)).
                                          Take(candidatesBeforeWrite.Count - MaxFiles + 1).ToList()
                TryDelete(expired)
            Next
        End If
        ' receivedUtc is written in round-trip "O" form so ReadEntry can parse it back to UTC, and
        ' each write gets a fresh acknowledgment id.
        Dim json As String = New System.Web.Script.Serialization.JavaScriptSerializer().Serialize(
            New With {.ticketId = ticketId, .requestId = requestId.ToString("N"),
                      .receivedUtc = nowUtc.ToUniversalTime().ToString("O", CultureInfo.InvariantCulture),
                      .acknowledgmentId = Guid.NewGuid().ToString("N")})
        ' The data goes to a uniquely named temporary file opened with CreateNew and flushed to
        ' disk, then is moved into place, so readers never see a half-written final file. If the
        ' move fails because the final file appeared meanwhile, the exception propagates and
        ' Finally removes the temporary file.
        Dim temporary = finalPath & "." & Guid.NewGuid().ToString("N") & ".tmp"
        Try
            Dim bytes() As Byte = New System.Text.UTF8Encoding(False).GetBytes(json)
            Using stream As New FileStream(temporary, FileMode.CreateNew, FileAccess.Write, FileShare.None)
                stream.Write(bytes, 0, bytes.Length)
                stream.Flush(True)
            End Using
            File.Move(temporary, finalPath)
        Finally
            If File.Exists(temporary) Then TryDelete(temporary)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing for an oversized file, non-object JSON, a missing key, a parse failure or an
    ''' empty id, since any exception lands in the Catch.
    ''' </summary>
    Private Shared Function ReadEntry(candidate As String, serializer As System.Web.Script.Serialization.JavaScriptSerializer) As Entry
        Try
            If New FileInfo(candidate).Length > MaxFileBytes Then Return Nothing
            Dim values = TryCast(serializer.DeserializeObject(File.ReadAllText(candidate, System.Text.Encoding.UTF8)),
                                 Dictionary(Of String, Object))
            If values Is Nothing Then Return Nothing
            Dim ticketId As Long = Convert.ToInt64(values("ticketId"), CultureInfo.InvariantCulture)
            Dim requestId As Guid = Guid.ParseExact(Convert.ToString(values("requestId"), CultureInfo.InvariantCulture), "N")
            Dim acknowledgmentId As Guid = Guid.ParseExact(Convert.ToString(values("acknowledgmentId"), CultureInfo.InvariantCulture), "N")
            Dim receivedUtc As Date = Date.Parse(Convert.ToString(values("receivedUtc"), CultureInfo.InvariantCulture),
                                                 CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind).ToUniversalTime()
            If requestId = Guid.Empty OrElse acknowledgmentId = Guid.Empty Then Return Nothing
            ' The file name must match the request id stored inside it, so content copied under
            ' another request's name is ignored.
            If Not String.Equals(Path.GetFileName(candidate), requestId.ToString("N") & ".json", StringComparison.Ordinal) Then Return Nothing
            Return New Entry With {.TicketId = ticketId, .RequestId = requestId,
                                   .ReceivedUtc = receivedUtc, .AcknowledgmentId = acknowledgmentId,
                                   .FilePath = candidate}
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>Return the newest unexpired context recorded for the ticket.</summary>
    Friend Shared Function FindLatest(ticketId As Long, nowUtc As Date) As Entry

        ' Any failure, including a reparse point in the folder chain, yields Nothing instead of an
        ' exception.
        Try
            Dim folder = Root()
            If ticketId <= 0 OrElse Not Directory.Exists(folder) Then Return Nothing
            EnsureOrdinaryDirectory(folder)
            Dim serializer As New System.Web.Script.Serialization.JavaScriptSerializer()
            Dim selected As Entry = Nothing
            For Each candidate In CandidateFiles(folder)
                Dim item = ReadEntry(candidate, serializer)
                If item Is Nothing OrElse item.TicketId <> ticketId Then Continue For
                ' Accepts entries received from 30 days before nowUtc up to 5 minutes after it.
                ' With nowUtc at 12:00, an entry stamped 12:04 counts and one stamped 12:06 is
                ' skipped.
                If item.ReceivedUtc < nowUtc.AddDays(-MaxAgeDays) OrElse item.ReceivedUtc > nowUtc.AddMinutes(5) Then Continue For
                ' A strictly later time replaces the selection, so on equal times the first file
                ' enumerated is kept.
                If selected Is Nothing OrElse item.ReceivedUtc > selected.ReceivedUtc Then selected = item
            Next
            Return selected
        Catch
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' A no-op for Nothing or an empty path. Deletion errors are swallowed, so an entry whose file
    ''' cannot be removed may be found again by FindLatest.
    ''' </summary>
    Friend Shared Sub Complete(item As Entry)
        If item IsNot Nothing AndAlso Not String.IsNullOrEmpty(item.FilePath) Then TryDelete(item.FilePath)
    End Sub

End Class
