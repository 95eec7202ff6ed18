' Sends messages of several kinds for a numbered session by filling a MVWhatsAppSendMessageData
' and passing it to SendMessageAsync. Each public method checks its arguments, trims the recipient
' number and any URL, and then calls SendMessageAsync. SendMessageAsync first loads the session
' with GetSessionAsync to get its API key, then posts a JSON payload that holds only the filled
' fields. Methods that take a local path call UploadMediaAsync first; it reads the whole file,
' labels it with a MIME type from GetMimeType and returns the URL from the upload reply. All HTTP
' traffic goes through the injected client in the single read-only field, and no other state is
' kept between calls.
Imports System.Net.Http
Imports System.IO
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

' Sends text, media and documents through a messaging session.
' Local files are uploaded first and then sent by the returned media URL.
Public Class MVWhatsAppMessaging
    ''' <summary>
    ''' Used by every request; it is set once in the constructor and is never Nothing afterwards,
    ''' because the constructor rejects Nothing.
    ''' </summary>
    Private ReadOnly wasenderClient As MVWasenderClient
    ''' <summary>
    ''' The constructor is Friend, so only code in the same assembly can create instances, and a
    ''' missing client fails here rather than on the first send.
    ''' </summary>
    Friend Sub New(wasenderClient As MVWasenderClient)
        If wasenderClient Is Nothing Then
            Throw New ArgumentNullException(NameOf(wasenderClient))
        End If
        Me.wasenderClient = wasenderClient
    End Sub

    ''' <summary>
    ''' Looks up a string by index in the shared resource table. Every message, key, extension and
    ''' request path not written inline comes from here, so changing an index changes the text that
    ''' is sent or compared.
    ''' </summary>
    Private Shared Function ResolveString(index As Integer) As String
        Return Global.Strings.ResourceStrings.zWdJfbgqVw(index)
    End Function

    ' Maps the extension of a file to its MIME type.
    Private Function GetMimeType(filePath As String) As String
        Dim mimeType As String
        ' The extension is lowered before matching, so an upper-case extension maps to the same
        ' type as its lower-case form.
        Select Case Path.GetExtension(filePath).ToLowerInvariant()
            ' The extensions at resource indexes 94, 106 and 120 are also the only ones
            ' SendImageAsync accepts, so adding an image extension means updating both places.
            Case ResolveString(94), ResolveString(106)
                mimeType = ResolveString(368)
            Case ResolveString(120)
                mimeType = ResolveString(392)
            Case ResolveString(132)
                mimeType = ResolveString(414)
            Case ResolveString(144)
                mimeType = ResolveString(436)
            Case ResolveString(158)
                mimeType = ResolveString(460)
            Case ResolveString(170)
                mimeType = ResolveString(482)
            Case ResolveString(182)
                mimeType = ResolveString(516)
            Case ResolveString(194)
                mimeType = ResolveString(550)
            Case ResolveString(206)
                mimeType = ResolveString(574)
            Case ResolveString(218)
                mimeType = ResolveString(596)
            Case ResolveString(230)
                mimeType = ResolveString(618)
            Case ResolveString(242)
                mimeType = ResolveString(652)
            Case ResolveString(254)
                mimeType = ResolveString(692)
            Case ResolveString(268)
                mimeType = ResolveString(838)
            Case ResolveString(280)
                mimeType = ResolveString(890)
            Case ResolveString(294)
                mimeType = ResolveString(1024)
            Case ResolveString(306)
                mimeType = ResolveString(1086)
            Case ResolveString(320)
                mimeType = ResolveString(1236)
            Case ResolveString(332)
                mimeType = ResolveString(1260)
            Case ResolveString(344)
                mimeType = ResolveString(1280)
            Case ResolveString(356)
                mimeType = ResolveString(1314)
            ' Any extension that is not listed gets a default type rather than an error, so
            ' uploads of unknown file kinds still go ahead.
            Case Else
                mimeType = ResolveString(1356)
        End Select
        Return mimeType
    End Function

    ' Uploads a local file and returns the media URL reported by the server.
    Private Async Function UploadMediaAsync(filePath As String) As Task(Of String)
        ' Validation throws before any network call, so a bad path costs no request.
        If String.IsNullOrWhiteSpace(filePath) Then Throw New ArgumentException(ResolveString(4326), ResolveString(4390))
        If Not File.Exists(filePath) Then Throw New FileNotFoundException(ResolveString(4410), filePath)

        ' The whole file is loaded into memory at once and sent as one body, so memory use grows
        ' with the file size.
        Dim fileBytes As Byte() = File.ReadAllBytes(filePath)
        Dim mimeType As String = GetMimeType(filePath)
        Dim response As HttpResponseMessage = Await wasenderClient.PostBytesAsync(ResolveString(4480), fileBytes, mimeType)
        Dim responseBody As String = Await response.Content.ReadAsStringAsync()
        ' The body is read before the status check so that a failure can include it. The error
        ' text is a prefix, the numeric status code, a separator and the raw body; for example, a
        ' 413 reply yields prefix + "413" + separator + body.
        If Not response.IsSuccessStatusCode Then
            Throw New MVWhatsAppException(ResolveString(4496) & CInt(response.StatusCode).ToString() & ResolveString(2330) & responseBody)
        End If

        ' JObject.Parse throws if the body is not a JSON object. This path does not run inside
        ' SendMessageAsync's Try, so callers of SendImageAsync and SendDocumentAsync receive that
        ' parse exception unwrapped.
        Dim responseJson As JObject = JObject.Parse(responseBody)
        ' A missing key becomes an empty string rather than Nothing, so the next check covers both
        ' an absent URL and a blank one with one error.
        Dim mediaUrl As String = If(responseJson(ResolveString(4580)) Is Nothing, String.Empty, responseJson(ResolveString(4580)).ToString())
        If String.IsNullOrWhiteSpace(mediaUrl) Then Throw New MVWhatsAppException(ResolveString(4602))
        Return mediaUrl
    End Function

    ' Builds the message payload from the filled fields and posts it with the session's API key.
    Private Async Function SendMessageAsync(sessionId As Integer, data As MVWhatsAppSendMessageData) As Task(Of MVWhatsAppMessage)
        ' Arguments are checked outside the Try, so these argument exceptions reach the caller
        ' unwrapped.
        If sessionId <= 0 Then Throw New ArgumentException(ResolveString(1572), ResolveString(2358))
        If data Is Nothing Then Throw New ArgumentNullException(ResolveString(4730))

        Try
            ' The session is fetched on every send to get its API key. Nothing is cached, so each
            ' message costs at least two requests, and three for uploaded files.
            Dim session As MVWhatsAppSession = Await GetSessionAsync(sessionId)
            If session Is Nothing Then Throw New MVWhatsAppException(ResolveString(4742))
            If String.IsNullOrWhiteSpace(session.ApiKey) Then Throw New MVWhatsAppException(ResolveString(4846))

            ' Only non-blank fields are added, so unused media kinds never appear as empty strings
            ' or nulls. The recipient key is always present.
            Dim payload As New Dictionary(Of String, Object)()
            ' ToNumber must not be Nothing here. A Nothing value would throw inside the Try and
            ' come out as the generic wrapped MVWhatsAppException.
            payload(ResolveString(4942)) = data.ToNumber.Trim()
            If Not String.IsNullOrWhiteSpace(data.Text) Then payload("text") = data.Text
            If Not String.IsNullOrWhiteSpace(data.ImageUrl) Then payload("imageUrl") = data.ImageUrl
            If Not String.IsNullOrWhiteSpace(data.VideoUrl) Then payload("videoUrl") = data.VideoUrl
            If Not String.IsNullOrWhiteSpace(data.DocumentUrl) Then payload("documentUrl") = data.DocumentUrl
            If Not String.IsNullOrWhiteSpace(data.FileName) Then payload(ResolveString(5028)) = data.FileName
            If Not String.IsNullOrWhiteSpace(data.AudioUrl) Then payload("audioUrl") = data.AudioUrl
            If Not String.IsNullOrWhiteSpace(data.StickerUrl) Then payload("stickerUrl") = data.StickerUrl
            ' ReplyTo is nullable and is added only when it has a value; no public method in this
            ' class sets it.
            If data.ReplyTo.HasValue Then payload(ResolveString(5092)) = data.ReplyTo.Value

            Dim payloadJson As String = JsonConvert.SerializeObject(payload)
            ' Only this request passes the session API key; the session lookup and the upload call
            ' the client without it.
            Dim response As HttpResponseMessage = Await wasenderClient.PostJsonAsync(ResolveString(5110), payloadJson, session.ApiKey)
            Dim responseBody As String = Await response.Content.ReadAsStringAsync()
            If Not response.IsSuccessStatusCode Then
                Throw New MVWhatsAppException(ResolveString(5138) & CInt(response.StatusCode).ToString() & ResolveString(2330) & responseBody)
            End If

            ' Deserializing can return Nothing, for example for a body of "null", which is why
            ' there is an explicit check. Success and then Data are checked in that order so each
            ' failure gets its own message, and a server message is preferred over the default
            ' when one is present.
            Dim sendResponse As MVWhatsAppSendMessageResponse = DirectCast(JsonConvert.DeserializeObject(responseBody, GetType(MVWhatsAppSendMessageResponse)), MVWhatsAppSendMessageResponse)
            If sendResponse Is Nothing Then Throw New MVWhatsAppException(ResolveString(5242))
            If Not sendResponse.Success Then
                Throw New MVWhatsAppException(If(String.IsNullOrWhiteSpace(sendResponse.Message), ResolveString(5340), sendResponse.Message))
            End If
            If sendResponse.Data Is Nothing Then Throw New MVWhatsAppException(ResolveString(5452))
            Return sendResponse.Data
        Catch ex As MVWhatsAppException
            Throw
        Catch ex As Exception
            Throw New MVWhatsAppException(ResolveString(5554), ex)
        End Try
    End Function

    ' Loads the session with the given id from the server.
    Private Async Function GetSessionAsync(sessionId As Integer) As Task(Of MVWhatsAppSession)
        ' Uses the same id rule as its callers: a zero or negative id is rejected before any
        ' request is made.
        If sessionId <= 0 Then Throw New ArgumentException(ResolveString(1572), ResolveString(2358))

        ' The id is appended directly to a resource path; for example, id 42 becomes that path
        ' followed by "42".
        Dim response As HttpResponseMessage = Await wasenderClient.GetAsync(ResolveString(5664) & sessionId.ToString())
        Dim responseBody As String = Await response.Content.ReadAsStringAsync()
        If Not response.IsSuccessStatusCode Then
            Throw New MVWhatsAppException(ResolveString(5704) & CInt(response.StatusCode).ToString() & ResolveString(2330) & responseBody)
        End If

        Dim sessionResponse As MVWhatsAppSessionResponse = DirectCast(JsonConvert.DeserializeObject(responseBody, GetType(MVWhatsAppSessionResponse)), MVWhatsAppSessionResponse)
        ' Data is checked before Success, so a failed reply with no data reports the missing-data
        ' message rather than the server's message.
        If sessionResponse Is Nothing OrElse sessionResponse.Data Is Nothing Then Throw New MVWhatsAppException(ResolveString(5858))
        If Not sessionResponse.Success Then
            Throw New MVWhatsAppException(If(String.IsNullOrWhiteSpace(sessionResponse.Message), ResolveString(5978), sessionResponse.Message))
        End If
        Return sessionResponse.Data
    End Function

    ' Sends a text message.
    Public Async Function SendTextAsync(sessionId As Integer, ToNumber As String, text As String) As Task(Of MVWhatsAppMessage)
        If sessionId <= 0 Then Throw New ArgumentException(ResolveString(1572), ResolveString(2358))
        ' The parameter names here are literal strings, so renaming a parameter means updating
        ' these strings too.
        If String.IsNullOrWhiteSpace(ToNumber) Then Throw New ArgumentException("Phone number is required", "ToNumber")
        If String.IsNullOrWhiteSpace(text) Then Throw New ArgumentException("Text message is required", "text")

        ' The number is trimmed here and again in SendMessageAsync. The text is kept exactly as
        ' given, including any surrounding spaces.
        Dim data As New MVWhatsAppSendMessageData() With {
            .ToNumber = ToNumber.Trim(),
            .Text = text
        }

        Return Await SendMessageAsync(sessionId, data)
    End Function

    ' Sends an image from a URL.
    Public Async Function SendImageUrlAsync(sessionId As Integer, ToNumber As String, imageUrl As String, Optional text As String = Nothing) As Task(Of MVWhatsAppMessage)
        If sessionId <= 0 Then Throw New ArgumentException(ResolveString(1572), ResolveString(2358))
        If String.IsNullOrWhiteSpace(ToNumber) Then Throw New ArgumentException("Phone number is required", "ToNumber")
        If String.IsNullOrWhiteSpace(imageUrl) Then Throw New ArgumentException("Image URL is required", "imageUrl")
        ' A Nothing caption is left out of the payload by SendMessageAsync, so the image is sent
        ' without text.
        Dim data As New MVWhatsAppSendMessageData() With {
            .ToNumber = ToNumber.Trim(),
            .Text = text,
            .ImageUrl = imageUrl.Trim()
        }

        Return Await SendMessageAsync(sessionId, data)
    End Function

    ' Uploads a local image file and sends it by the returned media URL.
    Public Async Function SendImageAsync(sessionId As Integer, ToNumber As String, imagePath As String, Optional text As String = Nothing) As Task(Of MVWhatsAppMessage)
        If sessionId <= 0 Then Throw New ArgumentException(ResolveString(1572), ResolveString(2358))
        If String.IsNullOrWhiteSpace(ToNumber) Then Throw New ArgumentException("Phone number is required", "ToNumber")
        If String.IsNullOrWhiteSpace(imagePath) Then Throw New ArgumentException("Image path is required", "imagePath")
        If Not File.Exists(imagePath) Then Throw New FileNotFoundException("Image file not found", imagePath)

        ' Despite its name, lowerPath holds only the lowered extension, including its leading dot,
        ' not the whole path.
        Dim lowerPath As String = Path.GetExtension(imagePath).ToLowerInvariant()
        ' Only three extensions pass; other files are rejected before any upload, even though
        ' GetMimeType could type them.
        If lowerPath <> ResolveString(94) AndAlso lowerPath <> ResolveString(106) AndAlso lowerPath <> ResolveString(120) Then
            Throw New ArgumentException(ResolveString(6520), "imagePath")
        End If

        ' The upload runs before the session is loaded, so a positive but unknown session id still
        ' uploads the file before the send fails.
        Dim UrlImg As String = Await UploadMediaAsync(imagePath)
        If String.IsNullOrWhiteSpace(UrlImg) Then Throw New MVWhatsAppException("Image data is required")
        Dim data As New MVWhatsAppSendMessageData() With {
                .ToNumber = ToNumber.Trim(),
                .Text = text,
                .ImageUrl = UrlImg
            }

        Return Await SendMessageAsync(sessionId, data)
    End Function

    ' Sends a video from a URL.
    Public Async Function SendVideoAsync(sessionId As Integer, ToNumber As String, videoUrl As String, Optional text As String = Nothing) As Task(Of MVWhatsAppMessage)
        If sessionId <= 0 Then Throw New ArgumentException(ResolveString(1572), ResolveString(2358))
        If String.IsNullOrWhiteSpace(ToNumber) Then Throw New ArgumentException("Phone number is required", "ToNumber")
        If String.IsNullOrWhiteSpace(videoUrl) Then Throw New ArgumentException("Video URL is required", "videoUrl")
        Dim data As New MVWhatsAppSendMessageData() With {
            .ToNumber = ToNumber.Trim(),
            .Text = text,
            .VideoUrl = videoUrl.Trim()
        }

        Return Await SendMessageAsync(sessionId, data)
    End Function

    ' Sends a document from a URL with an optional file name.
    Public Async Function SendDocumentUrlAsync(sessionId As Integer, ToNumber As String, documentUrl As String, Optional text As String = Nothing, Optional fileName As String = Nothing) As Task(Of MVWhatsAppMessage)
        If sessionId <= 0 Then Throw New ArgumentException(ResolveString(1572), ResolveString(2358))
        If String.IsNullOrWhiteSpace(ToNumber) Then Throw New ArgumentException("Phone number is required", "ToNumber")
        If String.IsNullOrWhiteSpace(documentUrl) Then Throw New ArgumentException("Document URL is required", "documentUrl")
        ' A Nothing or blank fileName is omitted from the payload, unlike in SendDocumentAsync,
        ' which fills it from the path.
        Dim data As New MVWhatsAppSendMessageData() With {
            .ToNumber = ToNumber.Trim(),
            .Text = text,
            .DocumentUrl = documentUrl.Trim(),
            .FileName = fileName
        }

        Return Await SendMessageAsync(sessionId, data)
    End Function

    ' Uploads a local document file and sends it by the returned media URL; the file name defaults to the one in the path.
    Public Async Function SendDocumentAsync(sessionId As Integer, ToNumber As String, documentPath As String, Optional text As String = Nothing, Optional fileName As String = Nothing) As Task(Of MVWhatsAppMessage)
        If sessionId <= 0 Then Throw New ArgumentException(ResolveString(1572), ResolveString(2358))
        If String.IsNullOrWhiteSpace(ToNumber) Then Throw New ArgumentException("Phone number is required", "ToNumber")
        If String.IsNullOrWhiteSpace(documentPath) Then Throw New ArgumentException("Document path is required", "documentPath")
        If Not File.Exists(documentPath) Then Throw New FileNotFoundException("Document file not found", documentPath)
        ' The name defaults to the last path segment; for example, "D:\docs\report.pdf" gives
        ' "report.pdf".
        If String.IsNullOrWhiteSpace(fileName) Then fileName = Path.GetFileName(documentPath)

        ' Any extension is accepted here. GetMimeType chooses the upload type and falls back to
        ' its default for unknown extensions.
        Dim mediaUrl As String = Await UploadMediaAsync(documentPath)
        If String.IsNullOrWhiteSpace(mediaUrl) Then Throw New MVWhatsAppException(ResolveString(7074))
        Dim data As New MVWhatsAppSendMessageData() With {
                .ToNumber = ToNumber.Trim(),
                .Text = text,
                .DocumentUrl = mediaUrl,
                .FileName = fileName
            }
        Return Await SendMessageAsync(sessionId, data)

    End Function

    ' Sends an audio file from a URL.
    Public Async Function SendAudioAsync(sessionId As Integer, ToNumber As String, audioUrl As String) As Task(Of MVWhatsAppMessage)
        If sessionId <= 0 Then Throw New ArgumentException(ResolveString(1572), ResolveString(2358))
        If String.IsNullOrWhiteSpace(ToNumber) Then Throw New ArgumentException("Phone number is required", "ToNumber")
        If String.IsNullOrWhiteSpace(audioUrl) Then Throw New ArgumentException("audio URL is required", "audioUrl")
        ' Audio sends carry no caption: Text stays Nothing, so no text key is posted.
        Dim data As New MVWhatsAppSendMessageData() With {
            .ToNumber = ToNumber.Trim(),
            .AudioUrl = audioUrl.Trim()
        }

        Return Await SendMessageAsync(sessionId, data)

    End Function

    ' Sends a sticker from a URL.
    Public Async Function SendStickerAsync(sessionId As Integer, ToNumber As String, stickerUrl As String) As Task(Of MVWhatsAppMessage)
        If sessionId <= 0 Then Throw New ArgumentException(ResolveString(1572), ResolveString(2358))
        If String.IsNullOrWhiteSpace(ToNumber) Then Throw New ArgumentException("Phone number is required", "ToNumber")
        If String.IsNullOrWhiteSpace(stickerUrl) Then Throw New ArgumentException("Sticker URL is required", "stickerUrl")
        ' Like audio, a sticker carries no caption, and only the trimmed URL and the recipient are
        ' sent.
        Dim data As New MVWhatsAppSendMessageData() With {
            .ToNumber = ToNumber.Trim(),
            .StickerUrl = stickerUrl.Trim()
        }

        Return Await SendMessageAsync(sessionId, data)
    End Function


End Class
