''' <summary>
''' Holds an age span, a UTC build time and an older-than-server-change flag.
''' </summary>
Public NotInheritable Class SilaOfflineSnapshotAge
    Public Age As TimeSpan
    Public BuiltUtc As Date
    Public OlderThanKnownServerChange As Boolean
End Class
