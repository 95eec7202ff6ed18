' Plays an archived audio file with transport controls. OpenAudio first calls ResetAudio, then
' opens the file, shows its duration and size, and starts a timer whose ticks refresh the
' timeline, position text and play/pause button. The updating flag marks these timer-driven
' changes so Seek ignores them, and only user moves of the timeline change the playback position.
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors

Public Class UcArchiveAudioPlayer

    Private ReadOnly player As IArchiveAudioPlayer = New VelratoArchiveAudioPlayer()

    Private updating As Boolean

    Friend PlaySvg As SvgImage
    Friend PauseSvg As SvgImage

    ''' <summary>
    ''' Creates the audio transport controls.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Loads audio and shows its duration and file size.
    ''' </summary>
    Public Sub OpenAudio(path As String, heading As String)
        ResetAudio()
        player.Open(path)
        ' Duration is floored to whole seconds, and size is bytes divided by 1048576, so 3,145,728
        ' bytes shows as 3.0 MiB.
        Caption.Text = $"{heading}{vbCrLf}{TimeSpan.FromSeconds(Math.Floor(player.Duration.TotalSeconds)):hh\:mm\:ss}  •  {New IO.FileInfo(path).Length / 1048576.0:0.0} MiB"
        PlaybackTimer.Start()
        UpdatePlayback(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Stops playback, releases the player and resets the controls.
    ''' </summary>
    Public Sub ResetAudio()
        PlaybackTimer.Stop()
        player.Dispose()
        PlayPause.Text = "تشغيل"
        Timeline.Value = 0
    End Sub

    Private Sub UpdatePlayback(sender As Object, e As EventArgs) Handles PlaybackTimer.Tick
        updating = True

        Try
            ' The timeline holds per-mille of the duration: 30 s of 120 s gives 250. A zero
            ' duration gives 0 instead of dividing by zero.
            Timeline.Value = If(player.Duration.TotalSeconds <= 0, 0, CInt(1000 * player.Position.TotalSeconds / player.Duration.TotalSeconds))
            PositionLabel.Text = $"{player.Position:hh\:mm\:ss} / {player.Duration:hh\:mm\:ss}"
            PlayPause.Text = If(player.Playing, "إيقاف مؤقت", "تشغيل")
            PlayPause.ImageOptions.SvgImage = If(player.Playing, PauseSvg, PlaySvg)
        Finally
            updating = False
        End Try
    End Sub

    Private Sub TogglePlayback(sender As Object, e As EventArgs) Handles PlayPause.Click
        Try
            If player.Playing Then
                player.Pause()
            Else
                player.Play()
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر تشغيل الصوت.", ex, "UcArchiveAudioPlayer.TogglePlayback", Me, "تعذر تشغيل الصوت: " & ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Sub

    Private Sub Seek(sender As Object, e As EventArgs) Handles Timeline.EditValueChanged
        ' Reverses the per-mille mapping: 250 on a 120 s track seeks to 30 s.
        If Not updating Then player.Position = TimeSpan.FromSeconds(player.Duration.TotalSeconds * Timeline.Value / 1000)
    End Sub

    Private Sub ChangeVolume(sender As Object, e As EventArgs) Handles VolumeControl.EditValueChanged
        ' Divides by 100, so a control value of 50 sets volume 0.5.
        player.Volume = CSng(VolumeControl.Value / 100)
    End Sub

    Private Sub Skip(sender As Object, e As EventArgs) Handles BackTen.Click, ForwardTen.Click
        player.Position += TimeSpan.FromSeconds(If(sender Is BackTen, -10, 10))
    End Sub
End Class
