'*** WebServer buffer: one point owns the Web App URL format; it opens "/ar"
'    right after the authority.
Friend NotInheritable Class SilaWebAppUrl

    Public Const DefaultLocale As String = "ar"

    Private Sub New()
    End Sub

    Public Shared Function ForUser(origin As String) As String
        '*** WebServer buffer: render a typed address for the user; a bare
        '    http(s)://domain is completed with "/ar", anything else is
        '    returned trimmed as typed. A missing input is empty input.
        If String.IsNullOrWhiteSpace(origin) Then Return ""
        Dim s = origin.Trim()
        Dim parsed As Uri = Nothing
        If Not Uri.TryCreate(s, UriKind.Absolute, parsed) Then Return s
        If parsed.Scheme <> Uri.UriSchemeHttp AndAlso parsed.Scheme <> Uri.UriSchemeHttps Then Return s
        If parsed.AbsolutePath <> "/" OrElse parsed.Query <> "" OrElse parsed.Fragment <> "" Then Return s
        Return parsed.GetLeftPart(UriPartial.Authority) & "/" & DefaultLocale
    End Function

    Public Shared Function OriginOf(url As String) As String
        '*** WebServer buffer: reduce an address to scheme://authority with
        '    a trailing slash, so the "/" and "/ar" routes of one server
        '    share the key.
        If String.IsNullOrWhiteSpace(url) Then Return ""
        Dim parsed As Uri = Nothing
        If Not Uri.TryCreate(url.Trim(), UriKind.Absolute, parsed) Then Return url.Trim()
        Return parsed.GetLeftPart(UriPartial.Authority) & "/"
    End Function

End Class
