''' <summary>
''' Input for creating one provider session from a phone number.
''' <see cref="Name"/> is the operator's display label; <see cref="PhoneNumber"/> is the
''' digits the session attaches to.
''' </summary>
Public NotInheritable Class VelratoWhatsAppSessionCreateRequest
    Public Property Name As String
    Public Property PhoneNumber As String
End Class

''' <summary>Automatic session result.</summary>
Public NotInheritable Class VelratoWhatsAppSessionDetails
    Public Property SessionId As String
    Public Property Status As SilaWhatsAppSessionStatus
    Public Property PhoneNumber As String
    Public Property ApiKey As String

    ''' <summary>
    ''' Shows only SessionId, so ApiKey never appears when the object is formatted.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "VelratoWhatsAppSessionDetails(" & If(SessionId, String.Empty) & ")"
    End Function
End Class

''' <summary>
''' Identity of one session owned by this license's admin credential. Deliberately has no
''' credential field.
''' </summary>
Public NotInheritable Class VelratoWhatsAppRemoteSessionSummary
    Public Property SessionId As String
    Public Property Name As String
    Public Property PhoneNumber As String
    Public Property Status As SilaWhatsAppSessionStatus

    ''' <summary>
    ''' Shows only SessionId, matching the details type.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "VelratoWhatsAppRemoteSessionSummary(" & If(SessionId, String.Empty) & ")"
    End Function
End Class
