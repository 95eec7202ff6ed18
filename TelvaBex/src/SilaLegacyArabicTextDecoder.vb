Imports System.Text

''' <summary>
''' يفتح السجلات القديمة التي كُتب نصها العربي كنص ANSI بترميز خاطئ.
''' المعيار مقصود: أي ترميز نادر غير مخمّن، ونجاح الإرجاع يشترط تطابق البايتات ذهابًا وإيابًا.
''' </summary>
Public NotInheritable Class SilaLegacyArabicTextDecoder
    Private Shared ReadOnly Windows1252 As Encoding =
        Encoding.GetEncoding(1252, EncoderFallback.ExceptionFallback, DecoderFallback.ExceptionFallback)
    Private Shared ReadOnly Windows1256 As Encoding =
        Encoding.GetEncoding(1256, EncoderFallback.ExceptionFallback, DecoderFallback.ExceptionFallback)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' يرجع True عند استعادة نص عربي واضح. لا يعدل أي مصدر، ولا يقبل
    ''' الترميزات المشكوك فيها مثل ISO-8859-1 أو CP850 لأنها تعطي قراءات
    ''' طبيعية قد تكون عربية غير مقصودة.
    ''' </summary>
    Public Shared Function TryDecode(value As String, ByRef decoded As String) As Boolean
        ' On every False return, decoded holds the input, or an empty string for Nothing.
        decoded = If(value, "")
        ' Blank text, text with replacement characters, and text already holding Arabic are left
        ' as they are.
        If String.IsNullOrWhiteSpace(value) OrElse value.IndexOf(ChrW(&HFFFD)) >= 0 OrElse
           ContainsArabic(value) Then
            Return False
        End If

        Try
            ' Both encodings throw instead of substituting, so a character that cannot be encoded
            ' ends in False rather than a replaced character.
            Dim bytes As Byte() = Windows1252.GetBytes(value)
            Dim recoveredArabic As String = Windows1256.GetString(bytes)
            If String.Equals(recoveredArabic, value, StringComparison.Ordinal) OrElse
               recoveredArabic.IndexOf(ChrW(&HFFFD)) >= 0 Then
                Return False
            End If

            ' Encoding back must give exactly the original text, so only a lossless reading is
            ' accepted.
            Dim roundTrip As Byte() = Windows1256.GetBytes(recoveredArabic)
            If Not String.Equals(Windows1252.GetString(roundTrip), value, StringComparison.Ordinal) Then
                Return False
            End If

            Dim arabicLetters As Integer
            Dim visibleCharacters As Integer
            For Each character As Char In recoveredArabic
                If Not Char.IsWhiteSpace(character) Then
                    visibleCharacters += 1
                    If IsArabic(character) Then
                        arabicLetters += 1
                    End If
                End If
            Next

            ' Needs at least two Arabic letters, making up more than half of the non-space
            ' characters. Example: 3 of 5 passes; 2 of 4 fails because 2*2 <= 4.
            If arabicLetters < 2 OrElse visibleCharacters = 0 OrElse arabicLetters * 2 <= visibleCharacters Then
                Return False
            End If

            decoded = recoveredArabic
            Return True
        Catch ex As EncoderFallbackException
            Return False
        Catch ex As DecoderFallbackException
            Return False
        End Try
    End Function

    Private Shared Function ContainsArabic(value As String) As Boolean
        For Each character As Char In value
            If IsArabic(character) Then Return True
        Next

        Return False
    End Function

    Private Shared Function IsArabic(character As Char) As Boolean
        Dim code As Integer = AscW(character)
        ' Covers the Arabic, Arabic Supplement, Arabic Extended-A and Arabic Presentation Forms-A
        ' and -B blocks.
        Return (code >= &H600 AndAlso code <= &H6FF) OrElse (code >= &H750 AndAlso code <= &H77F) OrElse
            (code >= &H8A0 AndAlso code <= &H8FF) OrElse (code >= &HFB50 AndAlso code <= &HFDFF) OrElse
            (code >= &HFE70 AndAlso code <= &HFEFF)
    End Function
End Class
