Imports System.IO

''' <summary>
''' The archive's file kinds: which files the archive takes from a dropped folder, and the small
''' pictures of images and PDFs shown on the archive centre's tiles.
''' </summary>
Public NotInheritable Class VelratoArchiveMediaProcessor
    Private Sub New()
    End Sub

    ''' <summary>The kinds the archive preview shows: audio, images, PDF, Word and Excel files.</summary>
    Public Shared ReadOnly Property AllowedExtensions As String()
        Get
            Return {".wav", ".mp3", ".m4a", ".png", ".jpg", ".jpeg", ".gif", ".bmp", ".tif", ".tiff", ".pdf",
                ".doc", ".docx", ".rtf", ".xls", ".xlsx", ".csv"}
        End Get
    End Property

    ''' <summary>
    ''' The non-empty files of an allowed kind in the folder and its subfolders. Links (reparse
    ''' points) are skipped, so the walk never leaves the dropped folder; unreadable folders are
    ''' passed over.
    ''' </summary>
    Public Shared Function FilesInFolder(folder As String) As IEnumerable(Of String)
        Dim allowed = New HashSet(Of String)(AllowedExtensions, StringComparer.OrdinalIgnoreCase)
        Dim found As New List(Of String), pending As New Stack(Of DirectoryInfo)
        pending.Push(New DirectoryInfo(folder))
        Do While pending.Count > 0
            Dim current = pending.Pop()
            If (current.Attributes And FileAttributes.ReparsePoint) <> 0 Then Continue Do
            Try
                For Each item In current.GetFiles()
                    If (item.Attributes And FileAttributes.ReparsePoint) = 0 AndAlso allowed.Contains(item.Extension) AndAlso item.Length > 0 Then found.Add(item.FullName)
                Next
                For Each child In current.GetDirectories() : pending.Push(child) : Next
            Catch ex As IOException
            Catch ex As UnauthorizedAccessException
            End Try
        Loop
        Return found
    End Function

    ''' <summary>
    ''' A picture of an image or of a PDF's first page that fits the thumbnail square, proportions
    ''' kept. The stream is read and closed here; other kinds give Nothing.
    ''' </summary>
    Public Shared Function Thumbnail(stream As Stream, fileType As String) As Image
        Using stream
            Dim kind = If(fileType, "").ToLowerInvariant()
            If kind = ".pdf" Then
                Using processor As New DevExpress.Pdf.PdfDocumentProcessor()
                    processor.LoadDocument(stream)
                    If processor.Document.Pages.Count = 0 Then Return Nothing
                    Return processor.CreateBitmap(1, SilaArchiveThumbnails.ThumbnailSize)
                End Using
            End If
            If Not {".png", ".jpg", ".jpeg", ".gif", ".bmp", ".tif", ".tiff"}.Contains(kind) Then Return Nothing
            Using source = Image.FromStream(stream, False, False)
                Dim scale = Math.Min(1.0, SilaArchiveThumbnails.ThumbnailSize / Math.Max(source.Width, source.Height))
                Return New Bitmap(source, Math.Max(1, CInt(source.Width * scale)), Math.Max(1, CInt(source.Height * scale)))
            End Using
        End Using
    End Function
End Class
