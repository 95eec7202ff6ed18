''' <summary>
''' Chooses the name shown for a medical service from its Arabic and English names, treating nulls
''' as empty and trimming all inputs. Laboratory services show English when present, else Arabic. A
''' service counts as laboratory when labMarker is positive or the department type contains the
''' Arabic or English laboratory word, case-insensitively. Template-owned services drop a trailing "
''' (English)" copy from the Arabic name: "X (CBC)" with English "CBC" gives "X". Otherwise the
''' Arabic name is returned unchanged.
''' </summary>
Public NotInheritable Class MedicalServiceDisplayPolicy

    Private Sub New()
    End Sub

    Public Shared Function ResolveDisplayName(arabicName As String, englishName As String,
                                              departmentTypeName As String, labMarker As Long,
                                              templateOwned As Boolean) As String
        Dim arabic = (If(arabicName, "")).Trim()
        Dim english = (If(englishName, "")).Trim()
        Dim departmentType = (If(departmentTypeName, "")).Trim()
        If labMarker > 0 OrElse
           departmentType.IndexOf("مختبر", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
           departmentType.IndexOf("laboratory", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
           departmentType.IndexOf("lab", StringComparison.OrdinalIgnoreCase) >= 0 Then
            Return If(english.Length > 0, english, arabic)
        End If
        If templateOwned AndAlso english.Length > 0 Then
            Dim legacySuffix = " (" & english & ")"
            If arabic.EndsWith(legacySuffix, StringComparison.OrdinalIgnoreCase) Then _
                Return arabic.Substring(0, arabic.Length - legacySuffix.Length).Trim()
        End If
        Return arabic
    End Function

End Class
