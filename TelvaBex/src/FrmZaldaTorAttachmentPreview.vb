' Shows a preview of one attachment, given as a file name and its bytes, choosing a viewer by file
' extension. Images, PDFs and text are shown from memory, while WAV files and all other types are
' first written to a temporary file. That file path is shared by voice playback and the
' external-open button, and it is created at most once per form. The file name shown in the label
' is also the name used for the temporary file.
Imports DevExpress.XtraEditors
Imports System.IO
Imports System.Text

Public Class FrmZaldaTorAttachmentPreview
    Inherits XtraForm

    Private ReadOnly _fileName As String
    Private ReadOnly _content As Byte()
    Private ReadOnly _wavePlayer As New SilaWavePlayer(New SilaMciCommandExecutor())
    Private _temporaryPath As String = String.Empty
    ''' <summary>
    ''' Kept in a field rather than disposed after loading, so the stream stays reachable for the
    ''' form's lifetime.
    ''' </summary>
    Private _pdfStream As MemoryStream
    ''' <summary>
    ''' Toggle state for the play button: true between a Play call and the next click.
    ''' </summary>
    Private _voicePlaying As Boolean

    Public Sub New(fileName As String, content As Byte())
        InitializeComponent()
        ' A null name falls back to a default before sanitizing, because the result later becomes
        ' a file name on disk.
        _fileName = ZaldaTor.Core.SupportAttachmentPolicy.SanitizeDownloadFileName(If(fileName, "مرفق"))
        ' Null content becomes an empty array, so Length, the streams and WriteAllBytes never see
        ' Nothing.
        _content = If(content, Array.Empty(Of Byte)())
        LblFileName.Text = _fileName & "  •  " & FormatSize(_content.Length)
        LoadPreview()
    End Sub

    Private Sub LoadPreview()
        ' Matching is case-insensitive, so "Scan.PDF" gives ".pdf". A name with no extension
        ' yields an empty string and falls to Case Else.
        Select Case Path.GetExtension(_fileName).ToLowerInvariant()
            Case ".jpg", ".jpeg", ".png"
                Using source As New MemoryStream(_content, writable:=False)
                    Using sourceImage As Image = Image.FromStream(source)
                        ' A copy is drawn into a new Bitmap because an image from Image.FromStream
                        ' needs its stream kept open, and this stream is disposed.
                        PicturePreview.Image = New Bitmap(sourceImage)
                    End Using
                End Using
                PicturePreview.Visible = True
                PicturePreview.BringToFront()
            Case ".pdf"
                _pdfStream = New MemoryStream(_content, writable:=False)
                PdfPreview.LoadDocument(_pdfStream)
                PdfPreview.Visible = True
                PdfPreview.BringToFront()
            Case ".txt"
                TextPreview.Text = DecodeText(_content)
                TextPreview.Visible = True
                TextPreview.BringToFront()
            Case ".wav"
                ' Written to disk because the player is given a path, not bytes.
                EnsureTemporaryFile()
                VoicePanel.Visible = True
                VoicePanel.BringToFront()
            Case Else
                EnsureTemporaryFile()
                ExternalPanel.Visible = True
                ExternalPanel.BringToFront()
        End Select
    End Sub

    Private Sub BtnPlayVoice_Click(sender As Object, e As EventArgs) Handles BtnPlayVoice.Click
        ' Only the WAV and fallback branches create the file, so otherwise the click does nothing.
        If _temporaryPath.Length = 0 Then Return
        If _voicePlaying Then
            _wavePlayer.StopPlayback()
            _voicePlaying = False
            BtnPlayVoice.Text = "تشغيل الرسالة"
            Return
        End If
        _wavePlayer.Play(_temporaryPath)
        _voicePlaying = True
        BtnPlayVoice.Text = "إيقاف التشغيل"
    End Sub

    Private Sub BtnOpenExternal_Click(sender As Object, e As EventArgs) Handles BtnOpenExternal.Click
        ' Needed for images, PDFs and text, whose branches never wrote the file.
        EnsureTemporaryFile()
        Process.Start(New ProcessStartInfo(_temporaryPath) With {.UseShellExecute = True})
    End Sub

    Private Sub FrmZaldaTorAttachmentPreview_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Escape and Enter each close the form only without modifiers, and only when the helper
        ' allows it.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            Close()
        End If
        If e.KeyCode = Keys.Enter AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            Close()
        End If
    End Sub

    Private Sub EnsureTemporaryFile()
        If _temporaryPath.Length > 0 Then Return
        ' A fresh GUID folder per form lets two previews of the same file name coexist without
        ' overwriting each other.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "ZaldaTorPreview", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        _temporaryPath = Path.Combine(folder, _fileName)
        File.WriteAllBytes(_temporaryPath, _content)
    End Sub

    Private Shared Function DecodeText(content As Byte()) As String
        If content Is Nothing OrElse content.Length = 0 Then Return String.Empty
        ' Bytes FF FE are a UTF-16 little-endian byte order mark, and FE FF below is big-endian.
        ' The mark's 2 bytes are skipped.
        If content.Length >= 2 AndAlso content(0) = 255 AndAlso content(1) = 254 Then
            Return Encoding.Unicode.GetString(content, 2, content.Length - 2)
        End If
        If content.Length >= 2 AndAlso content(0) = 254 AndAlso content(1) = 255 Then
            Return Encoding.BigEndianUnicode.GetString(content, 2, content.Length - 2)
        End If
        Try
            ' Strict UTF-8 throws on invalid bytes, so non-UTF-8 text falls back to the system
            ' default code page.
            Return New UTF8Encoding(False, throwOnInvalidBytes:=True).GetString(content)
        Catch ex As DecoderFallbackException
            Return Encoding.Default.GetString(content)
        End Try
    End Function

    ''' <summary>
    ''' For example, 1023 shows as bytes, while 1536 gives 1536 / 1024 = 1.5 in the kilobyte unit.
    ''' </summary>
    Private Shared Function FormatSize(bytes As Long) As String
        If bytes < 1024L Then Return bytes.ToString() & " بايت"
        If bytes < 1024L * 1024L Then Return (bytes / 1024D).ToString("0.0") & " كيلوبايت"
        Return (bytes / (1024D * 1024D)).ToString("0.0") & " ميجابايت"
    End Function
End Class
