''' <summary>نوع مستند يعرفه المساعد: رمزه ونوعه واسمه ونظيره على الويب وخصائصه.</summary>
Friend NotInheritable Class VelratoAiDocKind

    ''' <summary>
    ''' String properties start empty rather than null and Supported starts True. DocumentType and
    ''' the Boolean flags keep their defaults of 0 and False until the caller sets them.
    ''' </summary>
    Public Sub New()
        Kind = ""
        Name = ""
        WebKind = ""
        LicenceScope = ""
        Supported = True
        Reason = ""
    End Sub

    Public Property Kind As String
    Public Property DocumentType As Integer
    Public Property Name As String
    Public Property WebKind As String
    Public Property PostedOnSave As Boolean
    Public Property LicenceScope As String
    Public Property Supported As Boolean
    Public Property Reason As String
    Public Property HasItems As Boolean
    Public Property AccountRequired As Boolean
    Public Property NoAccount As Boolean
    Public Property CostPriced As Boolean

End Class
