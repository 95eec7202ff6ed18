''' <summary>
''' Holds a Sila Web server version string, its SHA-256 and URL.
''' </summary>
Friend NotInheritable Class SilaWebServerVersionInfo
    Public Property Version As String = ""
    Public Property Sha256 As String = ""
    Public Property Url As String = ""
End Class
