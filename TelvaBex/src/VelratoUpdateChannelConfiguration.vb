''' <summary>Dedicated updater archive channel; installer and archive payloads stay separated.</summary>
Public NotInheritable Class VelratoUpdateChannelConfiguration
    ''' <summary>
    ''' Private constructor stops instantiation, so the class only groups constants.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Const VersionFeedUrl As String = "https://downloads.example/VersionNumber.txt"
    Public Const ArchiveUrl As String = "https://downloads.example/TelvaBex-Update.rar"
End Class

Public NotInheritable Class VelratoUpdateInstallerChannel
    ''' <summary>
    ''' Same private-constructor pattern: constants only, never instances.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Const InstallerUrl As String = "https://downloads.example/TelvaBex-Setup.exe"
    ''' <summary>
    ''' Kept apart from ArchiveUrl, which belongs to the dedicated update channel.
    ''' </summary>
    Public Const FullFilesUrl As String = "https://downloads.example/TelvaBex-Files.rar"
End Class
