' Plays a WAV voice message held in memory. The form checks the bytes against an optional SHA-256
' and reads the duration from the WAV metadata. It then writes the bytes to a uniquely named temp
' file and hashes that file to confirm the copy before playing it. A 150 ms timer passes the
' player's state to a playback monitor, which drives the progress bar, the time label and
' auto-close. Closing the form stops the timer, disposes the player and deletes the temp file,
' while the factory keeps at most one player open.
Imports System.IO
Imports System.Security.Cryptography
Imports DevExpress.XtraEditors
Imports ZaldaTor.Core
Public Class FrmZaldaTorVoicePlayer
    Private ReadOnly _temporaryPath As String
    Private ReadOnly _duration As TimeSpan
    Private ReadOnly _player As New SilaWavePlayer(New SilaMciCommandExecutor())
    Private ReadOnly _timer As New Timer With {.Interval = 150}
    Private ReadOnly _autoPlay As Boolean
    Private _monitor As SupportVoicePlaybackMonitor
    Private _manuallyStopped As Boolean
    ''' <summary>
    ''' The public constructor always plays on show; the Friend overload lets code in the same
    ''' assembly open the form paused.
    ''' </summary>
    Public Sub New(fileName As String, content As Byte(), Optional expectedSha256 As Byte() = Nothing)
        Me.New(fileName, content, expectedSha256, True)
    End Sub

    Friend Sub New(fileName As String, content As Byte(), expectedSha256 As Byte(), autoPlay As Boolean)
        InitializeComponent()
        _autoPlay = autoPlay
        If content Is Nothing OrElse content.Length = 0 Then Throw New InvalidDataException("الرسالة الصوتية فارغة.")
        Dim actual As Byte()
        Using sha = SHA256.Create()
            actual = sha.ComputeHash(content)
        End Using
        ' The hash is computed even when no expected hash is given, because it is reused below to
        ' check the temp copy.
        If expectedSha256 IsNot Nothing AndAlso Not actual.SequenceEqual(expectedSha256) Then Throw New InvalidDataException("فشل التحقق من بصمة الرسالة الصوتية.")
        Dim metadata As SupportWaveAudioMetadata = Nothing
        If Not SupportWaveAudioMetadata.TryRead(content, metadata) Then Throw New InvalidDataException("ملف الرسالة الصوتية تالف أو بصيغة WAV غير مدعومة.")
        _duration = metadata.Duration
        Dim playbackDirectory = Path.Combine(Path.GetTempPath(), "ZaldaTorVoicePlayback")
        Directory.CreateDirectory(playbackDirectory)
        ' The GUID "N" format gives 32 hex digits with no dashes, so each player instance gets its
        ' own file.
        _temporaryPath = Path.Combine(playbackDirectory, Guid.NewGuid().ToString("N") & ".wav")
        File.WriteAllBytes(_temporaryPath, content)
        Using sha = SHA256.Create()
            Dim disk = sha.ComputeHash(File.ReadAllBytes(_temporaryPath))
            If Not disk.SequenceEqual(actual) Then Throw New InvalidDataException("تعذر تجهيز نسخة تشغيل سليمة من الرسالة الصوتية.")
        End Using
        LblFileName.Text = SupportAttachmentPolicy.SanitizeDownloadFileName(fileName)
        UpdateTime(TimeSpan.Zero)
        AddHandler _timer.Tick, AddressOf PlaybackTimer_Tick
    End Sub

    Private Sub FrmZaldaTorVoicePlayer_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If _autoPlay Then PlayCurrent() Else BtnToggle.Text = "تشغيل"
    End Sub

    Private Sub PlayCurrent()
        ' A new monitor for each play restarts progress tracking from zero.
        _monitor = New SupportVoicePlaybackMonitor(_duration)
        _manuallyStopped = False
        _player.Play(_temporaryPath)
        BtnToggle.Text = "إيقاف"
        _timer.Start()
    End Sub

    Private Sub BtnToggle_Click(sender As Object, e As EventArgs) Handles BtnToggle.Click
        If _player.IsPlaying Then
            ' This flag stops the auto-close in the tick handler from firing once the user has
            ' stopped playback.
            _manuallyStopped = True
            _timer.Stop()
            _player.StopPlayback()
            BtnToggle.Text = "تشغيل"
        Else
            PlayCurrent()
        End If
    End Sub

    Private Sub PlaybackTimer_Tick(sender As Object, e As EventArgs)
        Dim snapshot = _monitor.Observe(_player.IsPlaying, _player.PositionMilliseconds)
        ProgressVoice.Position = snapshot.ProgressPercent
        UpdateTime(snapshot.Elapsed)
        ' The form closes only when the monitor signals the end and the user has not stopped
        ' playback.
        If snapshot.ShouldClose AndAlso Not _manuallyStopped Then Close()
    End Sub

    Private Sub UpdateTime(elapsed As TimeSpan)
        ' The "mm\:ss" format drops hours, so a length of 1:02:05 shows as 02:05.
        LblTime.Text = elapsed.ToString("mm\:ss") & " / " & _duration.ToString("mm\:ss")
    End Sub

    Private Sub FrmZaldaTorVoicePlayer_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        _timer.Stop()
        _player.Dispose()
        ' Delete failures are swallowed, so the file may remain in the temp folder.
        Try
            If File.Exists(_temporaryPath) Then File.Delete(_temporaryPath)
        Catch
        End Try
    End Sub
End Class

Public NotInheritable Class ZaldaTorVoicePlayerFactory
    Private _active As FrmZaldaTorVoicePlayer

    Public Sub Open(owner As IWin32Window, fileName As String, content As Byte(), Optional expectedSha256 As Byte() = Nothing)
        If _active IsNot Nothing AndAlso Not _active.IsDisposed Then _active.Close()
        Dim form As New FrmZaldaTorVoicePlayer(fileName, content, expectedSha256)
        _active = form
        ' The identity check stops a late FormClosed from an older form from clearing the newer
        ' active form.
        AddHandler form.FormClosed, Sub() If ReferenceEquals(_active, form) Then _active = Nothing
        form.Show(owner)
    End Sub

    Public Sub CloseActive()
        If _active IsNot Nothing AndAlso Not _active.IsDisposed Then _active.Close()
        ' The field is cleared even when the form was already disposed, so no stale reference
        ' remains.
        _active = Nothing
    End Sub
End Class
