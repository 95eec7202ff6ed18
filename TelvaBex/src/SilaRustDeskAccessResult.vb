''' <summary>
''' Property bag reporting readiness, service state, RustDesk id and a message.
''' </summary>
Public NotInheritable Class SilaRustDeskAccessResult
    Public Property IsReady As Boolean
    Public Property ServiceState As String
    Public Property RustDeskId As String
    Public Property Message As String
End Class
