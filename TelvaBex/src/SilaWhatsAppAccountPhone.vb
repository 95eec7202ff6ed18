Option Strict On
Option Explicit On

''' <summary>
''' Holds the display name and phone number parts of a WhatsApp account.
''' </summary>
Public NotInheritable Class SilaWhatsAppAccountPhone
    ''' <summary>
    ''' Gets or sets the display name used inside Sila.
    ''' </summary>
    Public Property AccountDisplayName As String

    ''' <summary>
    ''' Gets or sets the country code.
    ''' </summary>
    Public Property CountryCode As String

    ''' <summary>
    ''' Gets or sets the mobile number.
    ''' </summary>
    Public Property MobileNo As String
End Class
