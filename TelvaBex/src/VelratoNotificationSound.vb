''' <summary>
''' Plays a notification sound: Ring.mp3 from the startup folder through one reused Windows Media
''' Player object when the file exists, otherwise an embedded resource through a cached SoundPlayer.
''' When RingPlayerOverride is set, it receives the path or "embedded:notification" instead. Any
''' exception is swallowed.
''' </summary>
Public Module VelratoNotificationSound
    Private _embedded As System.Media.SoundPlayer
    Private _mediaPlayer As Object ' WMPLib.WindowsMediaPlayer
    Friend Property RingPlayerOverride As Action(Of String) = Nothing

    Public ReadOnly Property RingPath As String
        Get
            Return System.IO.Path.Combine(System.Windows.Forms.Application.StartupPath, "Ring.mp3")
        End Get
    End Property

    Public Sub PlayRing()
        Try
            Dim fileExists As Boolean = System.IO.File.Exists(RingPath)
            If RingPlayerOverride IsNot Nothing Then
                RingPlayerOverride.Invoke(If(fileExists, RingPath, "embedded:notification"))
                Return
            End If
            If fileExists Then
                ' Reuse a single player instead of creating a new instance on each call.
                Dim player = TryCast(_mediaPlayer, WMPLib.WindowsMediaPlayer)
                If player Is Nothing Then
                    player = New WMPLib.WindowsMediaPlayer()
                    _mediaPlayer = player
                Else
                    ' Stops the sound still playing, so a repeated call starts the ring again from
                    ' the beginning.
                    player.controls.stop()
                End If
                player.URL = RingPath
                player.controls.play()
            Else
                ' Created on the first call without the file and reused afterwards.
                If _embedded Is Nothing Then _embedded = New System.Media.SoundPlayer(My.Resources.notification)
                _embedded.Play()
            End If
        Catch
        End Try
    End Sub
End Module
