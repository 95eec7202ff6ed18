' Shows a read-only preview of one archived file at a time inside a host panel. It picks an audio
' player, an image box, a PDF viewer, or Word and spreadsheet controls created on demand, based on
' the file extension. ShowAsync is the entry point: it stamps the request with a new version
' number, resets the view, waits on a one-slot semaphore, builds the local file on a worker
' thread, and drops any result whose version has been replaced. ResetPreview is the shared
' teardown that hides every viewer and disposes image state, and UpdatePreviewCommands works out
' toolbar enablement from whichever viewer is visible. Toolbar clicks either act on the visible
' viewer or raise events so the host handles opening, export, full screen and moving to another
' file.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports System.ComponentModel
Imports System.IO

Public Class UcArchivePreview

    ''' <summary>
    ''' Raised only from the Open and Export buttons; the handler does the actual file work and can
    ''' read CurrentFileName.
    ''' </summary>
    Public Event OpenExternalRequested As EventHandler
    Public Event ExportRequested As EventHandler
    ''' <summary>
    ''' fullScreen carries the new toggled state; the control changes only its own tooltip and
    ''' relies on the host to resize or rearrange.
    ''' </summary>
    Public Event FullScreenToggled(sender As Object, fullScreen As Boolean)
    ''' <summary>
    ''' Raised with +1 or -1, and only when Next or Previous cannot move within the current image
    ''' frames or PDF pages.
    ''' </summary>
    Public Event NavigateFileRequested(sender As Object, delta As Integer)

    ''' <summary>
    ''' The size and pixel limit messages travel in ArchivePreviewLimitException and are shown under
    ''' the file name with FailureHint appended.
    ''' </summary>
    Private Const SizeLimitMessage As String = "الملف كبير للمعاينة الداخلية؛ استخدم فتح خارجي أو حفظ نسخة."
    Private Const PixelLimitMessage As String = "أبعاد الصورة كبيرة للمعاينة الداخلية."
    ''' <summary>
    ''' Shown under the file name without any exception, while EmptyPreview stays the visible
    ''' content.
    ''' </summary>
    Private Const UnsupportedMessage As String = "المعاينة غير متاحة لهذا النوع." & vbCrLf & "يمكنك فتحه بالبرنامج الافتراضي أو حفظ نسخة."
    Private Const FailureHint As String = "يمكنك حفظ نسخة أو فتح الملف خارجيًا."
    ''' <summary>
    ''' One-slot gate that lets only one ShowAsync body load at a time; Idle reads its count.
    ''' </summary>
    Private ReadOnly previewGate As New System.Threading.SemaphoreSlim(1, 1)
    ''' <summary>
    ''' Generation counter that each ShowAsync and ReleasePreview increments; a load that finds a
    ''' different value after an await abandons its result.
    ''' </summary>
    Private previewVersion As Integer
    ''' <summary>
    ''' Source image as loaded from disk, kept for frame selection; DocumentImage shows a separate
    ''' Bitmap copy of the active frame.
    ''' </summary>
    Private currentImage As Image
    ''' <summary>
    ''' Zero-based index of the active frame; it and imageFrames are both zero when no image is
    ''' loaded.
    ''' </summary>
    Private imageFrame As Integer
    Private imageFrames As Integer
    Private previewFileName As String
    Private currentCaption As String
    ''' <summary>
    ''' A local toggle only; the host reacts through FullScreenToggled.
    ''' </summary>
    Private previewFullscreenState As Boolean
    Private commandSetValue As ArchivePreviewCommands = ArchivePreviewCommands.ViewOnly
    Private allowExportValue As Boolean = True
    Public Sub New()
        InitializeComponent()
        ' Applies the defaults ViewOnly and AllowExport True, so the file buttons start hidden.
        ApplyCommandSet()
    End Sub
    ''' <summary>
    ''' Setting either property re-applies button visibility and enablement at once.
    ''' </summary>
    Public Property CommandSet() As ArchivePreviewCommands
        Get
            Return commandSetValue
        End Get
        Set(value As ArchivePreviewCommands)
            commandSetValue = value
            ApplyCommandSet()
        End Set
    End Property
    Public Property AllowExport() As Boolean
        Get
            Return allowExportValue
        End Get
        Set(value As Boolean)
            allowExportValue = value
            ApplyCommandSet()
        End Set
    End Property
    ''' <summary>
    ''' True when no ShowAsync body holds the gate; a call still waiting for the gate does not
    ''' count.
    ''' </summary>
    Public ReadOnly Property Idle() As Boolean
        Get
            Return previewGate.CurrentCount = 1
        End Get
    End Property
    Public ReadOnly Property CurrentFileName() As String
        Get
            Return previewFileName
        End Get
    End Property
    Public Sub Clear()
        ResetPreview()
    End Sub
    ''' <summary>
    ''' Null text is shown as empty, and the viewers are torn down first so the message is the only
    ''' visible content.
    ''' </summary>
    Public Sub ShowMessage(ByVal text As String)
        ResetPreview()
        EmptyPreview.Text = If(text, "")
    End Sub
    ''' <summary>
    ''' Creates the Word and spreadsheet controls together on first need, hidden and read-only, so
    ''' every other member has to treat both as possibly Nothing.
    ''' </summary>
    Friend Sub EnsureOfficeViewers()
        If WordPreview Is Nothing Then
            WordPreview = New DevExpress.XtraRichEdit.RichEditControl()
            WordPreview.Name = "WordPreview"
            WordPreview.Dock = DockStyle.Fill
            WordPreview.Visible = False
            WordPreview.ReadOnly = True
            WordPreview.DragDropMode = DevExpress.XtraRichEdit.DragDropMode.Manual
            PreviewHost.Controls.Add(WordPreview)
            ExcelPreview = New DevExpress.XtraSpreadsheet.SpreadsheetControl()
            ExcelPreview.Name = "ExcelPreview"
            ExcelPreview.Dock = DockStyle.Fill
            ExcelPreview.Visible = False
            ExcelPreview.ReadOnly = True
            PreviewHost.Controls.Add(ExcelPreview)
        End If
    End Sub
    ''' <summary>
    ''' Returns early while DocumentImage is Nothing. Otherwise it hides every viewer, empties the
    ''' Office documents without disposing the controls, clears file name and caption, and leaves a
    ''' blank EmptyPreview in front.
    ''' </summary>
    Private Sub ResetPreview()
        If DocumentImage Is Nothing Then Return
        AudioPreview.ResetAudio()
        AudioPreview.Visible = False
        DocumentImage.Visible = False
        PdfPreview.Visible = False
        If WordPreview IsNot Nothing Then
            WordPreview.Visible = False
            WordPreview.CreateNewDocument(False)
        End If
        If ExcelPreview IsNot Nothing Then
            ExcelPreview.Visible = False
            ExcelPreview.CreateNewDocument()
        End If
        ' Both bitmaps are disposed because DocumentImage holds a copy separate from currentImage,
        ' and Image.FromFile keeps the source file open until currentImage is disposed.
        If DocumentImage.Image IsNot Nothing Then DocumentImage.Image.Dispose()
        DocumentImage.Image = Nothing
        If currentImage IsNot Nothing Then currentImage.Dispose()
        currentImage = Nothing
        imageFrames = 0
        imageFrame = 0
        previewFileName = Nothing
        currentCaption = ""
        If PdfPreview.IsDocumentOpened Then PdfPreview.CloseDocument()
        PageLabel.Text = "صفحة 1 / 1"
        EmptyPreview.Text = ""
        EmptyPreview.Visible = True
        EmptyPreview.BringToFront()
        UpdatePreviewCommands()
    End Sub
    ''' <summary>
    ''' Bumping the version makes any ShowAsync still in progress discard its result at its next
    ''' check, without touching the gate.
    ''' </summary>
    Friend Sub ReleasePreview()
        previewVersion += 1
        If DocumentImage IsNot Nothing Then ResetPreview()
    End Sub
    ''' <summary>
    ''' File buttons need both ViewAndFile and AllowExport; enablement is then recomputed because it
    ''' depends on the same two conditions.
    ''' </summary>
    Private Sub ApplyCommandSet()
        Dim fileCommands = commandSetValue = ArchivePreviewCommands.ViewAndFile
        BtnPrint.Visible = fileCommands AndAlso allowExportValue
        BtnExport.Visible = fileCommands AndAlso allowExportValue
        BtnOpen.Visible = fileCommands AndAlso allowExportValue
        UpdatePreviewCommands()
    End Sub
    ''' <summary>
    ''' Fit and Width work for images and PDFs only, while Actual and the zoom buttons also work for
    ''' Word and spreadsheets, and Rotate works for images only. Export and Open need a file name.
    ''' ShowAsync keeps that name even after a failed or unsupported preview, so the file can still
    ''' be saved or opened externally.
    ''' </summary>
    Private Sub UpdatePreviewCommands()
        Dim hasImage = currentImage IsNot Nothing
        Dim hasPdf = PdfPreview.Visible
        Dim hasOffice = (WordPreview IsNot Nothing AndAlso WordPreview.Visible) OrElse (ExcelPreview IsNot Nothing AndAlso ExcelPreview.Visible)
        Dim fileCommands = commandSetValue = ArchivePreviewCommands.ViewAndFile
        For Each item In {BtnFit, BtnWidth, BtnActual, BtnZoomIn, BtnZoomOut}
            item.Enabled = If(hasImage, True, hasPdf)
        Next
        For Each item In {BtnActual, BtnZoomIn, BtnZoomOut}
            item.Enabled = item.Enabled OrElse (WordPreview IsNot Nothing AndAlso WordPreview.Visible) OrElse (ExcelPreview IsNot Nothing AndAlso ExcelPreview.Visible)
        Next
        BtnRotate.Enabled = hasImage
        BtnPrint.Enabled = (hasImage OrElse hasPdf OrElse hasOffice) AndAlso fileCommands AndAlso allowExportValue
        BtnExport.Enabled = fileCommands AndAlso allowExportValue AndAlso previewFileName IsNot Nothing
        BtnOpen.Enabled = fileCommands AndAlso allowExportValue AndAlso previewFileName IsNot Nothing
    End Sub
    ''' <summary>
    ''' Selects imageFrame in the first frame dimension and shows a fresh Bitmap copy. Any rotation
    ''' applied to the displayed copy is lost when another frame is shown. Example: frame index 2 of
    ''' 5 gives the label 3 / 5.
    ''' </summary>
    Private Sub ShowImageFrame()
        currentImage.SelectActiveFrame(New System.Drawing.Imaging.FrameDimension(currentImage.FrameDimensionsList(0)), imageFrame)
        If DocumentImage.Image IsNot Nothing Then DocumentImage.Image.Dispose()
        DocumentImage.Image = New Bitmap(currentImage)
        DocumentImage.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
        PageLabel.Text = "صفحة " & (imageFrame + 1).ToString & " / " & imageFrames.ToString
    End Sub
    ''' <summary>
    ''' Acts only on the visible viewer, checked in the order image, PDF, Word, spreadsheet; Fit and
    ''' Width do nothing in the Office viewers.
    ''' </summary>
    Private Sub ViewCommand(sender As Object, e As EventArgs) Handles BtnFit.Click, BtnWidth.Click, BtnActual.Click, BtnZoomIn.Click, BtnZoomOut.Click, BtnRotate.Click
        If currentImage IsNot Nothing Then
            If sender Is BtnRotate Then
                DocumentImage.Image.RotateFlip(RotateFlipType.Rotate90FlipNone)
                DocumentImage.Refresh()
            Else
                ' Fit returns early so it keeps Zoom mode; every other image command switches to
                ' Clip so that ZoomPercent takes effect.
                If sender Is BtnFit Then
                    DocumentImage.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom
                    Return
                End If
                DocumentImage.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Clip
                ' Fits the image width to the box: an 800-pixel client and a 1600-pixel-wide image
                ' give 50 percent, with a floor of 1.
                If sender Is BtnWidth Then DocumentImage.Properties.ZoomPercent = Math.Max(1, CInt(100.0 * DocumentImage.ClientSize.Width / DocumentImage.Image.Width))
                If sender Is BtnActual Then DocumentImage.Properties.ZoomPercent = 100
                ' Zoom moves in steps of 25 points between 10 and 1000; from 990, Zoom In gives
                ' 1000.
                If sender Is BtnZoomIn Then DocumentImage.Properties.ZoomPercent = Math.Min(1000, DocumentImage.Properties.ZoomPercent + 25)
                If sender Is BtnZoomOut Then DocumentImage.Properties.ZoomPercent = Math.Max(10, DocumentImage.Properties.ZoomPercent - 25)
            End If
        ElseIf PdfPreview.Visible Then
            If sender Is BtnFit Then PdfPreview.ZoomMode = DevExpress.XtraPdfViewer.PdfZoomMode.PageLevel
            If sender Is BtnWidth Then PdfPreview.ZoomMode = DevExpress.XtraPdfViewer.PdfZoomMode.FitToWidth
            If sender Is BtnActual Then PdfPreview.ZoomFactor = 100
            If sender Is BtnZoomIn Then PdfPreview.ZoomFactor = Math.Min(1000, PdfPreview.ZoomFactor + 25)
            If sender Is BtnZoomOut Then PdfPreview.ZoomFactor = Math.Max(10, PdfPreview.ZoomFactor - 25)
        ElseIf WordPreview IsNot Nothing AndAlso WordPreview.Visible Then
            If sender Is BtnActual Then WordPreview.ActiveView.ZoomFactor = 1
            ' Word zoom is a factor rather than a percent, stepping by 0.25 between 0.25 and 5.
            If sender Is BtnZoomIn Then WordPreview.ActiveView.ZoomFactor = Math.Min(5, WordPreview.ActiveView.ZoomFactor + 0.25F)
            If sender Is BtnZoomOut Then WordPreview.ActiveView.ZoomFactor = Math.Max(0.25F, WordPreview.ActiveView.ZoomFactor - 0.25F)
        ElseIf ExcelPreview IsNot Nothing AndAlso ExcelPreview.Visible Then
            Dim view = ExcelPreview.Document.Worksheets.ActiveWorksheet.ActiveView
            If sender Is BtnActual Then view.Zoom = 100
            ' Spreadsheet zoom steps by 25 within 10 to 400 and applies only to the active
            ' worksheet.
            If sender Is BtnZoomIn Then view.Zoom = Math.Min(400, view.Zoom + 25)
            If sender Is BtnZoomOut Then view.Zoom = Math.Max(10, view.Zoom - 25)
        End If
    End Sub
    ''' <summary>
    ''' Pages within the file come first; the file changes only when the step would leave that
    ''' range. Example: a 3-frame TIFF on index 2 with Next gives 3, which is not below 3, and the
    ''' PDF viewer is hidden, so NavigateFileRequested fires with +1.
    ''' </summary>
    Private Sub NavigateClicked(sender As Object, e As EventArgs) Handles BtnPrevious.Click, BtnNext.Click
        Dim delta = If(sender Is BtnNext, 1, -1)
        If imageFrames > 1 AndAlso imageFrame + delta >= 0 AndAlso imageFrame + delta < imageFrames Then
            imageFrame += delta
            ShowImageFrame()
        ElseIf PdfPreview.Visible AndAlso PdfPreview.CurrentPageNumber + delta >= 1 AndAlso PdfPreview.CurrentPageNumber + delta <= PdfPreview.PageCount Then
            PdfPreview.CurrentPageNumber += delta
        ElseIf delta > 0 Then
            RaiseEvent NavigateFileRequested(Me, 1)
        Else
            RaiseEvent NavigateFileRequested(Me, -1)
        End If
    End Sub
    Private Sub FullscreenClicked(sender As Object, e As EventArgs) Handles BtnFullScreen.Click
        previewFullscreenState = Not previewFullscreenState
        BtnFullScreen.ToolTip = If(previewFullscreenState, "عودة للقائمة", "ملء الشاشة")
        RaiseEvent FullScreenToggled(Me, previewFullscreenState)
    End Sub
    Private Sub FileCommandClicked(sender As Object, e As EventArgs) Handles BtnOpen.Click, BtnExport.Click
        If sender Is BtnOpen Then
            RaiseEvent OpenExternalRequested(Me, EventArgs.Empty)
        Else
            RaiseEvent ExportRequested(Me, EventArgs.Empty)
        End If
    End Sub
    Private Sub PrintClicked(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Print()
    End Sub
    ''' <summary>
    ''' Margins of 20 on each side leave the page size minus 40 for the band and picture. The
    ''' picture copies the displayed bitmap, so rotation is included and the report owns its own
    ''' image.
    ''' </summary>
    Public Function CreateReport() As DevExpress.XtraReports.UI.XtraReport
        Dim report As DevExpress.XtraReports.UI.XtraReport = New DevExpress.XtraReports.UI.XtraReport With {
            .DisplayName = "Archive",
            .Margins = New System.Drawing.Printing.Margins(20, 20, 20, 20)
        }
        Dim detail As DevExpress.XtraReports.UI.DetailBand = New DevExpress.XtraReports.UI.DetailBand With {
            .HeightF = report.PageHeight - 40
        }
        report.Bands.Add(detail)
        If DocumentImage.Image IsNot Nothing Then detail.Controls.Add(New DevExpress.XtraReports.UI.XRPictureBox With {.Image = New Bitmap(DocumentImage.Image), .Sizing = DevExpress.XtraPrinting.ImageSizeMode.ZoomImage, .BoundsF = New RectangleF(0, 0, report.PageWidth - 40, report.PageHeight - 40)})
        Return report
    End Function
    ''' <summary>
    ''' Images print through a report preview that is disposed when the dialog closes, while the PDF
    ''' and Office viewers use their own printing. With no viewer visible nothing happens, and any
    ''' error goes to ShowError.
    ''' </summary>
    Public Sub Print()
        Try
            If currentImage IsNot Nothing Then
                Using report As DevExpress.XtraReports.UI.XtraReport = CreateReport()
                    Using tool As New DevExpress.XtraReports.UI.ReportPrintTool(report, False)
                        tool.ShowPreviewDialog()
                    End Using
                End Using
            ElseIf PdfPreview.Visible Then
                PdfPreview.Print()
            ElseIf WordPreview IsNot Nothing AndAlso WordPreview.Visible Then
                WordPreview.ShowPrintPreview()
            ElseIf ExcelPreview IsNot Nothing AndAlso ExcelPreview.Visible Then
                ExcelPreview.ShowPrintPreview()
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub
    Private Sub ShowError(ex As Exception)
        FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "UcArchivePreview.ShowError", Me, ex.Message, MessageBoxIcon.Exclamation, "")
    End Sub

    ''' <summary>
    ''' Private IOException subtype that marks size and pixel refusals, so the ShowAsync catch block
    ''' can recognise them by type.
    ''' </summary>
    Private NotInheritable Class ArchivePreviewLimitException
        Inherits IOException
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class
    ''' <summary>
    ''' The request needs a file name and a Materialize delegate that returns a local path;
    ''' otherwise only a message is shown and no version is taken.
    ''' </summary>
    Public Async Function ShowAsync(ByVal request As SilaArchivePreviewRequest) As System.Threading.Tasks.Task
        If request Is Nothing OrElse String.IsNullOrWhiteSpace(request.FileName) OrElse request.Materialize Is Nothing Then
            ShowMessage("لا توجد معاينة.")
            Return
        End If
        ' The version is taken and the view reset before waiting, so a newer request replaces an
        ' older one at once and the older one returns as soon as it gets the gate.
        previewVersion += 1
        Dim version = previewVersion
        ResetPreview()
        previewFileName = request.FileName
        currentCaption = If(request.Caption, "")
        If currentCaption.Length > 0 Then PageLabel.ToolTip = currentCaption
        EmptyPreview.Text = "جارٍ تحميل " & request.FileName & "…"
        ' A Return inside Try still runs Finally, so every path after WaitAsync releases the gate.
        Await previewGate.WaitAsync()
        Try
            If version <> previewVersion OrElse IsDisposed Then Return
            ' Materialize runs on a thread-pool thread, and the version is checked again because
            ' another ShowAsync or ReleasePreview may have run during the await.
            Dim localPath = Await System.Threading.Tasks.Task.Run(Function() request.Materialize.Invoke())
            If version <> previewVersion OrElse IsDisposed Then Return
            ' Files over 52428800 bytes (50 MiB) are refused unless the audio player supports the
            ' path, so audio skips this size check.
            If Not VelratoArchiveAudioPlayer.Supports(localPath) AndAlso New FileInfo(localPath).Length > 52428800 Then Throw New ArchivePreviewLimitException(SizeLimitMessage)
            Dim extension = IO.Path.GetExtension(localPath).ToLowerInvariant
            Select Case extension
                Case ".wav", ".mp3", ".m4a"
                    ' AudioCaption also runs off the UI thread and falls back to the file name
                    ' when no delegate is given.
                    Dim audioCaption = If(request.AudioCaption Is Nothing, request.FileName, Await System.Threading.Tasks.Task.Run(Function() request.AudioCaption.Invoke()))
                    If version <> previewVersion OrElse IsDisposed Then Return
                    AudioPreview.OpenAudio(localPath, audioCaption)
                    AudioPreview.Visible = True
                    AudioPreview.BringToFront()
                Case ".png", ".jpg", ".jpeg", ".gif", ".bmp", ".tif", ".tiff"
                    ' The frame count uses the first frame dimension, so a multi-page TIFF or an
                    ' animated GIF can be paged with Previous and Next.
                    currentImage = Image.FromFile(localPath)
                    ' Checked after loading, with CLng to avoid Integer overflow. Example: 8000 by
                    ' 8000 is 64,000,000 pixels, above 60,000,000, and the throw leads to the
                    ' catch, whose ResetPreview disposes the loaded image.
                    If CLng(currentImage.Width) * CLng(currentImage.Height) > 60000000 Then Throw New ArchivePreviewLimitException(PixelLimitMessage)
                    imageFrames = currentImage.GetFrameCount(New System.Drawing.Imaging.FrameDimension(currentImage.FrameDimensionsList(0)))
                    imageFrame = 0
                    ShowImageFrame()
                    DocumentImage.Visible = True
                    DocumentImage.BringToFront()
                Case ".pdf"
                    PdfPreview.LoadDocument(localPath)
                    PdfPreview.ZoomMode = DevExpress.XtraPdfViewer.PdfZoomMode.PageLevel
                    PdfPreview.Visible = True
                    PdfPreview.BringToFront()
                Case ".doc", ".docx", ".rtf"
                    EnsureOfficeViewers()
                    WordPreview.LoadDocument(localPath)
                    WordPreview.Visible = True
                    WordPreview.BringToFront()
                Case ".xls", ".xlsx", ".csv"
                    EnsureOfficeViewers()
                    ExcelPreview.LoadDocument(localPath)
                    ExcelPreview.Visible = True
                    ExcelPreview.BringToFront()
                Case Else
                    ' No viewer is shown here, so EmptyPreview stays visible, while Export and
                    ' Open remain enabled through the kept file name.
                    EmptyPreview.Text = request.FileName & vbCrLf & UnsupportedMessage
            End Select
            ' EmptyPreview is hidden only when some viewer actually has content.
            If AudioPreview.Visible OrElse currentImage IsNot Nothing OrElse PdfPreview.Visible OrElse
               (WordPreview IsNot Nothing AndAlso WordPreview.Visible) OrElse
               (ExcelPreview IsNot Nothing AndAlso ExcelPreview.Visible) Then
                EmptyPreview.Visible = False
            End If
            UpdatePreviewCommands()
        Catch ex As Exception
            ' A load that has been replaced fails silently so it cannot overwrite the newer
            ' preview.
            If version <> previewVersion OrElse IsDisposed Then Return
            ResetPreview()
            ' The file name is restored after the reset so Export and Open stay enabled for a file
            ' that could not be previewed.
            previewFileName = request.FileName
            UpdatePreviewCommands()
            Dim limitException = TryCast(ex, ArchivePreviewLimitException)
            ' Limit refusals show their own message. Any other exception goes through
            ' VelratoFailureDiagnostics.
            EmptyPreview.Text = If(limitException Is Nothing, VelratoFailureDiagnostics.CustomerFailureMessage(ex, "UcArchivePreview.ShowAsync", request.FileName & vbCrLf & ex.Message & vbCrLf & FailureHint), request.FileName & vbCrLf & limitException.Message & vbCrLf & FailureHint)
        Finally
            ' Runs on every path once the gate was acquired, so the next waiting ShowAsync can
            ' proceed and Idle becomes True again.
            previewGate.Release()
        End Try
    End Function

End Class
