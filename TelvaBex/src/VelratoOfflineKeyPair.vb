''' <summary>
'''     An RSA keypair held as XML key strings.
''' </summary>
Public NotInheritable Class VelratoOfflineKeyPair

    Private _PublicKey As String
    Private _PrivateKey As String

    Public ReadOnly Property PublicKey() As String
        Get
            Return _PublicKey
        End Get
    End Property

    Public ReadOnly Property PrivateKey() As String
        Get
            Return _PrivateKey
        End Get
    End Property

    ''' <summary>
    ''' Stores both strings as given, without validation; CreateRsaKeyPair passes the public-only
    ''' XML first and the full private XML second.
    ''' </summary>
    Public Sub New(publicKey As String, privateKey As String)
        _PublicKey = publicKey
        _PrivateKey = privateKey
    End Sub

End Class
