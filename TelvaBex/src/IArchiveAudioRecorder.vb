''' <summary>
''' Disposable recorder contract: start on a named device, pause, resume, finish, and poll a
''' VelratoAudioStatus.
''' </summary>
Public Interface IArchiveAudioRecorder
    Inherits IDisposable
    Sub Start(ByVal device As String)
    Sub Pause()
    Sub [Resume]()
    Sub Finish()
    Function Poll() As VelratoAudioStatus
End Interface
