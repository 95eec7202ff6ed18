''' <summary>Outcome of saving a clinic type with its account.</summary>
Public Class HospitalClinicTypeSaveResult
    Public Property Success As Boolean
    Public Property Message As String = ""
    Public Property EiadaTypeNo As Long
    Public Property TreeID As Long
End Class
