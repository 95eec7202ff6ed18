''' <summary>
''' Describes one entry in a batch of user history records. It carries the document type and ID, the
''' movement type and description, the event date, time and day name, and the user number, computer
''' name and version string that go with the event.
''' </summary>
Public NotInheritable Class VelratoUserHistoryBatchEntry
    Public Property DocumentType As Long
    Public Property DocumentID As Long
    Public Property MovementType As String
    Public Property EventDate As Date
    Public Property EventTime As TimeSpan
    Public Property DayName As String
    Public Property MovementDescription As String
    Public Property UserNumber As Long
    Public Property ComputerName As String
    Public Property VersionNumber As String
End Class
