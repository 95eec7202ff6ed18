' Two download calls returning LocalEngineDownloadResult: GetSmall with Integer byte and seconds
' limits, and GetFile to a partial path with a Long limit and percent progress; both take a
' cancellation token.
Imports System.Threading

Friend Interface ILocalEngineDownloader
    Function GetSmall(ByVal url As String, ByVal maxBytes As Integer, ByVal timeoutSeconds As Integer, ByVal token As CancellationToken) As LocalEngineDownloadResult
    Function GetFile(ByVal url As String, ByVal partialPath As String, ByVal maxBytes As Long, ByVal progressPercent As Action(Of Integer), ByVal token As CancellationToken) As LocalEngineDownloadResult
End Interface
