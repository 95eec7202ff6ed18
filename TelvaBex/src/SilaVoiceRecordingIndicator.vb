''' <summary>
''' Builds the display state of a voice-recording indicator from a recording flag and a count of
''' elapsed seconds, and the private constructor means every instance comes from FromState.
''' </summary>
Public NotInheritable Class SilaVoiceRecordingIndicator

    Private Sub New()
    End Sub

    Public Property Visible As Boolean
    Public Property Caption As String

    Public Shared Function FromState(isRecording As Boolean, elapsedSeconds As Integer) As SilaVoiceRecordingIndicator
        ' When not recording, the indicator is hidden with an empty caption, and the elapsed
        ' seconds are ignored.
        If Not isRecording Then
            Return New SilaVoiceRecordingIndicator With {
                .Visible = False,
                .Caption = String.Empty
            }
        End If

        ' Negative seconds clamp to zero. The mm:ss format drops hours, so 3725 seconds shows as
        ' 02:05.
        Dim elapsed = TimeSpan.FromSeconds(Math.Max(0, elapsedSeconds))
        Return New SilaVoiceRecordingIndicator With {
            .Visible = True,
            .Caption = "● جاري التسجيل " & elapsed.ToString("mm\:ss")
        }
    End Function

End Class
