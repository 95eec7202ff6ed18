' Turns typed phone numbers into "+digits" international form and converts the Libyan local and
' bare 218 forms to +218. It splits a normalized number into the account's country code and mobile
' fields, and tells whether stored account phone fields hold a real number. ToAccountFields runs
' Normalize first, so invalid input throws ArgumentException with an Arabic message before any
' splitting. Splitting uses a fixed set of calling codes.
Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Public NotInheritable Class VelratoWhatsAppE164
    ''' <summary>
    ''' Calling codes matched when splitting; entries are 1 to 3 digits, looked up ordinally.
    ''' </summary>
    Private Shared ReadOnly AccountCallingCodes As New HashSet(Of String)(
        ("1 20 211 212 213 216 218 220 221 222 223 224 225 226 227 228 229 230 231 232 233 234 " &
        "235 236 237 238 239 240 241 242 243 244 245 248 249 250 251 252 253 254 255 256 257 " &
        "258 260 261 263 264 265 266 267 268 269 27 291 30 31 32 33 34 351 352 353 354 355 " &
        "356 357 358 359 36 370 371 372 373 374 375 376 377 378 379 380 381 382 385 386 387 " &
        "389 39 40 41 420 421 423 43 44 45 46 47 48 49 501 502 503 504 505 506 507 509 51 52 " &
        "53 54 55 56 57 58 591 592 593 595 597 598 60 61 62 63 64 65 66 670 673 674 675 676 " &
        "677 678 679 680 685 686 688 691 692 7 81 82 84 850 855 856 86 880 90 91 92 93 94 95 " &
        "960 961 962 963 964 965 966 967 968 970 971 972 973 974 975 976 977 98 992 993 994 " &
        "995 996 998").Split(" "c),
        StringComparer.Ordinal)

    Private Sub New()
    End Sub

    Public Shared Function Normalize(ByVal value As String) As String
        If String.IsNullOrWhiteSpace(value) Then
            Throw New ArgumentException("رقم هاتف واتساب مطلوب.", NameOf(value))
        End If

        Dim text As String = value.Trim()
        ' Any Latin letter rejects the whole input instead of being stripped.
        If Regex.IsMatch(text, "[A-Za-z]") Then
            Throw New ArgumentException("رقم هاتف واتساب غير صالح.", NameOf(value))
        End If

        ' Only spaces, hyphens, parentheses and dots are removed; any other symbol stays and then
        ' fails the final pattern.
        Dim normalized As String = Regex.Replace(text, "[\s\-\(\)\.]", String.Empty)
        If normalized.StartsWith("00", StringComparison.Ordinal) Then
            normalized = "+" & normalized.Substring(2)
        End If

        ' 0912345678 becomes +218912345678; a bare 218912345678 just gets a leading plus.
        If normalized.StartsWith("0", StringComparison.Ordinal) AndAlso Regex.IsMatch(normalized, "^09[0-9]{8}$") Then
            normalized = "+218" & normalized.Substring(1)
        ElseIf Not normalized.StartsWith("+", StringComparison.Ordinal) AndAlso Regex.IsMatch(normalized, "^2189[0-9]{8}$") Then
            normalized = "+" & normalized
        End If

        ' After 00 is turned into +, input such as 00218091... arrives here as +218091... and is
        ' rejected.
        If normalized.StartsWith("+2180", StringComparison.Ordinal) Then
            Throw New ArgumentException("رقم الهاتف الليبي الدولي لا يقبل صفر البداية.", NameOf(value))
        End If

        ' Requires a plus, then a non-zero digit, then 7 to 14 more digits, for 8 to 15 digits in
        ' total.
        If Not Regex.IsMatch(normalized, "^\+[1-9][0-9]{7,14}$") Then
            Throw New ArgumentException("رقم هاتف واتساب يجب أن يكون بصيغة دولية واضحة.", NameOf(value))
        End If

        Return normalized
    End Function

    Friend Shared Function IsMissingAccountPhone(ByVal countryCode As String, ByVal phone As String) As Boolean
        Dim compactPhone As String = CompactAccountPhoneValue(phone)
        ' Empty, "0" or "+" alone count as missing.
        If compactPhone = String.Empty OrElse compactPhone = "0" OrElse compactPhone = "+" Then Return True

        ' The plus and a leading 00 are dropped from the country code, and an empty code defaults
        ' to 218. The phone counts as missing when it is only that code, written bare or with + or
        ' 00.
        Dim compactCountryCode As String = CompactAccountPhoneValue(countryCode).TrimStart("+"c)
        If compactCountryCode.StartsWith("00", StringComparison.Ordinal) Then compactCountryCode = compactCountryCode.Substring(2)
        If compactCountryCode = String.Empty Then compactCountryCode = "218"
        Return compactPhone = compactCountryCode OrElse
               compactPhone = "+" & compactCountryCode OrElse
               compactPhone = "00" & compactCountryCode
    End Function

    Friend Shared Sub ToAccountFields(ByVal recipient As String, ByRef countryCode As String, ByRef mobileNo As String)
        Dim digits As String = Normalize(recipient).Substring(1)

        ' Longest prefix wins because three-digit codes are tried first: +218912345678 matches
        ' "218", giving countryCode "+218" and mobileNo "912345678". Normalize guarantees at least
        ' 8 digits, so Substring cannot overflow.
        For codeLength As Integer = 3 To 1 Step -1
            Dim candidate As String = digits.Substring(0, codeLength)
            If AccountCallingCodes.Contains(candidate) Then
                countryCode = "+" & candidate
                mobileNo = digits.Substring(codeLength)
                Return
            End If
        Next

        ' With no known prefix, for example one starting 83, the country code is empty and the
        ' whole number with its plus goes into mobileNo.
        countryCode = String.Empty
        mobileNo = "+" & digits
    End Sub

    Private Shared Function CompactAccountPhoneValue(ByVal input As String) As String
        Dim stringBuilder As New StringBuilder()
        For Each character As Char In If(input, String.Empty)
            ' Separators and Unicode format characters such as direction marks are dropped; digits
            ' in any script become ASCII, so Arabic-Indic ٢ becomes 2. All other characters are
            ' kept.
            If Char.IsWhiteSpace(character) OrElse "-().".IndexOf(character) >= 0 OrElse Char.GetUnicodeCategory(character) = UnicodeCategory.Format Then Continue For
            If Char.IsDigit(character) Then
                stringBuilder.Append(CInt(Char.GetNumericValue(character)).ToString(CultureInfo.InvariantCulture))
            Else
                stringBuilder.Append(character)
            End If
        Next
        Return stringBuilder.ToString()
    End Function
End Class
