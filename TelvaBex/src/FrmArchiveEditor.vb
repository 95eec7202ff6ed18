' Annotates one page at a time of an archived PDF or raster image and saves the result to a target
' path. The constructor parses the incoming edit recipe, counts pages and shows the first page.
' LoadPage renders the current page and gives the canvas that page's entry from Recipe. Undo and
' redo keep serialized snapshots of Recipe taken before each change. Saving writes through
' SilaArchiveDrawing, and closing with unsaved changes offers to save, discard or stay.
Partial Public Class FrmArchiveEditor
    Inherits DevExpress.XtraEditors.XtraForm
    Public Property Recipe As SilaArchiveDrawingRecipe
    Public ReadOnly Property OutputPath As String
    Private ReadOnly original As String
    Private ReadOnly output As String
    Private ReadOnly pdf As Boolean
    ''' <summary>
    ''' pageNumber is zero-based.
    ''' </summary>
    Private pageNumber, pageCount As Integer
    ''' <summary>
    ''' Snapshots are whole serialized recipes, so restoring one means parsing it into a new Recipe.
    ''' </summary>
    Private ReadOnly undo As New Stack(Of String), redo As New Stack(Of String)
    ''' <summary>
    ''' accepted marks a successful save so the closing prompt is skipped; modified triggers that
    ''' prompt.
    ''' </summary>
    Private baseline As String, accepted, modified As Boolean

    Sub New(source As String, target As String, edits As String)
        InitializeComponent()
        original = source : output = target
        ' The extension alone decides the mode, compared case-insensitively so ".PDF" also counts.
        pdf = IO.Path.GetExtension(source).Equals(".pdf", StringComparison.OrdinalIgnoreCase)
        Recipe = SilaArchiveDrawingRecipe.Parse(edits) : baseline = Recipe.Serialize()
        If pdf Then
            Using processor As New DevExpress.Pdf.PdfDocumentProcessor
                processor.LoadDocument(original)
                ' Refuses PDFs whose permissions forbid modifying annotations and forms.
                If Not processor.Document.AllowAnnotationsAndFormsModifying Then Throw New InvalidOperationException("تحرير PDF المحمي غير متاح؛ استخدم نسخة مصرحًا بتحريرها.")
                pageCount = processor.Document.Pages.Count
            End Using
        Else
            Using picture As Image = Image.FromFile(original)
                pageCount = picture.GetFrameCount(New Drawing.Imaging.FrameDimension(picture.FrameDimensionsList(0)))
            End Using
        End If
        ' Crop, rotate, brightness and contrast are image-only, so their buttons are disabled for
        ' PDFs.
        EditCrop.Enabled = Not pdf : EditRotate.Enabled = Not pdf : EditBrightness.Enabled = Not pdf : EditContrast.Enabled = Not pdf
        LoadPage()
    End Sub

    Private Sub LoadPage()
        ' The old bitmap is released before being replaced on each page switch or undo.
        If Canvas.Source IsNot Nothing Then Canvas.Source.Dispose()
        Canvas.Source = RenderPage(original, pageNumber)
        Canvas.Edits = Recipe.Page(pageNumber)
        PageCaption.Text = $"صفحة {pageNumber + 1} / {pageCount}"
        Canvas.Invalidate()
    End Sub
    Public Shared Function RenderPage(path As String, page As Integer) As Bitmap
        If IO.Path.GetExtension(path).Equals(".pdf", StringComparison.OrdinalIgnoreCase) Then
            Using processor As New DevExpress.Pdf.PdfDocumentProcessor
                ' CreateBitmap takes a one-based page number, so page 0 maps to 1, capped at the
                ' last page; 1600 bounds the largest edge.
                processor.LoadDocument(path) : Return processor.CreateBitmap(Math.Min(page + 1, processor.Document.Pages.Count), 1600)
            End Using
        End If
        Using picture As Image = Image.FromFile(path)
            ' Images above 60,000,000 pixels are refused; widening to Long keeps the product from
            ' overflowing Integer.
            If CLng(picture.Width) * picture.Height > 60000000L Then Throw New IO.IOException("الصورة أكبر من حد التحرير الداخلي.")
            Dim frame As New Drawing.Imaging.FrameDimension(picture.FrameDimensionsList(0))
            ' Out-of-range pages fall back to the last frame.
            picture.SelectActiveFrame(frame, Math.Min(page, picture.GetFrameCount(frame) - 1))
            ' Scales down only: 3200x2000 gives ratio 0.5 and 1600x1000, while 800x600 gives ratio
            ' 1 and stays unchanged.
            Dim ratio = Math.Min(1.0, 1600.0 / Math.Max(picture.Width, picture.Height))
            Return New Bitmap(picture, New Size(Math.Max(1, CInt(picture.Width * ratio)), Math.Max(1, CInt(picture.Height * ratio))))
        End Using
    End Function
    ''' <summary>
    ''' Counts pages like the constructor, without the PDF permission check.
    ''' </summary>
    Public Shared Function CountPages(path As String) As Integer
        If IO.Path.GetExtension(path).Equals(".pdf", StringComparison.OrdinalIgnoreCase) Then
            Using processor As New DevExpress.Pdf.PdfDocumentProcessor
                processor.LoadDocument(path) : Return processor.Document.Pages.Count
            End Using
        End If
        Using picture As Image = Image.FromFile(path)
            Return picture.GetFrameCount(New Drawing.Imaging.FrameDimension(picture.FrameDimensionsList(0)))
        End Using
    End Function

    Private Sub Remember(sender As Object, e As EventArgs) Handles Canvas.BeforeChange
        ' Runs before the canvas changes anything, so the snapshot is the pre-change state; a new
        ' change discards the redo history.
        undo.Push(Recipe.Serialize()) : redo.Clear()
    End Sub
    Private Sub DrawingChanged(sender As Object, e As EventArgs) Handles Canvas.Changed
        modified = True : Text = "تحرير الأرشيف — تعديلات غير محفوظة"
    End Sub
    Private Sub ToolClicked(sender As Object, e As EventArgs) Handles EditPen.Click, EditArrow.Click, EditLine.Click, EditRectangle.Click, EditEllipse.Click, EditHighlight.Click, EditText.Click, EditMove.Click, EditErase.Click, EditCrop.Click
        ' Each tool button's Tag carries the tool name for the canvas; its caption is echoed with
        ' the one-based page.
        Canvas.Tool = CStr(CType(sender, DevExpress.XtraEditors.SimpleButton).Tag) : PageCaption.Text = $"{CType(sender, DevExpress.XtraEditors.SimpleButton).Text} — صفحة {pageNumber + 1}"
    End Sub
    Private Sub CommandClicked(sender As Object, e As EventArgs) Handles EditRotate.Click, EditBrightness.Click, EditContrast.Click, EditColor.Click, EditWidth.Click, EditUndo.Click, EditRedo.Click, EditPrevious.Click, EditNext.Click, EditZoomIn.Click, EditZoomOut.Click
        If sender Is EditUndo OrElse sender Is EditRedo Then
            ' Undo and redo share one path with the stacks swapped: the current state goes onto
            ' the opposite stack before the popped snapshot replaces Recipe.
            Dim source = If(sender Is EditUndo, undo, redo), target = If(sender Is EditUndo, redo, undo)
            If source.Count = 0 Then Return
            ' LoadPage is needed so the canvas is bound to the newly parsed recipe's page.
            target.Push(Recipe.Serialize()) : Recipe = SilaArchiveDrawingRecipe.Parse(source.Pop()) : LoadPage() : Return
        ElseIf sender Is EditPrevious OrElse sender Is EditNext Then
            ' Clamped to 0..pageCount-1, so Next on the last page just reloads it.
            pageNumber = Math.Max(0, Math.Min(pageCount - 1, pageNumber + If(sender Is EditNext, 1, -1))) : LoadPage() : Return
        ElseIf sender Is EditZoomIn OrElse sender Is EditZoomOut Then
            ' 1.25 and 0.8 cancel each other; results are clamped to 0.25..4, so zooming in from
            ' 4.0 stays at 4.0.
            Canvas.Zoom = Math.Max(0.25F, Math.Min(4.0F, Canvas.Zoom * If(sender Is EditZoomIn, 1.25F, 0.8F)))
        ElseIf sender Is EditColor Then
            Using dialog As New ColorDialog With {.Color = Canvas.MarkColor}
                If dialog.ShowDialog(Me) = DialogResult.OK Then Canvas.MarkColor = dialog.Color
            End Using
        ElseIf sender Is EditWidth Then
            Dim thickness As Single
            ' Non-numeric text leaves the width unchanged; out-of-range values are clamped, e.g.
            ' 20 becomes 12.
            If Single.TryParse(DevExpress.XtraEditors.XtraInputBox.Show("السماكة من 1 إلى 12", "سماكة القلم", Canvas.MarkWidth.ToString), thickness) Then Canvas.MarkWidth = Math.Max(1.0F, Math.Min(12.0F, thickness))
        Else
            Dim page = Recipe.Page(pageNumber)
            If sender Is EditRotate Then
                ' Cycles through four steps, so 3 wraps to 0.
                Remember(Nothing, EventArgs.Empty) : modified = True : page.Rotation = (page.Rotation + 1) Mod 4
            Else
                Dim value As Single
                ' Values are entered as percentages of the stored factors; non-numeric input
                ' returns before any snapshot is taken.
                If Not Single.TryParse(DevExpress.XtraEditors.XtraInputBox.Show(If(sender Is EditBrightness, "من -100 إلى 100", "من 10 إلى 300"), CType(sender, DevExpress.XtraEditors.SimpleButton).Text, If(sender Is EditBrightness, (page.Brightness * 100).ToString, (page.Contrast * 100).ToString)), value) Then Return
                Remember(Nothing, EventArgs.Empty) : modified = True
                ' Dividing by 100 then clamping: brightness 150 becomes 1.0, contrast 5 becomes
                ' 0.1.
                If sender Is EditBrightness Then page.Brightness = Math.Max(-1.0F, Math.Min(1.0F, value / 100)) Else page.Contrast = Math.Max(0.1F, Math.Min(3.0F, value / 100))
            End If
        End If
        Canvas.Invalidate()
    End Sub
    Private Sub SaveEdits(sender As Object, e As EventArgs) Handles EditSave.Click
        Try
            ' The thrown exception is shown by the Catch below, after focus moves to the empty
            ' description.
            If String.IsNullOrWhiteSpace(EditDescription.Text) Then EditDescription.Focus() : Throw New InvalidOperationException("اكتب وصفًا مختصرًا للتعديل.")
            ' Any existing output file is removed before the new one is written.
            If IO.File.Exists(output) Then IO.File.Delete(output)
            If pdf Then SilaArchiveDrawing.SavePdf(original, output, Recipe, "Velrato") Else SilaArchiveDrawing.SaveImages(original, output, Recipe)
            ' OutputPath is read-only, so its backing field is set; accepted lets Close pass the
            ' unsaved-changes prompt.
            _OutputPath = output : accepted = True : DialogResult = DialogResult.OK : Close()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                        "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmArchiveEditor.SaveEdits", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub
    Private Sub EditorClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Not accepted AndAlso Recipe IsNot Nothing AndAlso modified Then
            Dim result = DevExpress.XtraEditors.XtraMessageBox.Show("توجد تعديلات غير محفوظة. نعم: حفظ، لا: تجاهل، إلغاء: عودة.", "التحرير", MessageBoxButtons.YesNoCancel)
            ' No discards the changes and lets the close proceed.
            If result = DialogResult.No Then Return
            ' Yes and Cancel both keep the form open; for Yes the save is queued with BeginInvoke
            ' so it runs after this closing event, and a successful save then closes with accepted
            ' set.
            e.Cancel = True : If result = DialogResult.Yes Then BeginInvoke(New Action(Sub() EditSave.PerformClick()))
        End If
    End Sub
    Private Sub EditorClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Releases the last rendered page bitmap when the form goes away.
        If Canvas.Source IsNot Nothing Then Canvas.Source.Dispose() : Canvas.Source = Nothing
    End Sub
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' Ctrl+S and F10 save, Ctrl+Z undoes; returning True stops further handling of the key.
        If keyData = (Keys.Control Or Keys.S) OrElse keyData = Keys.F10 Then EditSave.PerformClick() : Return True
        If keyData = (Keys.Control Or Keys.Z) Then EditUndo.PerformClick() : Return True
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
End Class
