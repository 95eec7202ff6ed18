' Reads pasted text as either an API key or a numeric session id. TryParse strips quotes, angle
' brackets and a Bearer prefix. For http and https URLs it checks query parameters in order, then
' path segments from the end. Other text is tried as a session id first, then as an API key. The
' private constructor means instances come only from TryParse, each with exactly one of the two
' values set.
Imports System
Imports System.Globalization
Imports System.Text.RegularExpressions

Friend NotInheritable Class VelratoWhatsAppSessionReference
    Public Property ApiKey As String
    Public Property SessionId As String

    Private Sub New()
    End Sub

    Public ReadOnly Property HasApiKey As Boolean
        Get
            Return Not String.IsNullOrWhiteSpace(ApiKey)
        End Get
    End Property

    Public Shared Function TryParse(ByVal text As String, ByRef reference As VelratoWhatsAppSessionReference) As Boolean
        ' The reference stays Nothing on every False return.
        reference = Nothing

        If String.IsNullOrWhiteSpace(text) Then Return False

        Dim value As String = text.Trim().Trim(""""c, "'"c, "<"c, ">"c)
        ' Text longer than 2048 characters after trimming is rejected.
        If value.Length > 2048 Then Return False

        ' The prefix is matched case-insensitively; "bearer abc..." leaves "abc...".
        If value.StartsWith("Bearer ", StringComparison.OrdinalIgnoreCase) Then
            value = value.Substring(7).Trim()
        End If

        Dim parsedUri As Uri = Nothing
        If Uri.TryCreate(value, UriKind.Absolute, parsedUri) Then
            If parsedUri.Scheme = Uri.UriSchemeHttps OrElse parsedUri.Scheme = Uri.UriSchemeHttp Then
                ' Parts are checked in order and the first recognized key with a valid value wins.
                ' A recognized key with a bad value is skipped, and parts without "=" are ignored.
                Dim queryParts As String() = parsedUri.Query.TrimStart("?"c).Split("&"c)
                For Each part As String In queryParts
                    Dim keyValue As String() = part.Split(New Char() {"="c}, 2)
                    If keyValue.Length <> 2 Then Continue For

                    Dim key As String = Uri.UnescapeDataString(keyValue(0)).Trim().ToLowerInvariant()
                    Dim queryValue As String = Uri.UnescapeDataString(keyValue(1)).Trim()

                    If key = "api_key" OrElse key = "apikey" OrElse key = "key" OrElse key = "token" Then
                        If IsApiKeyShape(queryValue) Then
                            reference = New VelratoWhatsAppSessionReference() With {.ApiKey = queryValue}
                            Return True
                        End If
                    End If

                    If key = "session" OrElse key = "session_id" OrElse key = "id" Then
                        If IsSessionIdShape(queryValue) Then
                            reference = New VelratoWhatsAppSessionReference() With {.SessionId = queryValue}
                            Return True
                        End If
                    End If
                Next

                Dim segments As String() = parsedUri.AbsolutePath.Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries)
                For index As Integer = segments.Length - 1 To 0 Step -1
                    Dim segment As String = Uri.UnescapeDataString(segments(index)).Trim()
                    If IsSessionIdShape(segment) Then
                        reference = New VelratoWhatsAppSessionReference() With {.SessionId = segment}
                        Return True
                    End If
                Next
                ' A web URL with no match returns False here and never reaches the plain-text
                ' checks below.
                Return False
            End If
        End If

        ' Plain text of 1 to 9 digits becomes a session id; a longer digit string can still
        ' qualify as an API key.
        If IsSessionIdShape(value) Then
            reference = New VelratoWhatsAppSessionReference() With {.SessionId = value}
            Return True
        End If

        If IsApiKeyShape(value) Then
            reference = New VelratoWhatsAppSessionReference() With {.ApiKey = value}
            Return True
        End If

        Return False
    End Function

    Private Shared Function IsSessionIdShape(ByVal value As String) As Boolean
        Dim parsed As Integer
        ' Requires 1 to 9 digits, with no sign, spaces or separators (NumberStyles.None), and a
        ' value above zero, so "0" is rejected; the largest, 999999999, fits in Integer.
        Return Not String.IsNullOrWhiteSpace(value) AndAlso value.Length <= 9 AndAlso Integer.TryParse(value, NumberStyles.None, CultureInfo.InvariantCulture, parsed) AndAlso parsed > 0
    End Function

    Private Shared Function IsApiKeyShape(ByVal value As String) As Boolean
        ' Accepts 20 to 256 characters drawn from letters, digits, underscore, hyphen, dot and
        ' pipe; a value starting with "mvws" in any case is rejected.
        Return Not String.IsNullOrWhiteSpace(value) AndAlso Regex.IsMatch(value, "\A[A-Za-z0-9_\-\.\|]{20,256}\z", RegexOptions.CultureInvariant) AndAlso Not value.StartsWith("mvws", StringComparison.OrdinalIgnoreCase)
    End Function
End Class
