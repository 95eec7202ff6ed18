''' <summary>
''' Event data holding several identifiers and a status string, whose string properties start empty,
''' plus a read-only service Guid list that starts empty and is filled in place.
''' </summary>
Public NotInheritable Class LabDeviceReceivedEventArgs
    Inherits EventArgs

    Public Property CompanyKey As String = ""
    Public Property InstrumentID As Long
    Public Property InstrumentName As String = ""
    Public Property EiadaNo As Long
    Public Property MessageID As Long
    Public Property Status As String = ""
    Public Property SpecimenID As Long
    Public ReadOnly Property Services As New List(Of Guid)

End Class
