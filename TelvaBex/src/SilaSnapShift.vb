''' <summary>
''' Holds a shift id, its number text and its local opening time.
''' </summary>
Public NotInheritable Class SilaSnapShift
    Public ShiftId As Long
    Public ShiftNo As String = String.Empty
    Public OpenLocal As Date
End Class
