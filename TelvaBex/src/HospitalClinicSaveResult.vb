''' <summary>Outcome of saving a clinic (department): its number, its type and the account it got.</summary>
Public Class HospitalClinicSaveResult
    Public Property Success As Boolean
    Public Property Message As String = ""
    Public Property EiadaNo As Long
    Public Property EiadaTypeNo As Long
    Public Property TreeID As Long
End Class
