' Holds a password verifier's iteration count, salt and hash, and converts them to and from a
' fixed 56-byte record. CreateVerifier fills an instance and VerifyPassword reads one. ToBytes
' writes the record, and TryParse checks it and reads it back into fresh arrays. The Imports lets
' BlockCopy be called unqualified.
Imports System.Buffer

''' <summary>
'''     The persisted 56-byte password verifier:
'''     "SOV\x01" || uint32BE(iterations) || salt(16) || hash(32).
''' </summary>
Public NotInheritable Class VelratoOfflineVerifier

    Private _Iterations As Integer
    Private _Salt As Byte()
    Private _Hash As Byte()

    ''' <summary>
    ''' Starts with empty arrays rather than Nothing. ToBytes needs at least 16 salt bytes and 32
    ''' hash bytes, so both must be assigned first.
    ''' </summary>
    Public Sub New()
        Salt = New Byte(-1) {}
        Hash = New Byte(-1) {}
    End Sub

    Public Property Iterations() As Integer
        Get
            Return _Iterations
        End Get
        Set
            _Iterations = Value
        End Set
    End Property

    Public Property Salt() As Byte()
        Get
            Return _Salt
        End Get
        Set
            _Salt = Value
        End Set
    End Property

    Public Property Hash() As Byte()
        Get
            Return _Hash
        End Get
        Set
            _Hash = Value
        End Set
    End Property

    ''' <summary>Serialises exactly 56 bytes.</summary>
    Public Function ToBytes() As Byte()
        ' Offsets: magic 0-3, iterations 4-7, salt 8-23, hash 24-55.
        Dim bytes(0 To 55) As Byte

        bytes(0) = AscW("S"c)
        bytes(1) = AscW("O"c)
        bytes(2) = AscW("V"c)
        bytes(3) = &H1

        ' Iterations must be non-negative for the unsigned conversion; 210000 is written as 00 03
        ' 34 50.
        Dim iterationBytes = VelratoOfflineCrypto.UInt32BE(CUInt(Iterations))
        BlockCopy(iterationBytes, 0, bytes, 4, 4)
        BlockCopy(Salt, 0, bytes, 8, 16)
        BlockCopy(Hash, 0, bytes, 24, 32)

        Return bytes
    End Function

    ''' <summary>
    '''     Parses verifier bytes.  Rejects wrong magic, wrong length, or an
    '''     iteration count out of range without deriving.
    ''' </summary>
    Public Shared Function TryParse(bytes As Byte(), ByRef verifier As VelratoOfflineVerifier) As Boolean
        verifier = Nothing

        If bytes Is Nothing OrElse bytes.Length <> 56 Then
            Return False
        End If

        If bytes(0) <> AscW("S"c) OrElse
           bytes(1) <> AscW("O"c) OrElse
           bytes(2) <> AscW("V"c) OrElse
           bytes(3) <> &H1 Then
            Return False
        End If

        Dim iterationCount As Long = VelratoOfflineCrypto.ReadUInt32BE(bytes, 4)
        ' Read as Long, the count must lie between 1000 and 100000000, so a corrupted field cannot
        ' trigger an enormous derivation.
        If iterationCount < VelratoOfflineCrypto.MinIterations OrElse
           iterationCount > 100000000L Then
            Return False
        End If

        Dim saltBytes(0 To 15) As Byte
        Dim hashBytes(0 To 31) As Byte
        ' Salt and hash are copied into new arrays, so the verifier does not share the caller's
        ' buffer.
        BlockCopy(bytes, 8, saltBytes, 0, 16)
        BlockCopy(bytes, 24, hashBytes, 0, 32)

        verifier = New VelratoOfflineVerifier() With {
            .Iterations = CInt(iterationCount),
            .Salt = saltBytes,
            .Hash = hashBytes
        }

        Return True
    End Function

End Class
