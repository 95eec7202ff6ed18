''' <summary>One WhatsApp session as the CalbeRo gateway reports it.</summary>
Friend NotInheritable Class SilaMicroVisionSessionRecord
    Public Property Id As Integer
    Public Property Name As String
    Public Property PhoneNumber As String
    Public Property Status As String
    Public Property ApiKey As String
End Class
