' Decides whether a support command ticket is authentic and unexpired by checking an RSA signature
' over a canonical text form of the ticket against an embedded public key. BuildCanonical joins a
' fixed version tag and the ticket fields with pipes and ends with the uppercase hex SHA-256 of
' the payload JSON, so the payload is bound through its hash. Check does its cheap rejections
' first, then builds the canonical text and verifies it, returning an error code or Nothing when
' the ticket is accepted. The signer must produce byte-identical canonical text for verification
' to pass.
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' التحقّق من توقيع RSA-SHA256 لأوامر الدعم.
'''
''' المفتاح العام مدمج هنا (نسخة XML كما يأتي من
''' RSACryptoServiceProvider.ToXmlString(False)).
''' </summary>
Public NotInheritable Class ZaldaTorCommandVerifier

    ''' <summary>
    ''' This holds only the modulus and exponent, so it can verify signatures but not create them.
    ''' </summary>
    Public Const PublicKeyXml As String =
        "<RSAKeyValue><Modulus>" &
        "vvWV5NADqpuHkxDtRWzpIk+LG8U1VoNvu7tOJ+ZPGH/b2HN+9rfgnUisRdZHfccFc1xom01id5UdFr3xhP" &
        "lrIzNKbC7XFZz59aedEEVvA0oGloyvYOUPpT0DaO7c1CHPUKj4NzhBut0hzrcmbZKpE8lk4SH0dSn7B+e4" &
        "ubF9pZkFE748ia6JJlyzEQVYwGhgJJpxfnlK274DiSAvH6DuRJ8Gu69ngfZ1X9UQmu35iSoi77hhZryZc4" &
        "YJjl2k0f46RyAuXeQrnAeNWcDnC2lm6U1kG7O2OpszFBcz6DMfgZjORhS9VGecLqrAykxkpMUobKvsy1ub" &
        "/rtlGp1xtzZpAJ7/3ZbdApQF4eCnHw4G7IR+JBRobxzu5a6Heh2j6CtS+9YyjlqTH/f2L1VgNpZL+NuHS0" &
        "ghzrolp6kYq615IGyGNRdBAel2RWMGGNEJaI8uxyGz9Z3x6W1plRBgnMPb+TITFHY00jUZDxOu0MAWEVef" &
        "rfQ5Jx2D+MCpEOsuZ5Q1" &
        "</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>"

    Private Sub New()
    End Sub

    ''' <summary>يبني السلسلة الكانونية التي يوقّعها الـ Worker.</summary>
    Public Shared Function BuildCanonical(ticket As ZaldaTorCommandTicket) As String
        If ticket Is Nothing Then Return String.Empty
        Dim bodyHashHex As String
        Using sha As SHA256 = SHA256.Create()
            Dim bodyBytes As Byte() = Encoding.UTF8.GetBytes(If(ticket.PayloadJson, String.Empty))
            bodyHashHex = HexUpper(sha.ComputeHash(bodyBytes))
        End Using
        ' A ticket with no target device is written as *, and otherwise the id is written with
        ' invariant digits.
        Dim targetText As String = If(ticket.TargetDeviceId.HasValue, ticket.TargetDeviceId.Value.ToString(CultureInfo.InvariantCulture), "*")
        ' The kind is set to UTC without converting the value, and fractional seconds are dropped,
        ' so a time of 14:05:09.7 is written as T14:05:09Z.
        Dim expiresText As String = DateTime.SpecifyKind(ticket.ExpiresUtc, DateTimeKind.Utc).ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture) & "Z"
        ' The field order and the exact text are the signed contract, so reordering, adding or
        ' reformatting a field makes every existing signature fail.
        Return String.Join("|", New String() {
            "VELRATO-CMD-V1",
            ticket.CommandGuid.ToString("D"),
            ticket.CustomerId.ToString(CultureInfo.InvariantCulture),
            targetText,
            If(ticket.Kind, String.Empty),
            If(ticket.Elevated, "1", "0"),
            expiresText,
            bodyHashHex
        })
    End Function

    ''' <summary>
    ''' يتحقق من التوقيع + انتهاء الصلاحية.
    ''' يرجع Nothing عند النجاح، أو اسم الخطأ:
    ''' SIGNATURE_INVALID، SIGNATURE_EXPIRED.
    ''' </summary>
    Public Shared Function Check(ticket As ZaldaTorCommandTicket, utcNow As DateTime) As String
        If ticket Is Nothing Then Return "SIGNATURE_INVALID"
        If String.IsNullOrWhiteSpace(ticket.Kind) Then Return "SIGNATURE_INVALID"
        ' A missing signature, or one shorter than 64 bytes, is rejected before any cryptographic
        ' work.
        If ticket.Signature Is Nothing OrElse ticket.Signature.Length < 64 Then Return "SIGNATURE_INVALID"
        ' Expiry is checked before the signature, so an expired ticket reports SIGNATURE_EXPIRED
        ' even when its signature is also bad, and a ticket whose expiry equals utcNow counts as
        ' expired.
        If DateTime.SpecifyKind(ticket.ExpiresUtc, DateTimeKind.Utc) <= utcNow Then Return "SIGNATURE_EXPIRED"

        Dim canonical As String = BuildCanonical(ticket)
        Try
            Using rsa As New RSACryptoServiceProvider()
                ' Keeps the imported public key out of the machine key store, because the provider
                ' lives only for this one verification.
                rsa.PersistKeyInCsp = False
                rsa.FromXmlString(PublicKeyXml)
                If Not rsa.VerifyData(Encoding.UTF8.GetBytes(canonical), "SHA256", ticket.Signature) Then
                    Return "SIGNATURE_INVALID"
                End If
            End Using
        Catch
            ' Any failure while loading the key or verifying is reported as an invalid signature
            ' instead of being thrown.
            Return "SIGNATURE_INVALID"
        End Try
        Return Nothing
    End Function

    Public Shared Function HexUpper(bytes As Byte()) As String
        ' Each byte becomes two uppercase hex digits, so a 32-byte SHA-256 digest becomes 64
        ' characters.
        Dim sb As New StringBuilder(bytes.Length * 2)
        For Each b As Byte In bytes
            sb.Append(b.ToString("X2", CultureInfo.InvariantCulture))
        Next
        Return sb.ToString()
    End Function
End Class
