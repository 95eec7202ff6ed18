' Runs the preview pane and the commands around it on an archive scanning form. It switches
' between image, PDF, Word, spreadsheet and audio previews, and sends zoom, page and print
' commands to whichever preview is showing. It also drives TWAIN scanning into staging, maps
' keyboard shortcuts to buttons, and guards closing while work or drafts are pending. Several
' handlers share the fields currentImage, imageFrame/imageFrames, previewFullscreen, busy and
' scanning, so UpdatePreviewCommands must run after these change to keep the buttons in step.
' Image handling takes priority because each handler tests currentImage before any document
' preview.
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.IO
Imports DevExpress.Data.Filtering
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraPdfViewer
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraWizard
Imports DevExpress.Utils
Imports ZaldaTor.Core
Imports TwainDotNet
Imports TwainDotNet.WinFroms

Partial Public Class FrmScanner
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Resets every preview to the empty placeholder. The early return covers the case where
    ''' DocumentImage does not exist. The displayed bitmap and currentImage are disposed separately
    ''' because ShowImageFrame shows a copy, not currentImage itself.
    ''' </summary>
    Private Sub ClearPreview()
        If DocumentImage Is Nothing Then Return
        AudioPreview.ResetAudio()
        AudioPreview.Visible = False
        DocumentImage.Visible = False
        PdfPreview.Visible = False
        WordPreview.Visible = False
        ExcelPreview.Visible = False
        If DocumentImage.Image IsNot Nothing Then DocumentImage.Image.Dispose()
        DocumentImage.Image = Nothing
        If currentImage IsNot Nothing Then currentImage.Dispose()
        currentImage = Nothing
        ' With imageFrames at 0, NavigateClicked skips frame paging and falls through to PDF or
        ' tree navigation.
        imageFrames = 0
        PdfPreview.CloseDocument()
        WordPreview.CreateNewDocument(False)
        ExcelPreview.CreateNewDocument()
        EmptyPreview.Text = "اسحب الملفات هنا أو اضغط للصق"
        EmptyPreview.Visible = True
        EmptyPreview.BringToFront()
        UpdatePreviewCommands()
    End Sub

    ''' <summary>
    ''' Enables each command from what is currently visible. The first loop allows all zoom commands
    ''' for an image or a PDF. The second adds actual size and zoom in/out for Word and Excel. For
    ''' example, with only Word visible, BtnFit stays disabled and BtnZoomIn becomes enabled.
    ''' </summary>
    Private Sub UpdatePreviewCommands()
        Dim pageReady = currentImage IsNot Nothing
        For Each cmd In {BtnFit, BtnWidth, BtnActual, BtnZoomIn, BtnZoomOut}
            cmd.Enabled = pageReady OrElse PdfPreview.Visible
        Next
        For Each cmd In {BtnActual, BtnZoomIn, BtnZoomOut}
            cmd.Enabled = cmd.Enabled OrElse WordPreview.Visible OrElse ExcelPreview.Visible
        Next
        BtnRotate.Enabled = pageReady
        BtnPrint.Enabled = pageReady OrElse PdfPreview.Visible OrElse WordPreview.Visible OrElse ExcelPreview.Visible
        ' External open needs exactly one selected entry, and the menu item follows the button.
        BtnOpen.Enabled = SelectedEntries().Count = 1
        MenuOpenExternal.Enabled = BtnOpen.Enabled
        BtnOpen.ToolTip = If(BtnOpen.Enabled, "فتح الإصدار المحدد بالبرنامج الخارجي", "حدد ملفًا واحدًا للفتح الخارجي")
        ' Editing needs a saved entry (IDNumber > 0), write permission and no running operation.
        ' Versions need the same conditions except write permission.
        WorkspaceEdit.Enabled = reviewReady AndAlso currentEntry IsNot Nothing AndAlso currentEntry.IDNumber > 0 AndAlso CanWrite() AndAlso Not busy
        WorkspaceVersions.Enabled = reviewReady AndAlso currentEntry IsNot Nothing AndAlso currentEntry.IDNumber > 0 AndAlso Not busy
        BtnCopy.Enabled = currentEntry IsNot Nothing
        BtnExport.Enabled = entries.Count > 0
    End Sub

    ''' <summary>
    ''' Precondition: currentImage is set and imageFrame is within 0 to imageFrames-1. The frame is
    ''' chosen along the first frame dimension, and a new Bitmap copy is displayed, so rotating the
    ''' view never alters currentImage. The status shows the page 1-based: imageFrame 0 of 3 reads
    ''' "1 / 3".
    ''' </summary>
    Private Sub ShowImageFrame()
        currentImage.SelectActiveFrame(New FrameDimension(currentImage.FrameDimensionsList(0)), imageFrame)
        If DocumentImage.Image IsNot Nothing Then DocumentImage.Image.Dispose()
        DocumentImage.Image = New Bitmap(currentImage)
        DocumentImage.Properties.SizeMode = PictureSizeMode.Zoom
        ArchiveStatus.Text = (If(currentEntry Is Nothing, "", currentEntry.FileName)) & "  •  صفحة " & (imageFrame + 1).ToString() & " / " & imageFrames.ToString()
    End Sub

    ''' <summary>
    ''' Routes each command to the first match in this order: image, PDF, Word, spreadsheet.
    ''' Commands a preview does not support do nothing.
    ''' </summary>
    Private Sub ViewCommand(sender As Object, e As EventArgs) Handles BtnFit.Click, BtnWidth.Click, _
            BtnActual.Click, BtnZoomIn.Click, BtnZoomOut.Click, BtnRotate.Click
        If currentImage IsNot Nothing Then
            If sender Is BtnRotate Then
                ' Rotates only the displayed copy, by 90 degrees clockwise. The next
                ' ShowImageFrame replaces the copy, so the rotation is lost on a page change.
                DocumentImage.Image.RotateFlip(RotateFlipType.Rotate90FlipNone)
                DocumentImage.Refresh()
                Return
            End If
            If sender Is BtnFit Then
                DocumentImage.Properties.SizeMode = PictureSizeMode.Zoom
                Return
            End If
            DocumentImage.Properties.SizeMode = PictureSizeMode.Clip
            ' Sets the zoom to the percentage that fits the client width, with a minimum of 1. For
            ' example, a client 800 px wide and an image 1600 px wide give 50.
            If sender Is BtnWidth Then DocumentImage.Properties.ZoomPercent = Math.Max(1, CInt(100.0R * DocumentImage.ClientSize.Width / DocumentImage.Image.Width))
            If sender Is BtnActual Then DocumentImage.Properties.ZoomPercent = 100
            ' Zoom steps by 25 and is clamped to 10 to 1000, so zooming in from 990 gives 1000.
            If sender Is BtnZoomIn Then DocumentImage.Properties.ZoomPercent = Math.Min(1000, DocumentImage.Properties.ZoomPercent + 25)
            If sender Is BtnZoomOut Then DocumentImage.Properties.ZoomPercent = Math.Max(10, DocumentImage.Properties.ZoomPercent - 25)
        ElseIf PdfPreview.Visible Then
            ' For PDF, fit and width set a zoom mode instead of a numeric factor.
            If sender Is BtnFit Then PdfPreview.ZoomMode = PdfZoomMode.PageLevel
            If sender Is BtnWidth Then PdfPreview.ZoomMode = PdfZoomMode.FitToWidth
            If sender Is BtnActual Then PdfPreview.ZoomFactor = 100
            If sender Is BtnZoomIn Then PdfPreview.ZoomFactor = Math.Min(1000, PdfPreview.ZoomFactor + 25)
            If sender Is BtnZoomOut Then PdfPreview.ZoomFactor = Math.Max(10, PdfPreview.ZoomFactor - 25)
        ElseIf WordPreview.Visible Then
            ' Word zoom is a ratio where 1 means 100%, stepped by 0.25 within 0.25 to 5.
            If sender Is BtnActual Then WordPreview.ActiveView.ZoomFactor = 1
            If sender Is BtnZoomIn Then WordPreview.ActiveView.ZoomFactor = Math.Min(5, WordPreview.ActiveView.ZoomFactor + 0.25F)
            If sender Is BtnZoomOut Then WordPreview.ActiveView.ZoomFactor = Math.Max(0.25F, WordPreview.ActiveView.ZoomFactor - 0.25F)
        ElseIf ExcelPreview.Visible Then
            ' Spreadsheet zoom applies only to the active worksheet's view, within 10 to 400
            ' percent.
            Dim view As WorksheetView = ExcelPreview.Document.Worksheets.ActiveWorksheet.ActiveView
            If sender Is BtnActual Then view.Zoom = 100
            If sender Is BtnZoomIn Then view.Zoom = Math.Min(400, view.Zoom + 25)
            If sender Is BtnZoomOut Then view.Zoom = Math.Max(10, view.Zoom - 25)
        End If
    End Sub

    ''' <summary>
    ''' Pages through a multi-frame image first, then through PDF pages (1-based). At either end it
    ''' moves to the adjacent file in the tree. For example, with 3 frames on frame index 2, Next
    ''' fails 3 &lt; 3 and goes to the PDF check or to the next file.
    ''' </summary>
    Private Sub NavigateClicked(sender As Object, e As EventArgs) Handles BtnPrevious.Click, BtnNext.Click
        Dim delta As Integer = If(sender Is BtnNext, 1, -1)
        If imageFrames > 1 AndAlso imageFrame + delta >= 0 AndAlso imageFrame + delta < imageFrames Then
            imageFrame += delta
            ShowImageFrame()
        ElseIf PdfPreview.Visible AndAlso PdfPreview.CurrentPageNumber + delta >= 1 AndAlso PdfPreview.CurrentPageNumber + delta <= PdfPreview.PageCount Then
            PdfPreview.CurrentPageNumber += delta
        Else
            If delta > 0 Then NavigateTreeFile(1) Else NavigateTreeFile(-1)
        End If
    End Sub

    ''' <summary>
    ''' Toggles fullscreen. On entry it records whether the group panel was showing, so on exit a
    ''' panel that was collapsed before stays collapsed.
    ''' </summary>
    Private Sub FullscreenClicked(sender As Object, e As EventArgs) Handles BtnFullScreen.Click
        Dim fullscreen = Not previewFullscreen
        If fullscreen Then groupsVisibleBeforeFullscreen = Not ArchiveSplit.Panel2Collapsed
        previewFullscreen = fullscreen
        ArchiveSplit.Panel2Collapsed = fullscreen OrElse Not groupsVisibleBeforeFullscreen
        ArchiveTitle.Visible = Not fullscreen
        ArchiveActions.Visible = Not fullscreen
        ' Row 0 becomes Absolute with height 0, which hides the header row. On exit, AutoSize
        ' ignores the height that was set.
        ArchiveRoot.RowStyles(0).SizeType = If(fullscreen, SizeType.Absolute, SizeType.AutoSize)
        ArchiveRoot.RowStyles(0).Height = 0
        BtnFullScreen.ToolTip = If(fullscreen, "عودة للقائمة", "ملء الشاشة")
    End Sub

    ''' <summary>
    ''' Builds a one-page report with 20-unit margins. The band and the picture use the page size
    ''' minus 40, the two margins combined. It copies the displayed image, so any rotation is
    ''' printed.
    ''' </summary>
    Public Function CreateReport() As XtraReport
        Dim report As New XtraReport() With {.DisplayName = "Archive", .Margins = New System.Drawing.Printing.Margins(20, 20, 20, 20)}
        Dim detail As New DetailBand() With {.HeightF = report.PageHeight - 40}
        report.Bands.Add(detail)
        If DocumentImage.Image IsNot Nothing Then
            detail.Controls.Add(New XRPictureBox() With {
                .Image = New Bitmap(DocumentImage.Image),
                .Sizing = ImageSizeMode.ZoomImage,
                .BoundsF = New RectangleF(0, 0, report.PageWidth - 40, report.PageHeight - 40)
            })
        End If
        Return report
    End Function

    Private Sub PrintClicked(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Try
            ' If this throws, the catch shows the error and nothing is printed.
            DemandCenterExport()
            If currentImage IsNot Nothing Then
                ' The report and the print tool are disposed once the preview dialog closes.
                Using report = CreateReport(), tool = New ReportPrintTool(report, False)
                    tool.ShowPreviewDialog()
                End Using
            ElseIf PdfPreview.Visible Then
                PdfPreview.Print()
            ElseIf WordPreview.Visible Then
                WordPreview.ShowPrintPreview()
            ElseIf ExcelPreview.Visible Then
                ExcelPreview.ShowPrintPreview()
            End If
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub MoreClicked(sender As Object, e As EventArgs) Handles BtnMore.Click
        ' Opens the menu at the button's bottom-right corner, converted to screen coordinates.
        ArchiveMenu.ShowPopup(BtnMore.PointToScreen(New Point(BtnMore.Width, BtnMore.Height)))
    End Sub

    Private Sub DeleteMenuClicked(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles MenuDelete.ItemClick, MenuDeleteAll.ItemClick
        ' Passes the clicked menu item as the sender, so DeleteClicked can tell single delete from
        ' delete all.
        DeleteClicked(e.Item, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Creates the TWAIN instance lazily. The early return means the handlers are attached only
    ''' once.
    ''' </summary>
    Private Sub EnsureTwain()
        If twain IsNot Nothing Then Return
        twain = New Twain(New WinFormsWindowMessageHook(Me))
        AddHandler twain.TransferImage, Sub(sender As Object, args As TransferImageEventArgs)
                                            If args.Image Is Nothing Then Return
                                            Try
                                                ' Each transferred page is staged. The source image
                                                ' is disposed in Finally whatever the outcome, so
                                                ' StageImage must copy anything it keeps.
                                                StageImage(args.Image)
                                            Catch ex As Exception
                                                ShowError(ex)
                                            Finally
                                                args.Image.Dispose()
                                            End Try
                                        End Sub
        AddHandler twain.ScanningComplete, Sub(sender As Object, args As ScanningCompleteEventArgs)
                                               ' The scanning flag is cleared before availability
                                               ' is recomputed, so the controls re-enable before
                                               ' batch preparation is chosen.
                                               scanning = False
                                               ApplyAvailability()
                                               ChooseBatchPreparation()
                                           End Sub
    End Sub

    ''' <summary>
    ''' Handles both scanning and scanner source selection. Both are ignored while another operation
    ''' or scan is running.
    ''' </summary>
    Private Sub ScanClicked(sender As Object, e As EventArgs) Handles BtnScanMulti.Click, selectSource.Click
        Try
            If busy OrElse scanning Then Return
            EnsureContext(True)
            EnsureTwain()
            If sender Is selectSource Then
                ' Source selection returns without setting scanning, because no transfer follows.
                twain.SelectSource()
                Return
            End If
            ' The flag is set before StartScanning, so the UI is locked during the scan.
            ' ScanningComplete clears it, and the catch clears it if starting fails.
            scanning = True
            ApplyAvailability()
            twain.StartScanning(New ScanSettings() With {
                .UseDocumentFeeder = False,
                .ShowTwainUI = False,
                .ShowProgressIndicatorUI = True,
                .UseDuplex = False,
                .Resolution = ResolutionSettings.ColourPhotocopier,
                .ShouldTransferAllPages = True
            })
        Catch ex As Exception
            scanning = False
            ApplyAvailability()
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Maps shortcuts to button clicks and returns True to mark each key as handled. Any other key
    ''' goes to the base handling.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        If keyData = (Keys.Alt Or Keys.Left) Then
            WorkspaceBack.PerformClick()
            Return True
        End If
        If keyData = (Keys.Alt Or Keys.Right) Then
            WorkspaceForward.PerformClick()
            Return True
        End If
        If keyData = (Keys.Alt Or Keys.Up) Then
            WorkspaceUp.PerformClick()
            Return True
        End If
        If keyData = (Keys.Control Or Keys.S) OrElse keyData = Keys.F10 Then
            BtnSave.PerformClick()
            Return True
        End If
        ' Paste and Delete fire only when no text editor has focus, so normal editing of text
        ' still works.
        If keyData = (Keys.Control Or Keys.V) AndAlso Not TextInputFocused() Then
            BtnPaste.PerformClick()
            Return True
        End If
        If keyData = Keys.Delete AndAlso GroupList.ContainsFocus AndAlso Not TextInputFocused() Then
            DeleteClicked(MenuDelete, EventArgs.Empty)
            Return True
        End If
        ' Escape only leaves fullscreen. Otherwise it passes through to the base handling.
        If keyData = Keys.Escape AndAlso previewFullscreen Then
            FullscreenClicked(Nothing, EventArgs.Empty)
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Walks down from the form, following the child that contains focus, until no child does. It
    ''' then tests whether that deepest control is a text editor.
    ''' </summary>
    Private Function TextInputFocused() As Boolean
        Dim current As Control = Me
        Do
            Dim [next] As Control = current.Controls.Cast(Of Control)().FirstOrDefault(Function(c) c.ContainsFocus)
            If [next] Is Nothing Then Exit Do
            current = [next]
        Loop
        Return TypeOf current Is TextBoxBase OrElse TypeOf current Is DevExpress.XtraEditors.TextEdit
    End Function

    ''' <summary>
    ''' Checks run in this order: the allowClose bypass, running operations, unsaved drafts, then
    ''' entries with IDNumber 0. When a prompt is needed, the close is cancelled and Close or a save
    ''' routine is posted with BeginInvoke, so it runs after this handler returns.
    ''' </summary>
    Private Sub ClosingArchive(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If allowClose Then
            PersistListWidth()
            Return
        End If
        If busy OrElse scanning OrElse noteBusy Then
            e.Cancel = True
            ArchiveStatus.Text = "انتظر اكتمال العملية الحالية قبل الإغلاق."
            Return
        End If
        If pendingRevisions.Count > 0 OrElse NoteInput.Text.Length > 0 OrElse noteDrafts.Values.Any(Function(value) value.Body.Length > 0) Then
            e.Cancel = True
            Select Case XtraMessageBox.Show("توجد مسودات تحرير أو ملاحظات غير محفوظة. نعم: حفظ، لا: تجاهل، إلغاء: عودة.", "مسودات الأرشيف", MessageBoxButtons.YesNoCancel)
                Case DialogResult.No
                    pendingRevisions.Clear()
                    noteDrafts.Clear()
                    NoteInput.Text = ""
                    ' allowClose is not set here, so the reposted Close runs the checks again and
                    ' can still prompt about unsaved entries.
                    BeginInvoke(New Action(AddressOf Close))
                Case DialogResult.Yes
                    BeginInvoke(New Action(AddressOf SaveReviewDraftsAndClose))
            End Select
            Return
        End If
        If entries.Any(Function(x) x.IDNumber = 0) Then
            e.Cancel = True
            Select Case XtraMessageBox.Show("توجد ملفات لم تُحفظ. نعم: حفظ، لا: تجاهل، إلغاء: العودة.", "إغلاق الأرشيف", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                Case DialogResult.Cancel
                    Return
                Case DialogResult.Yes
                    BeginInvoke(New Action(AddressOf SaveAndClose))
                Case Else
                    ' Setting allowClose lets the reposted Close skip every check and only save
                    ' the list width.
                    allowClose = True
                    BeginInvoke(New Action(AddressOf Close))
            End Select
        Else
            PersistListWidth()
        End If
    End Sub

    ''' <summary>
    ''' Saves the list width only while the panel is visible. Registry errors are ignored so they
    ''' never block closing.
    ''' </summary>
    Private Sub PersistListWidth()
        Try
            If Not ArchiveSplit.Panel2Collapsed Then Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\TelvaBex\Archive", "ListWidth", ArchiveSplit.Panel2.Width)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Guarded by disposedArchive, so repeated calls do nothing. Unsubscribing from the shared
    ''' AccessInvalidated event stops the form from receiving its notifications after disposal.
    ''' </summary>
    Private Sub DisposeArchive()
        If disposedArchive Then Return
        RemoveHandler VelratoDocumentClassificationRuntime.AccessInvalidated, AddressOf ClassificationAccessInvalidated
        workspaceClickTimer.Stop()
        workspaceClickTimer.Dispose()
        DisposeFolderThumbnails()
        For Each image In folderTypeImages.Values
            image.Dispose()
        Next
        folderTypeImages.Clear()
        disposedArchive = True
        ' Bumping previewVersion changes it for any code that compares against a value captured
        ' earlier.
        previewVersion += 1
        If DocumentImage IsNot Nothing Then ClearPreview()
        If staging IsNot Nothing Then staging.Dispose()
        If typeIcons IsNot Nothing Then
            For Each icon As Image In typeIcons.Values
                icon.Dispose()
            Next
        End If
    End Sub

    Private Sub ShowError(ex As Exception)
        FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmScanner.ShowError", Me, ex.Message, MessageBoxIcon.Exclamation, "")
    End Sub

    ''' <summary>
    ''' Allows only one recording window and activates the existing one if present. It uses
    ''' centerStore and centerReference when set. Otherwise it builds a reference from the temporary
    ''' document fields, using Guid.Empty when no service is scoped.
    ''' </summary>
    Private Sub RecordAudioClicked(sender As Object, e As EventArgs) Handles BtnRecordAudio.Click
        Dim audioForm As FrmArchiveAudio = Nothing
        Try
            If FrmArchiveAudio.Current IsNot Nothing Then
                FrmArchiveAudio.Current.Activate()
                Return
            End If
            EnsureContext(True)
            Dim store = If(centerStore, SilaArchiveCenterRuntime.CreateStore())
            Dim reference = If(centerReference, New VelratoArchiveFileRef() With {
                    .Storage = CType(archiveStore.StorageKind, SilaArchiveStorageKind),
                    .DocumentID = TempDocumentID,
                    .DocumentType = TempDocumentType,
                    .SourceKey = ArchiveSourceKey,
                    .ServiceID = If(scopedService Is Nothing, Guid.Empty, scopedService.MedicalServiceID)
                })
            audioForm = SilaArchiveAudioLauncher.Open(store, reference, If(selectedGroup, ""), ArchiveTitle.Text, Me, scopedService)
            ' Saved recordings are routed to AudioPreview_RecordingSaved.
            AddHandler audioForm.RecordingSaved, AddressOf AudioPreview_RecordingSaved
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Holds an unsent note with its identifiers. ClosingArchive counts a draft as unsaved only
    ''' when Body is non-empty.
    ''' </summary>
    Private Class ArchiveNoteDraft
        Public Body As String
        Public Request As Guid
        Public Identity As Guid
        Public Reply As Guid
        Public Operation As String
        Public Sequence As Long
    End Class

    ''' <summary>
    ''' ClosingArchive counts any queued revision as unsaved. Request gets a fresh Guid per
    ''' instance, so each pending revision carries its own request id.
    ''' </summary>
    Private Class PendingArchiveRevision
        Public Entry As SilaArchiveEntry
        Public Request As Guid = Guid.NewGuid()
        Public Parent As Guid
        Public Path As String
        Public Name As String
        Public Recipe As String
        Public Description As String
    End Class

    ''' <summary>
    ''' Public async entry point that forwards an external data object to ImportDataAsync and
    ''' completes when the import does.
    ''' </summary>
    Public Async Function ImportExternalDataAsync(data As IDataObject) As Task
        Await ImportDataAsync(data)
    End Function

End Class
