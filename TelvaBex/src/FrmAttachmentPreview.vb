Imports DevExpress.Utils
Imports DevExpress.XtraEditors

''' <summary>
''' Hosts an attachment preview viewer as a centered, right-to-left + mirrored
''' standard form. A hosted viewer that is its own WinForm is shown and is
''' closed when this preview closes.
''' </summary>
Public Class FrmAttachmentPreview

    ''' <summary>The hosted viewer form, if any.</summary>
    Private hosted As Form

    ''' <summary>Temp-file lifetime for AttachFile; released on close.</summary>
    Private fileStaging As SilaArchiveStaging

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Embed one ready viewer and prefix the form identity. A viewer that is
    ''' itself a WinForm is shown and closed with this preview; any other viewer
    ''' is docked into the panel. Null is rejected explicitly.
    ''' </summary>
    Public Sub Attach(ByVal viewer As Control, ByVal fileName As String)
        If viewer Is Nothing Then Throw New ArgumentNullException(NameOf(viewer))

        If TypeOf viewer Is Form Then DirectCast(viewer, Form).TopLevel = False
        PreviewPanel.Controls.Add(viewer)

        Dim childForm As Form = TryCast(viewer, Form)
        If childForm IsNot Nothing Then
            hosted = childForm
            childForm.Show()
        Else
            viewer.Dock = DockStyle.Fill
        End If

        viewer.BringToFront()

        ' A blank or whitespace name keeps the designer texts; " a.pdf " shows as "a.pdf".
        If Not String.IsNullOrWhiteSpace(fileName) Then
            DescriptionLabel.Text = fileName.Trim() & " — للقراءة فقط؛ Esc للإغلاق."
            Text = "المستشفى | معاينة المرفق - " & fileName.Trim()
        End If
    End Sub

    ''' <summary>
    ''' Materialize an archive file and preview it through an archive viewer.
    ''' </summary>
    Public Sub AttachFile(ByVal store As VelratoArchiveCenterStore,
                          ByVal reference As VelratoArchiveFileRef,
                          ByVal title As String)
        If store Is Nothing OrElse reference Is Nothing Then
            Throw New ArgumentNullException("Archive context")
        End If

        ' The file is read with View rights before anything is built, so a failure here leaves no
        ' staging to release.
        Dim info As VelratoArchiveFileRef = store.ReadFile(reference, SilaArchiveFolderRights.View)
        Dim viewer As New UcArchivePreview With {.CommandSet = ArchivePreviewCommands.ViewOnly}
        fileStaging = New SilaArchiveStaging()
        Attach(viewer, title)

        ' A blank stored name falls back to the name on the reference.
        Dim caption As String = If(String.IsNullOrWhiteSpace(info.FileName),
                                   reference.FileName, info.FileName)
        ' Loading waits for Shown so the window appears first. Materialize is passed as a
        ' function, so staging is written only when the viewer calls it.
        AddHandler Shown, Async Sub() Await viewer.ShowAsync(New SilaArchivePreviewRequest() With {
            .FileName = caption,
            .Materialize = Function() store.Materialize(reference, fileStaging, False),
            .Caption = title})
    End Sub

    ''' <summary>Closing the preview also closes the hosted viewer.</summary>
    Private Sub ClosingPreview(ByVal sender As Object, ByVal e As FormClosingEventArgs) _
        Handles Me.FormClosing
        If hosted IsNot Nothing Then
            hosted.Close()
            ' Close on a modeless form disposes it, so IsDisposed shows whether the viewer
            ' actually closed.
            If hosted.IsDisposed Then
                hosted = Nothing
            Else
                ' The viewer declined to close: keep this
                ' preview open instead of orphaning a live viewer.
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub HostClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' Staging is released only after FormClosed: a cancelled FormClosing leaves the viewer
        ' open and still using the staged files.
        If fileStaging IsNot Nothing Then
            fileStaging.Dispose()
            fileStaging = Nothing
        End If
    End Sub

    ''' <summary>
    ''' This fires only because the designer sets KeyPreview. Only a bare Esc closes; Shift+Esc and
    ''' other combinations pass through.
    ''' </summary>
    Private Sub PreviewKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None Then
            e.Handled = True
            DialogResult = DialogResult.Cancel
            Close()
        End If
    End Sub

End Class
