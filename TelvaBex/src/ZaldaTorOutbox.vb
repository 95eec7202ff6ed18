' Persists ticket drafts as encrypted files in one directory, so they survive until they are sent
' and acknowledged. Each draft is keyed by its ClientRequestId. Enqueue writes <id>.support
' through a temp file, GetPending reads every .support file back, and Acknowledge turns a pending
' file into an <id>.ack record before deleting the .support file. GetAcknowledgments and
' DismissAcknowledgment then read and clear those records. Every payload is XmlSerializer output
' wrapped by the injected protector. Files that fail to read are moved into a Corrupt subfolder
' and counted. The per-draft lifecycle is Enqueue, then Acknowledge or Remove, then
' DismissAcknowledgment.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Xml.Serialization

''' <summary>
''' Stored wrapper around a draft. XmlSerializer needs its public settable properties and implicit
''' parameterless constructor.
''' </summary>
Public NotInheritable Class ZaldaTorOutboxEnvelope
    Public Property Draft As ZaldaTorTicketDraft
    Public Property LocalNumber As String
    Public Property QueuedAtUtc As Date
End Class

Public NotInheritable Class ZaldaTorOutbox
    Implements IZaldaTorOutbox

    Private ReadOnly _directoryPath As String
    Private ReadOnly _protector As IZaldaTorDataProtector
    ''' <summary>
    ''' Counts quarantine attempts for this instance only, including moves that failed. It is not
    ''' persisted.
    ''' </summary>
    Private _corruptCount As Integer

    Public ReadOnly Property CorruptCount As Integer
        Get
            Return _corruptCount
        End Get
    End Property

    Public Sub New(directoryPath As String, protector As IZaldaTorDataProtector)
        If String.IsNullOrWhiteSpace(directoryPath) Then Throw New ArgumentException("Outbox path is required.", NameOf(directoryPath))
        If protector Is Nothing Then Throw New ArgumentNullException(NameOf(protector))
        _directoryPath = Path.GetFullPath(directoryPath)
        _protector = protector
    End Sub

    ''' <summary>
    ''' Idempotent per ClientRequestId: when a readable file already exists, its original local
    ''' number is returned and nothing is rewritten.
    ''' </summary>
    Public Function Enqueue(draft As ZaldaTorTicketDraft) As String Implements IZaldaTorOutbox.Enqueue
        ValidateDraft(draft)
        Directory.CreateDirectory(_directoryPath)
        Dim supportPath = GetPath(draft.ClientRequestId)
        If File.Exists(supportPath) Then
            Try
                Return DeserializeEnvelope(_protector.Unprotect(File.ReadAllBytes(supportPath))).LocalNumber
            Catch
                ' An unreadable existing file is set aside and a fresh envelope is written. If the
                ' move failed, the file is still there and is overwritten below.
                Quarantine(supportPath)
            End Try
        End If
        Dim envelope = New ZaldaTorOutboxEnvelope With {.Draft = draft}
        ' The format is "LOCAL-" plus the UTC stamp plus the first six hex characters of the id,
        ' uppercased. An id starting 3f2a9c... ends in "-3F2A9C". Two drafts queued in the same
        ' second differ only by that suffix.
        envelope.LocalNumber = "LOCAL-" & DateTime.UtcNow.ToString("yyyyMMdd-HHmmss") & "-" & draft.ClientRequestId.ToString("N").Substring(0, 6).ToUpperInvariant()
        ' This is a second UtcNow read, so QueuedAtUtc can be slightly later than the stamp inside
        ' LocalNumber.
        envelope.QueuedAtUtc = DateTime.UtcNow
        Dim payload = SerializeEnvelope(envelope)
        Dim protectedPayload = _protector.Protect(payload)
        ' Writing to <id>.support.tmp first means an interrupted write never leaves a partial
        ' .support file. GetPending's *.support pattern does not match the temp name.
        Dim tempPath = supportPath & ".tmp"
        File.WriteAllBytes(tempPath, protectedPayload)
        ' File.Move fails when the target exists, so Replace is used whenever an earlier file
        ' survived.
        If File.Exists(supportPath) Then
            File.Replace(tempPath, supportPath, Nothing)
        Else
            File.Move(tempPath, supportPath)
        End If
        Return envelope.LocalNumber
    End Function

    ''' <summary>
    ''' Drafts come back ordered by file name, which is the id in hex, not by queue time.
    ''' </summary>
    Public Function GetPending() As IList(Of ZaldaTorTicketDraft) Implements IZaldaTorOutbox.GetPending
        Dim drafts As New List(Of ZaldaTorTicketDraft)()
        If Not Directory.Exists(_directoryPath) Then Return drafts
        For Each filePath In Directory.GetFiles(_directoryPath, "*.support").OrderBy(Function(value) value, StringComparer.OrdinalIgnoreCase)
            Try
                Dim envelope = DeserializeEnvelope(_protector.Unprotect(File.ReadAllBytes(filePath)))
                ' Envelopes without a draft or with an empty id are skipped silently rather than
                ' quarantined.
                If envelope.Draft IsNot Nothing AndAlso envelope.Draft.ClientRequestId <> Guid.Empty Then drafts.Add(envelope.Draft)
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is CryptographicException OrElse TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is InvalidDataException
                Quarantine(filePath)
            End Try
        Next
        Return drafts
    End Function

    ''' <summary>
    ''' Drops a pending draft without leaving an acknowledgment. An empty id or a missing file is a
    ''' no-op.
    ''' </summary>
    Public Sub Remove(clientRequestId As Guid) Implements IZaldaTorOutbox.Remove
        If clientRequestId = Guid.Empty Then Return
        Dim supportPath = GetPath(clientRequestId)
        If File.Exists(supportPath) Then File.Delete(supportPath)
    End Sub

    ''' <summary>
    ''' A missing pending file is a no-op, but an existing file that fails to decrypt or parse
    ''' throws to the caller.
    ''' </summary>
    Public Sub Acknowledge(clientRequestId As Guid, publicNumber As String) Implements IZaldaTorOutbox.Acknowledge
        If clientRequestId = Guid.Empty OrElse String.IsNullOrWhiteSpace(publicNumber) Then Throw New ArgumentException("Acknowledgment identity is required.")
        Dim supportPath = GetPath(clientRequestId)
        If Not File.Exists(supportPath) Then Return
        Dim envelope = DeserializeEnvelope(_protector.Unprotect(File.ReadAllBytes(supportPath)))
        Dim acknowledgment = New ZaldaTorOutboxAcknowledgment With {
            .ClientRequestId = clientRequestId,
            .LocalNumber = envelope.LocalNumber,
            .PublicNumber = publicNumber.Trim(),
            .AcknowledgedAtUtc = DateTime.UtcNow
        }
        Dim ackPath = Path.Combine(_directoryPath, clientRequestId.ToString("N") & ".ack")
        ' The .ack file is committed before the .support file is deleted. An interruption
        ' therefore leaves both files, never neither.
        File.WriteAllBytes(ackPath & ".tmp", _protector.Protect(SerializeAcknowledgment(acknowledgment)))
        If File.Exists(ackPath) Then
            File.Replace(ackPath & ".tmp", ackPath, Nothing)
        Else
            File.Move(ackPath & ".tmp", ackPath)
        End If
        File.Delete(supportPath)
    End Sub

    ''' <summary>
    ''' Unlike GetPending, any exception while reading an .ack file quarantines it.
    ''' </summary>
    Public Function GetAcknowledgments() As IList(Of ZaldaTorOutboxAcknowledgment) Implements IZaldaTorOutbox.GetAcknowledgments
        Dim results As New List(Of ZaldaTorOutboxAcknowledgment)()
        If Not Directory.Exists(_directoryPath) Then Return results
        For Each filePath In Directory.GetFiles(_directoryPath, "*.ack").OrderBy(Function(value) value, StringComparer.OrdinalIgnoreCase)
            Try
                results.Add(DeserializeAcknowledgment(_protector.Unprotect(File.ReadAllBytes(filePath))))
            Catch
                Quarantine(filePath)
            End Try
        Next
        Return results
    End Function

    Public Sub DismissAcknowledgment(clientRequestId As Guid) Implements IZaldaTorOutbox.DismissAcknowledgment
        If clientRequestId = Guid.Empty Then Return
        Dim ackPath = Path.Combine(_directoryPath, clientRequestId.ToString("N") & ".ack")
        If File.Exists(ackPath) Then File.Delete(ackPath)
    End Sub

    Private Function GetPath(clientRequestId As Guid) As String
        Return Path.Combine(_directoryPath, clientRequestId.ToString("N") & ".support")
    End Function

    Private Shared Sub ValidateDraft(draft As ZaldaTorTicketDraft)
        If draft Is Nothing Then Throw New ArgumentNullException(NameOf(draft))
        If draft.ClientRequestId = Guid.Empty Then Throw New ArgumentException("ClientRequestId is required.", NameOf(draft))
    End Sub

    Private Shared Function SerializeEnvelope(envelope As ZaldaTorOutboxEnvelope) As Byte()
        Dim serializer As New XmlSerializer(GetType(ZaldaTorOutboxEnvelope))
        Using stream As New MemoryStream()
            serializer.Serialize(stream, envelope)
            Return stream.ToArray()
        End Using
    End Function

    Private Shared Function DeserializeEnvelope(payload() As Byte) As ZaldaTorOutboxEnvelope
        Dim serializer As New XmlSerializer(GetType(ZaldaTorOutboxEnvelope))
        Using stream As New MemoryStream(payload, writable:=False)
            Return CType(serializer.Deserialize(stream), ZaldaTorOutboxEnvelope)
        End Using
    End Function

    Private Shared Function SerializeAcknowledgment(value As ZaldaTorOutboxAcknowledgment) As Byte()
        Dim serializer As New XmlSerializer(GetType(ZaldaTorOutboxAcknowledgment))
        Using stream As New MemoryStream()
            serializer.Serialize(stream, value)
            Return stream.ToArray()
        End Using
    End Function

    Private Shared Function DeserializeAcknowledgment(payload() As Byte) As ZaldaTorOutboxAcknowledgment
        Dim serializer As New XmlSerializer(GetType(ZaldaTorOutboxAcknowledgment))
        Using stream As New MemoryStream(payload, writable:=False)
            Return CType(serializer.Deserialize(stream), ZaldaTorOutboxAcknowledgment)
        End Using
    End Function

    ''' <summary>
    ''' The millisecond UTC stamp keeps repeated quarantines of the same name from colliding. A
    ''' failed move still increments the count and leaves the file in place, so the next scan meets
    ''' it again.
    ''' </summary>
    Private Sub Quarantine(filePath As String)
        Try
            Dim corruptDirectory = Path.Combine(_directoryPath, "Corrupt")
            Directory.CreateDirectory(corruptDirectory)
            Dim target = Path.Combine(corruptDirectory, Path.GetFileName(filePath) & "." & DateTime.UtcNow.ToString("yyyyMMddHHmmssfff") & ".corrupt")
            File.Move(filePath, target)
            _corruptCount += 1
        Catch
            _corruptCount += 1
        End Try
    End Sub
End Class
