' Turns one store HTTP attempt into a single code that callers can compare, built from the status,
' the store's own code and the transport failure.
Imports System.Net

''' <summary>Classifies one transport attempt only; no business decision or orchestration belongs here.</summary>
Public NotInheritable Class SilaStoreHttpResult
    Public Property Status As Integer
    Public Property StoreCode As String = ""
    Public Property Failure As String = ""
    Public Property ServerDate As DateTimeOffset?
    Public Property RetryAfterSeconds As Double
    ''' <summary>
    ''' Example: a 409 with any other store code gives HTTP_409, and status 0 with an empty Failure
    ''' gives network_error.
    ''' </summary>
    Public ReadOnly Property Code As String
        Get
            If Status = CInt(System.Net.HttpStatusCode.Conflict) AndAlso
               (StoreCode = "nonce_replayed" OrElse StoreCode = "event_id_conflict") Then Return StoreCode
            If Status > 0 Then Return "HTTP_" & Status.ToString(Globalization.CultureInfo.InvariantCulture)
            Return If(Failure = "timeout", "timeout", "network_error")
        End Get
    End Property
End Class
