' نتيجة بند فحص في تهيئة المتجر مع نص حالته المعروض.
Public NotInheritable Class SilaStoreCheck
    Public Property Area As String = ""
    Public Property Title As String = ""
    Public Property State As String = "info"
    Public Property Result As String = ""
    Public Property Action As String = ""

    Public ReadOnly Property StateText() As String
        Get
            ' Maps the state code to its label; any other value, including the default info or an
            ' unexpected code, falls through to the information label.
            Select Case State
                Case "ok" : Return "جاهز"
                Case "warn" : Return "تنبيه"
                Case "error" : Return "ينقص"
            End Select
            Return "معلومة"
        End Get
    End Property
End Class
