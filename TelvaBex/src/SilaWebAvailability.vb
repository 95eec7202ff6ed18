''' <summary>
''' سيلا ويب متاح فقط في نظام سيلا.
''' </summary>
Public NotInheritable Class SilaWebAvailability
    Private Sub New()
    End Sub
    Public Shared ReadOnly Property IsAvailable As Boolean
        Get
            ' A null SystemTypeName becomes "", so the feature is unavailable. The system's name is
            ' VelratoName, which the company choice sets.
            Return String.Equals(Convert.ToString(SystemTypeName), Convert.ToString(VelratoName), StringComparison.OrdinalIgnoreCase)
        End Get
    End Property
    Public Shared Sub RequireAvailable()
        If Not IsAvailable Then Throw New UnauthorizedAccessException("سيلا ويب متاح في نظام سيلا فقط")
    End Sub
End Class
