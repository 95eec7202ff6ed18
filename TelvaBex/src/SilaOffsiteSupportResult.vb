''' <summary>
''' نتيجة فحص الدعم السحابي على السيرفر.
''' </summary>
Public NotInheritable Class SilaOffsiteSupportResult
    Public Property Success As Boolean
    Public Property AlreadyOnServerToday As Boolean
    ''' <summary>
    ''' Starts empty rather than Nothing, so it can be read before being set.
    ''' </summary>
    Public Property StateText As String = ""
End Class
