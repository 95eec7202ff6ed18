''' <summary>
''' Holds a ribbon load state with its request version and error text.
''' </summary>
Public NotInheritable Class SilaWorkspaceDynamicRibbonSnapshot
    Public Property State As SilaWorkspaceDynamicRibbonLoadState
    Public Property RequestVersion As Integer
    Public Property ErrorMessage As String = String.Empty
End Class
