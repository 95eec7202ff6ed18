''' <summary>
'''     Thrown by <see cref="VelratoOfflineCrypto"/>; Code carries only a short
'''     failure reason.
''' </summary>
Public NotInheritable Class VelratoOfflineCryptoException
    Inherits Exception

    Private _Code As String

    Public ReadOnly Property Code() As String
        Get
            Return _Code
        End Get
    End Property

    ''' <summary>
    ''' The message embeds the code, which is always a short fixed word such as "key" or
    ''' "unprotect".
    ''' </summary>
    Public Sub New(code As String)
        MyBase.New("Offline crypto failure: " & code)
        _Code = code
    End Sub

End Class
