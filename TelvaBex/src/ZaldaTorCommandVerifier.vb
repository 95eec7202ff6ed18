Imports System.Security.Cryptography
Imports System.Text
Imports System.Globalization

''' <summary>
''' يُحقّق توقيع RSA-SHA256 المُرسَل من سيرفر الدعم لكل أمر دعم، مع فحص انتهاء صلاحيته.
''' المفتاح العام ضُمّن في التطبيق وقت البناء (مفتاح عام فقط، لا مفتاح خاص).
''' </summary>
Public NotInheritable Class ZaldaTorCommandVerifier

    ''' <summary>المفتاح العام بصيغة RSAKeyValue XML.</summary>
    Public Const PublicKeyXml As String = "<RSAKeyValue><Modulus>vvWV5NADqpuHkxDtRWzpIk+LG8U1VoNvu7tOJ+ZPGH/b2HN+9rfgnUisRdZHfccFc1xom01id5UdFr3xhPlrIzNKbC7XFZz59aedEEVvA0oGloyvYOUPpT0DaO7c1CHPUKj4NzhBut0hzrcmbZKpE8lk4SH0dSn7B+e4ubF9pZkFE748ia6JJlyzEQVYwGhgJJpxfnlK274DiSAvH6DuRJ8Gu69ngfZ1X9UQmu35iSoi77hhZryZc4YJjl2k0f46RyAuXeQrnAeNWcDnC2lm6U1kG7O2OpszFBcz6DMfgZjORhS9VGecLqrAykxkpMUobKvsy1ub/rtlGp1xtzZpAJ7/3ZbdApQF4eCnHw4G7IR+JBRobxzu5a6Heh2j6CtS+9YyjlqTH/f2L1VgNpZL+NuHS0ghzrolp6kYq615IGyGNRdBAel2RWMGGNEJaI8uxyGz9Z3x6W1plRBgnMPb+TITFHY00jUZDxOu0MAWEVefrfQ5Jx2D+MCpEOsuZ5Q1</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>"

    Private Sub New()
    End Sub

#Region "Canonical bytes"

    ''' <summary>
    ''' يبني الصورة القانونية للتوقيع. يجب أن تتطابق بايت-بايت مع ما يحسبه السيرفر عند التوقيع:
    ''' <code>VELRATO-CMD-V1|{commandGuid:D}|{customerId}|{targetDeviceId|*}|{kind}|{elevated?1:0}|{expiresUtc ISO-8601}Z|{sha256(payloadJson) hex}</code>
    ''' يغيّر هذا الشكل نسخة الحماية (VELRATO-CMD-V1) إن استدعت الحاجة لإضافة حقل.
    ''' </summary>
    Public Shared Function BuildCanonical(ticket As ZaldaTorCommandTicket) As String
        ' Check rejects a null ticket before this runs, so the empty string is never verified.
        If ticket Is Nothing Then Return String.Empty
        Dim pj As String
        Using sha As SHA256 = SHA256.Create()
            ' The hash covers the exact UTF-8 bytes of the payload text. Any change to whitespace
            ' or key order changes the canonical string. A null payload hashes as an empty string.
            pj = HexUpper(sha.ComputeHash(Encoding.UTF8.GetBytes(If(ticket.PayloadJson, String.Empty))))
        End Using
        Dim tdid = If(ticket.TargetDeviceId.HasValue, ticket.TargetDeviceId.Value.ToString(CultureInfo.InvariantCulture), "*")
        ' SpecifyKind relabels the value without converting it, so a Local time would be read as
        ' UTC. Fractional seconds are dropped: 10:00:00.750 is written as 10:00:00Z.
        Dim exp = DateTime.SpecifyKind(ticket.ExpiresUtc, DateTimeKind.Utc).ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture) & "Z"
        Return String.Join("|",
            "VELRATO-CMD-V1",
            ticket.CommandGuid.ToString("D"),
            ticket.CustomerId.ToString(CultureInfo.InvariantCulture),
            tdid,
            If(ticket.Kind, String.Empty),
            If(ticket.Elevated, "1", "0"),
            exp,
            pj)
    End Function

#End Region

#Region "Verification"

    ''' <summary>
    ''' يتحقّق من التوقيع. يُرجع <c>Nothing</c> عند النجاح، أو سببًا قصيرًا
    ''' (SIGNATURE_INVALID أو SIGNATURE_EXPIRED).
    ''' </summary>
    Public Shared Function Check(ticket As ZaldaTorCommandTicket, utcNow As DateTime) As String
        If ticket Is Nothing Then Return "SIGNATURE_INVALID"
        If String.IsNullOrWhiteSpace(ticket.Kind) Then Return "SIGNATURE_INVALID"
        ' Signatures shorter than 64 bytes are rejected before any RSA work is done.
        If ticket.Signature Is Nothing OrElse ticket.Signature.Length < 64 Then Return "SIGNATURE_INVALID"

        ' Expiry is checked before the signature, so an expired ticket reports SIGNATURE_EXPIRED
        ' even if its signature would also fail. Expiry equal to utcNow counts as expired.
        If DateTime.SpecifyKind(ticket.ExpiresUtc, DateTimeKind.Utc) <= utcNow Then
            Return "SIGNATURE_EXPIRED"
        End If

        Dim canonical = BuildCanonical(ticket)
        Try
            Using rsa As New RSACryptoServiceProvider()
                ' This stops the imported public key from being stored in a key container.
                rsa.PersistKeyInCsp = False
                rsa.FromXmlString(PublicKeyXml)
                If Not rsa.VerifyData(Encoding.UTF8.GetBytes(canonical), "SHA256", ticket.Signature) Then
                    Return "SIGNATURE_INVALID"
                End If
            End Using
        Catch
            Return "SIGNATURE_INVALID"
        End Try
        Return Nothing
    End Function

#End Region

#Region "Helpers"

    ''' <summary>
    ''' Each byte gives two uppercase hex digits, which is the form the canonical string requires.
    ''' </summary>
    Public Shared Function HexUpper(bytes As Byte()) As String
        Dim sb As New StringBuilder(bytes.Length * 2)
        For Each b In bytes
            sb.Append(b.ToString("X2", CultureInfo.InvariantCulture))
        Next
        Return sb.ToString()
    End Function

#End Region

End Class
