''' <summary>
''' Single in-system availability gate for Velrato Store user-control integration.
''' </summary>
Public NotInheritable Class VelratoStoreAvailability
    ''' <summary>
    ''' Prevents instantiation.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>True only when the running system type is Velrato.</summary>
    Public Shared ReadOnly Property IsAvailable() As Boolean
        Get
            ' Convert.ToString turns a missing name into an empty string, so it compares as
            ' unavailable instead of throwing. Case is ignored.
            Return String.Equals(Convert.ToString(TelvaBexModule.SystemTypeName), "Velrato", StringComparison.OrdinalIgnoreCase)
        End Get
    End Property

    ''' <summary>
    ''' Throws when the Velrato integration engine is requested without the required in-system context.
    ''' </summary>
    Public Shared Sub RequireAvailable()
        ' Callers get an exception, not a false result.
        If Not IsAvailable Then Throw New UnauthorizedAccessException("تكامل المتجر متاح في نظام سيلا فقط")
    End Sub
End Class
