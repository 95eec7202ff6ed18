''' <summary>
''' The one audio capture session this program runs at a time. Acquire refuses while another
''' lease is held; Dispose gives the session back.
''' </summary>
Public NotInheritable Class VelratoAudioSessionLease
    Implements IDisposable

    Private Shared ReadOnly Gate As New Object()
    Private Shared _held As Boolean
    Private _released As Boolean

    Private Sub New()
    End Sub

    Public Shared Function Acquire() As VelratoAudioSessionLease
        SyncLock Gate
            If _held Then Throw New InvalidOperationException("يوجد تسجيل صوتي آخر قيد التشغيل.")
            _held = True
        End SyncLock
        Return New VelratoAudioSessionLease()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        SyncLock Gate
            If _released Then Return
            _released = True
            _held = False
        End SyncLock
    End Sub
End Class
