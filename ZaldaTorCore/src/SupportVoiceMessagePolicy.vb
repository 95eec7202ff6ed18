' Supports voice messages with a WAV header reader, a recording state machine that hands out
' immutable snapshots for display, and a playback progress monitor.
' SupportWaveAudioMetadata.TryRead accepts only 16 kHz mono 16-bit PCM of at most 90 seconds.
' SupportVoiceRecordingCoordinator goes from Idle to Recording by TryStart, then to Uploading by
' TryBeginUpload, and then to Completed or RetryableFailure; TryRetry goes back to Uploading. Only
' Reset sets Idle, and calls made in the wrong stage change nothing or return False.
Imports System.Text

Public NotInheritable Class SupportWaveAudioMetadata
    Public ReadOnly Property Duration As TimeSpan
    Public ReadOnly Property ByteRate As Integer
    Public ReadOnly Property DataLength As Integer

    Private Sub New(duration As TimeSpan, byteRate As Integer, dataLength As Integer)
        Me.Duration = duration
        Me.ByteRate = byteRate
        Me.DataLength = dataLength
    End Sub

    ''' <summary>
    ''' Walks the RIFF chunks after the 12-byte header, and the last fmt and data chunks seen take
    ''' effect; on any structural problem it returns False with metadata left as Nothing.
    ''' </summary>
    Public Shared Function TryRead(content As Byte(), ByRef metadata As SupportWaveAudioMetadata) As Boolean
        metadata = Nothing
        If content Is Nothing OrElse content.Length < 44 Then Return False
        If Encoding.ASCII.GetString(content, 0, 4) <> "RIFF" OrElse Encoding.ASCII.GetString(content, 8, 4) <> "WAVE" Then Return False
        Dim hasFormat = False
        Dim formatByteRate = 0
        Dim dataChunkLength = -1
        Dim offset = 12
        ' At least 8 bytes must remain for a chunk header; shorter trailing bytes are ignored.
        Do While offset <= content.Length - 8
            Dim chunkName = Encoding.ASCII.GetString(content, offset, 4)
            Dim chunkLength = BitConverter.ToInt32(content, offset + 4)
            ' The chunk length is signed, so values with the top bit set are rejected, and the end
            ' is computed in Long so offset plus length cannot overflow.
            If chunkLength < 0 OrElse CLng(offset) + 8L + chunkLength > content.Length Then Return False
            If chunkName = "fmt " Then
                If chunkLength < 16 Then Return False
                Dim audioFormat = BitConverter.ToInt16(content, offset + 8)
                Dim channels = BitConverter.ToInt16(content, offset + 10)
                Dim sampleRate = BitConverter.ToInt32(content, offset + 12)
                formatByteRate = BitConverter.ToInt32(content, offset + 16)
                Dim blockAlign = BitConverter.ToInt16(content, offset + 20)
                Dim bitsPerSample = BitConverter.ToInt16(content, offset + 22)
                ' Requires format 1 (PCM), one channel, 16000 Hz, 16 bits, 2-byte blocks and a
                ' byte rate of 32000, which is 16000 × 2 × 1; a later fmt chunk replaces this
                ' verdict.
                hasFormat = audioFormat = 1 AndAlso channels = 1 AndAlso sampleRate = 16000 AndAlso formatByteRate = 32000 AndAlso blockAlign = 2 AndAlso bitsPerSample = 16
            ElseIf chunkName = "data" Then
                dataChunkLength = chunkLength
            End If
            offset += 8 + chunkLength
            ' RIFF pads odd-length chunks to an even boundary, so a 7-byte chunk advances the
            ' offset by 16.
            If (chunkLength And 1) <> 0 Then offset += 1
        Loop
        ' The data chunk must be non-empty and at most 90 seconds long: 90 × 32000 = 2,880,000
        ' bytes.
        If Not hasFormat OrElse dataChunkLength <= 0 OrElse formatByteRate <= 0 OrElse dataChunkLength > 90 * formatByteRate Then Return False
        ' Duration is data bytes divided by byte rate, for example 64000 / 32000 = 2 seconds.
        metadata = New SupportWaveAudioMetadata(TimeSpan.FromSeconds(CDbl(dataChunkLength) / CDbl(formatByteRate)), formatByteRate, dataChunkLength)
        Return True
    End Function
