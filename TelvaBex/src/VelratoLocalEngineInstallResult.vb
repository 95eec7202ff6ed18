''' <summary>
''' Yerel motor hizmetini hazirlama isleminin sonucu.
''' </summary>
Public NotInheritable Class VelratoLocalEngineInstallResult
    Public Property Ok As Boolean
    ''' <summary>
    ''' Code starts as Failed and Ok as False, so a result whose fields are never set reads as a
    ''' failure.
    ''' </summary>
    Public Property Code As SilaLocalEngineInstallCode = SilaLocalEngineInstallCode.Failed
    ''' <summary>
    ''' Message and Detail start empty rather than Nothing.
    ''' </summary>
    Public Property Message As String = ""
    Public Property Detail As String = ""
    Public Property ExitCode As Integer
    Public Property RebootRequired As Boolean
    Public Property Calm As Boolean
    Public Property LogPath As String = ""

    Public Property Resolution As VelratoLocalEngineResolution
    Public Property Instance As VelratoLocalEngineInstanceResult
End Class
