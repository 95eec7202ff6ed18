' Wraps one HttpClient that has a fixed base address, a JSON Accept header and a default bearer
' token taken from the constructor. Methods come in two forms. The plain ones (GetAsync,
' DeleteAsync, PostStringAsync, PutStringAsync, PostBytesAsync) send with that default token. The
' ones that take a token go through SendRequestAsync, which sets the bearer header on each
' request. UploadFileAsync reuses the constructor token through UploadFileBodyAsync. Responses
' come back unread, so callers check the status and body themselves.
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text
Imports System.IO
Public Class MVWasenderClient

    Private ReadOnly _httpClient As HttpClient
    Private ReadOnly _personalAccessToken As String

    ''' <summary>
    ''' A null, empty or whitespace-only token is rejected before anything is built. Surrounding
    ''' whitespace is trimmed, so " abc " is sent as "abc".
    ''' </summary>
    Public Sub New(personalAccessToken As String)

        If (String.IsNullOrWhiteSpace(personalAccessToken)) Then
            Throw New ArgumentException("Personal Access Token cannot be null or empty.", "personalAccessToken")
        End If

        Me._personalAccessToken = personalAccessToken.Trim()
        Me._httpClient = New HttpClient()

        ' Relative URLs passed to every method resolve against this base address.
        Me._httpClient.BaseAddress = New Uri("https://www.wasenderapi.com")
        Me._httpClient.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Bearer", Me._personalAccessToken)
        Me._httpClient.DefaultRequestHeaders.Accept.Clear()
        Me._httpClient.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
    End Sub

    ''' <summary>
    ''' This releases the single shared client, and nothing here creates a new one. Call it only
    ''' once no more requests are pending.
    ''' </summary>
    Public Sub Dispose()
        If (Not Me._httpClient Is Nothing) Then
            Me._httpClient.Dispose()
        End If
    End Sub

    Friend Async Function DeleteAsync(url As String) As Task(Of HttpResponseMessage)
        Return Await Me._httpClient.DeleteAsync(url)
    End Function

    Friend Async Function DeleteWithTokenAsync(url As String, token As String) As Task(Of HttpResponseMessage)
        Return Await Me.SendRequestAsync(HttpMethod.Delete, url, Nothing, token)
    End Function

    Friend Async Function UploadFileAsync(filePath As String, contentType As String) As Task(Of HttpResponseMessage)
        Return Await Me.UploadFileBodyAsync(filePath, contentType, Me._personalAccessToken)
    End Function

    ''' <summary>
    ''' The checks run in order: path, file existence, content type, then token. A missing file is
    ''' therefore reported before a blank token. The whole file is read into memory before it is
    ''' sent.
    ''' </summary>
    Friend Async Function UploadFileBodyAsync(filePath As String, contentType As String, token As String) As Task(Of HttpResponseMessage)
        If String.IsNullOrWhiteSpace(filePath) Then
            Throw New ArgumentException("[unreadable]", "[unreadable]")
        End If
        If Not File.Exists(filePath) Then
            Throw New FileNotFoundException("[unreadable]", filePath)
        End If
        If String.IsNullOrWhiteSpace(contentType) Then
            Throw New ArgumentException("[unreadable]", "[unreadable]")
        End If
        If String.IsNullOrWhiteSpace(token) Then
            Throw New ArgumentException("[unreadable]", "[unreadable]")
        End If

        Dim fileBytes As Byte() = File.ReadAllBytes(filePath)
        Dim content As New ByteArrayContent(fileBytes)
        content.Headers.ContentType = New MediaTypeHeaderValue(contentType.Trim())
        Return Await Me.SendRequestAsync(HttpMethod.Post, "[unreadable]", content, token)
    End Function

    ''' <summary>
    ''' An Authorization header set on the request takes precedence over the client default, so the
    ''' given token is sent instead of the constructor one. Disposing the request also disposes its
    ''' content, so content passed in here cannot be reused after the call.
    ''' </summary>
    Private Async Function SendRequestAsync(method As HttpMethod, url As String, content As HttpContent, token As String) As Task(Of HttpResponseMessage)
        If String.IsNullOrWhiteSpace(token) Then
            Throw New ArgumentException("[unreadable]", "[unreadable]")
        End If

        Using request As New HttpRequestMessage(method, url)
            request.Headers.Authorization = New AuthenticationHeaderValue("Bearer", token.Trim())
            If content IsNot Nothing Then
                request.Content = content
            End If
            Return Await Me._httpClient.SendAsync(request)
        End Using
    End Function

    Friend Async Function PostBytesAsync(url As String, bytes As Byte(), contentType As String) As Task(Of HttpResponseMessage)
        If String.IsNullOrWhiteSpace(url) Then
            Throw New ArgumentException("[unreadable]", "[unreadable]")
        End If
        ' An empty array is rejected just like Nothing.
        If bytes Is Nothing OrElse bytes.Length = 0 Then
            Throw New ArgumentException("[unreadable]", "[unreadable]")
        End If
        If String.IsNullOrWhiteSpace(contentType) Then
            Throw New ArgumentException("[unreadable]", "[unreadable]")
        End If

        Using content As New ByteArrayContent(bytes)
            content.Headers.ContentType = New MediaTypeHeaderValue(contentType.Trim())
            ' Only this method trims the URL; the other methods pass it through as given.
            Return Await Me._httpClient.PostAsync(url.Trim(), content)
        End Using
    End Function

    Friend Async Function GetAsync(url As String) As Task(Of HttpResponseMessage)
        Return Await Me._httpClient.GetAsync(url)
    End Function

    Friend Async Function GetWithTokenAsync(url As String, token As String) As Task(Of HttpResponseMessage)
        Return Await Me.SendRequestAsync(HttpMethod.Get, url, Nothing, token)
    End Function

    Friend Async Function PostStringAsync(url As String, text As String) As Task(Of HttpResponseMessage)
        ' The text is sent as UTF-8 with an application/json label, whether or not it is valid
        ' JSON.
        Using stringContent As New StringContent(text, Encoding.UTF8, "application/json")
            Return Await Me._httpClient.PostAsync(url, stringContent)
        End Using
    End Function

    Friend Async Function PostJsonAsync(url As String, json As String, token As String) As Task(Of HttpResponseMessage)
        ' Unlike PostStringAsync, this sends the caller's token, and the content is disposed along
        ' with the request inside SendRequestAsync.
        Dim content As New StringContent(json, Encoding.UTF8, "application/json")
        Return Await Me.SendRequestAsync(HttpMethod.Post, url, content, token)
    End Function

    Friend Async Function PutStringAsync(url As String, text As String) As Task(Of HttpResponseMessage)
        Using stringContent As New StringContent(text, Encoding.UTF8, "application/json")
            Return Await Me._httpClient.PutAsync(url, stringContent)
        End Using
    End Function

    Friend Async Function PutJsonAsync(url As String, json As String, token As String) As Task(Of HttpResponseMessage)
        ' This matches PutStringAsync, except that the bearer token is set per request through
        ' SendRequestAsync.
        Dim content As New StringContent(json, Encoding.UTF8, "application/json")
        Return Await Me.SendRequestAsync(HttpMethod.Put, url, content, token)
    End Function

End Class