End Class

''' <summary>
''' Immutable view of one coordinator state, with the flags and caption derived from Stage alone.
''' </summary>
Public NotInheritable Class SupportVoiceRecordingSnapshot
    Public ReadOnly Property Stage As SupportVoiceRecordingStage
    Public ReadOnly Property SurfaceKey As String
    Public ReadOnly Property ElapsedSeconds As Integer
    Public ReadOnly Property ErrorMessage As String
    Public ReadOnly Property UseStopIcon As Boolean
        Get
            Return Stage = SupportVoiceRecordingStage.Recording
        End Get
    End Property
    ''' <summary>
    ''' Retry and discard are both offered only after a retryable failure.
    ''' </summary>
    Public ReadOnly Property CanRetry As Boolean
        Get
            Return Stage = SupportVoiceRecordingStage.RetryableFailure
        End Get
    End Property
    Public ReadOnly Property CanDiscard As Boolean
        Get
            Return Stage = SupportVoiceRecordingStage.RetryableFailure
        End Get
    End Property
    Public ReadOnly Property Caption As String
        Get
            Select Case Stage
                Case SupportVoiceRecordingStage.Recording
                    ' Shows elapsed time as mm:ss against the fixed 01:30 cap, so 75 seconds reads
                    ' 01:15 / 01:30.
                    Return "● جاري التسجيل " & TimeSpan.FromSeconds(ElapsedSeconds).ToString("mm\:ss") & " / 01:30"
                Case SupportVoiceRecordingStage.Uploading
                    Return "جارٍ إرسال الرسالة الصوتية…"
                Case SupportVoiceRecordingStage.RetryableFailure
                    ' The constructor never leaves ErrorMessage as Nothing, so reading Length
                    ' cannot fail; an empty message falls back to the default text.
                    Return If(ErrorMessage.Length > 0, ErrorMessage, "تعذر إرسال الرسالة الصوتية.")
                Case SupportVoiceRecordingStage.Completed
                    Return "تم إرسال الرسالة الصوتية."
                Case Else
                    Return String.Empty
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Nulls become empty strings and negative elapsed values become zero.
    ''' </summary>
    Friend Sub New(stage As SupportVoiceRecordingStage, surfaceKey As String, elapsedSeconds As Integer, errorMessage As String)
        Me.Stage = stage
        Me.SurfaceKey = If(surfaceKey, String.Empty)
        Me.ElapsedSeconds = Math.Max(0, elapsedSeconds)
        Me.ErrorMessage = If(errorMessage, String.Empty)
    End Sub
End Class

''' <summary>
''' Keeps the pending file path across upload attempts, so a retry resends the same file.
''' </summary>
Public NotInheritable Class SupportVoiceRecordingCoordinator
    Private _stage As SupportVoiceRecordingStage
    Private _surfaceKey As String = String.Empty
    Private _pendingFilePath As String = String.Empty
    Private _elapsedSeconds As Integer
    Private _errorMessage As String = String.Empty

    Public ReadOnly Property Current As SupportVoiceRecordingSnapshot
        Get
            Return New SupportVoiceRecordingSnapshot(_stage, _surfaceKey, _elapsedSeconds, _errorMessage)
        End Get
    End Property
    Public ReadOnly Property PendingFilePath As String
        Get
            Return _pendingFilePath
        End Get
    End Property

    Public Function TryStart(surfaceKey As String, filePath As String) As Boolean
        ' Only an Idle coordinator with a non-blank key and path may start; the key is trimmed but
        ' the path is stored as given.
        If _stage <> SupportVoiceRecordingStage.Idle OrElse String.IsNullOrWhiteSpace(surfaceKey) OrElse String.IsNullOrWhiteSpace(filePath) Then Return False
        _surfaceKey = surfaceKey.Trim()
        _pendingFilePath = filePath
        _elapsedSeconds = 0
        _errorMessage = String.Empty
        _stage = SupportVoiceRecordingStage.Recording
        Return True
    End Function

    Public Sub UpdateElapsed(elapsedSeconds As Integer)
        If _stage <> SupportVoiceRecordingStage.Recording Then Return
        ' Ignored outside Recording, and the value is clamped to 0..90, so 120 is stored as 90.
        _elapsedSeconds = Math.Max(0, Math.Min(90, elapsedSeconds))
    End Sub

    Public Function TryBeginUpload(ByRef filePath As String) As Boolean
        filePath = String.Empty
        ' Only a recording with a pending path may upload; when refused, filePath stays empty.
        If _stage <> SupportVoiceRecordingStage.Recording OrElse _pendingFilePath.Length = 0 Then Return False
        _stage = SupportVoiceRecordingStage.Uploading
        _errorMessage = String.Empty
        filePath = _pendingFilePath
        Return True
    End Function

    Public Function TryRetry(ByRef filePath As String) As Boolean
        filePath = String.Empty
        ' Retry reuses the same pending path as the failed upload.
        If _stage <> SupportVoiceRecordingStage.RetryableFailure OrElse _pendingFilePath.Length = 0 Then Return False
        _stage = SupportVoiceRecordingStage.Uploading
        _errorMessage = String.Empty
        filePath = _pendingFilePath
        Return True
    End Function

    Public Sub MarkRetryableFailure(message As String)
        ' Accepted only while Uploading, so a call in any other stage, including after Reset,
        ' changes nothing.
        If _stage <> SupportVoiceRecordingStage.Uploading Then Return
        _stage = SupportVoiceRecordingStage.RetryableFailure
        _errorMessage = If(message, String.Empty).Trim()
    End Sub

    Public Sub Complete()
        If _stage <> SupportVoiceRecordingStage.Uploading Then Return
        ' Completed keeps the key and path, and TryStart refuses until Reset.
        _stage = SupportVoiceRecordingStage.Completed
    End Sub

    ''' <summary>
    ''' Returns to Idle from any stage and clears every field.
    ''' </summary>
    Public Sub Reset()
        _stage = SupportVoiceRecordingStage.Idle
        _surfaceKey = String.Empty
        _pendingFilePath = String.Empty
        _elapsedSeconds = 0
        _errorMessage = String.Empty
    End Sub
End Class

Public NotInheritable Class SupportVoicePlaybackSnapshot
    Public ReadOnly Property Elapsed As TimeSpan
    Public ReadOnly Property ProgressPercent As Integer
    Public ReadOnly Property ShouldClose As Boolean

    Friend Sub New(elapsed As TimeSpan, progressPercent As Integer, shouldClose As Boolean)
        Me.Elapsed = elapsed
        Me.ProgressPercent = progressPercent
        Me.ShouldClose = shouldClose
    End Sub
End Class

''' <summary>
''' Turns player position reports into a clamped elapsed time, a percent from 0 to 100 and a close
''' signal, for a fixed positive duration.
''' </summary>
Public NotInheritable Class SupportVoicePlaybackMonitor
    Private ReadOnly _duration As TimeSpan
    ''' <summary>
    ''' Set once any Observe call reports playing, so a player that has not started yet is not taken
    ''' for a finished one.
    ''' </summary>
    Private _observedPlaying As Boolean

    Public Sub New(duration As TimeSpan)
        If duration <= TimeSpan.Zero Then Throw New ArgumentOutOfRangeException(NameOf(duration))
        _duration = duration
    End Sub

    Public Function Observe(isPlaying As Boolean, positionMilliseconds As Integer) As SupportVoicePlaybackSnapshot
        If isPlaying Then _observedPlaying = True
        ' Negative or overlong positions are clamped into 0..duration.
        Dim boundedPosition = Math.Max(0R, Math.Min(_duration.TotalMilliseconds, CDbl(positionMilliseconds)))
        ' The percent is rounded half away from zero: 1250 ms of 2000 ms is 62.5, giving 63.
        Dim progress = CInt(Math.Round(boundedPosition / _duration.TotalMilliseconds * 100.0R, MidpointRounding.AwayFromZero))
        ' Closes when playback stops after having played, or when the position reaches the end.
        Dim shouldClose = (_observedPlaying AndAlso Not isPlaying) OrElse boundedPosition >= _duration.TotalMilliseconds
        Return New SupportVoicePlaybackSnapshot(TimeSpan.FromMilliseconds(boundedPosition), Math.Max(0, Math.Min(100, progress)), shouldClose)
    End Function
End Class
