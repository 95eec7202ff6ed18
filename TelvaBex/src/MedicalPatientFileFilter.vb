''' <summary>
''' Holds patient-file search criteria: optional dates, text, and clinic number.
''' </summary>
Public NotInheritable Class MedicalPatientFileFilter
    Public Property FromDate As Nullable(Of Date)
    Public Property ToDate As Nullable(Of Date)
    Public Property SearchText As String = String.Empty
    Public Property EiadaNo As Long
End Class
