' Lets the user manage the pictures attached to one saved item: upload, reorder, toggle store
' visibility, edit alt text and delete, with a preview of the focused picture. Run checks
' availability and the "ChStoreImages" permission, and calls ReconcileLegacy in a committed
' transaction before the dialog opens. Every button goes through Act, which turns exceptions into
' a status message and a message box. After each change, Reload rebinds the grid from
' service.List, keeps the same picture focused and refreshes the preview. Only the focused
' picture's bytes are read, in Preview.
Imports System.Data.SqlClient
Imports System.IO
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base

''' <summary>
''' مدير الصور المرفقة بالصنف: رفع حتى 10 صور، اختيار الصورة الرئيسية بالترتيب،
''' إخفاء الصور في المتجر بدل حذفها، الوصف البديل، والحذف النهائي.
''' </summary>
Public Class FrmStoreImages

    Private repo As VelratoStoreRepository
    Private service As VelratoStoreImages
    Private item As Long

    ''' <summary>
    ''' If Demand or ReconcileLegacy throws, the transaction is disposed without Commit and the
    ''' dialog is never shown.
    ''' </summary>
    Public Shared Sub Run(owner As Form, repository As VelratoStoreRepository, itemID As Long)
        VelratoStoreAvailability.RequireAvailable()
        If itemID <= 0 Then Throw New InvalidOperationException("احفظ الصنف أولًا")

        Using conn As SqlConnection = repository.Open()
            Using tx As SqlTransaction = conn.BeginTransaction()
                repository.Demand(conn, tx, "ChStoreImages")
                VelratoStoreImages.ReconcileLegacy(conn, tx, itemID)
                tx.Commit()
            End Using
        End Using

        ' The fields are set before ShowDialog, so the Load handler already sees repo, service and
        ' item.
        Using frm As New FrmStoreImages()
            frm.repo = repository
            frm.service = New VelratoStoreImages(repository)
            frm.item = itemID
            frm.ShowDialog(owner)
        End Using
    End Sub

    Private Sub FrmStoreImages_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The repo check skips loading when the form was created without going through Run.
        If repo IsNot Nothing Then Act(Sub() Reload(), "")
    End Sub

    Private Sub FrmStoreImages_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Passing Nothing disposes the last preview bitmap when the form closes.
        ShowImage(Nothing)
    End Sub

    ''' <summary>
    ''' An empty done string leaves the status text alone, so actions can write their own status.
    ''' SQL errors show only the error number; other errors show their own message.
    ''' </summary>
    Private Sub Act(action As Action, done As String)
        Try
            action.Invoke()
            If done <> "" Then StatusLabel.Text = done
        Catch ex As Exception
            Dim message As String = If(TypeOf ex Is SqlException,
                "تعذر تنفيذ العملية في قاعدة البيانات. رمز SQL: " & CType(ex, SqlException).Number.ToString(), ex.Message)
            StatusLabel.Text = message
            XtraMessageBox.Show(Me, message, "سيلا — المتجر الإلكتروني", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub Reload()
        ' The focused ImageID is read before rebinding, because replacing DataSource loses the
        ' focus. LocateByValue then puts the focus back on the same image if it still exists.
        Dim focused As Object = If(ImagesView.FocusedRowHandle >= 0, ImagesView.GetFocusedRowCellValue("ImageID"), Nothing)
        Dim table As DataTable = service.List(item)
        ImagesGrid.DataSource = table
        If focused IsNot Nothing Then
            Dim handle As Integer = ImagesView.LocateByValue("ImageID", focused)
            If handle >= 0 Then ImagesView.FocusedRowHandle = handle
        End If
        ' For example, 4 rows with 3 of them Published gives "4 of 10" and a visible count of 3.
        StatusLabel.Text = If(table.Rows.Count = 0, "لا توجد صور لهذا الصنف بعد؛ اضغط «إضافة صور».",
            table.Rows.Count.ToString() & " من 10 صور؛ الظاهرة في المتجر: " &
            table.Select("Published=True").Length.ToString() & ".")
        ' Preview is called directly so that the picture matches the focus restored above.
        Preview()
    End Sub

    Private Function CurrentImage() As Guid
        Dim row As DataRow = ImagesView.GetFocusedDataRow()
        If row Is Nothing Then Throw New InvalidOperationException("اختر صورة من القائمة أولًا.")
        Return CType(row("ImageID"), Guid)
    End Function

    ''' <summary>يضبط المعاينة ويُحرِّر صورة المعاينة السابقة لتفادي تسريب الذاكرة.</summary>
    Private Sub ShowImage(image As Image)
        Dim previous As Image = Picture.Image
        Picture.Image = image
        ' The same instance is not disposed, because the picture box is now showing it.
        If previous IsNot Nothing AndAlso previous IsNot image Then previous.Dispose()
    End Sub

    ''' <summary>تحميل بايتات الصورة المحددة لمعاينتها؛ تُقرأ عند الحاجة فقط ولا تُحمَّل القائمة بها.</summary>
    Private Sub Preview()
        Dim row As DataRow = ImagesView.GetFocusedDataRow()
        If row Is Nothing Then
            ShowImage(Nothing)
            Return
        End If
        ' القراءة مقيدة بمعرّف الصنف فلا تُعرض بايتات صورة من صنف آخر.
        Dim data As DataTable = repo.Read("SELECT Bytes FROM sila_store.Image WHERE ImageID=@id AND ItemID=@i",
            "@id", row("ImageID"), "@i", item)
        If data.Rows.Count = 0 Then
            ShowImage(Nothing)
            Return
        End If
        ' Image.FromStream needs its stream to stay open for the life of the image. Copying it
        ' into a new Bitmap lets both the stream and the loaded image be disposed here.
        Using stream As New MemoryStream(CType(data.Rows(0)("Bytes"), Byte()))
            Using loaded As Image = Image.FromStream(stream)
                ShowImage(New Bitmap(loaded))
            End Using
        End Using
    End Sub

    Private Sub ImagesView_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles ImagesView.FocusedRowChanged
        Act(Sub() Preview(), "")
    End Sub

    Private Sub Picture_DoubleClick(sender As Object, e As EventArgs) Handles Picture.DoubleClick
        ' An empty preview can't take over the whole form, but a hidden list can always be shown
        ' again.
        If Picture.Image Is Nothing AndAlso ListGroup.Visible Then Return
        ListGroup.Visible = Not ListGroup.Visible
        PreviewGroup.Dock = If(ListGroup.Visible, DockStyle.Left, DockStyle.Fill)
    End Sub

    Private Sub AddButton_Click(sender As Object, e As EventArgs) Handles AddButton.Click
        Act(Sub()
                Using picker As New OpenFileDialog()
                    picker.Filter = "صور|*.jpg;*.jpeg;*.png"
                    picker.Multiselect = True
                    ' Return only leaves the lambda, so Act adds no status when the dialog is
                    ' cancelled.
                    If picker.ShowDialog(Me) <> DialogResult.OK Then Return
                    For Each fileName As String In picker.FileNames
                        ' Files are added one at a time. If Add throws, the loop stops and Reload
                        ' is skipped, and Act reports the error.
                        service.Add(item, File.ReadAllBytes(fileName), Path.GetFileNameWithoutExtension(fileName))
                    Next
                    Reload()
                    ' The added count goes in front of the status that Reload just wrote.
                    StatusLabel.Text = "أضيفت " & picker.FileNames.Length.ToString() & " صورة. " & StatusLabel.Text
                End Using
            End Sub, "")
    End Sub

    Private Sub ChangeButton_Click(sender As Object, e As EventArgs) Handles UpButton.Click, DownButton.Click, VisibilityButton.Click, DeleteButton.Click
        ' Any sender other than Up, Down or Visibility maps to "delete".
        Dim action As String = If(sender Is UpButton, "up", If(sender Is DownButton, "down", If(sender Is VisibilityButton, "publish", "delete")))
        Act(Sub()
                Dim image As Guid = CurrentImage()
                ' Only delete asks for confirmation. Answering No returns before service.Change is
                ' called.
                If action = "delete" AndAlso XtraMessageBox.Show(Me, "حذف الصورة المحددة من الصنف؟", "حذف الصورة",
                         MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
                service.Change(item, image, action, "")
                Reload()
            End Sub, "")
    End Sub

    Private Sub CaptionButton_Click(sender As Object, e As EventArgs) Handles CaptionButton.Click
        Act(Sub()
                Dim row As DataRow = ImagesView.GetFocusedDataRow()
                If row Is Nothing Then Throw New InvalidOperationException("اختر صورة من القائمة أولًا.")
                ' Convert.ToString turns a DBNull AltText into an empty default.
                Dim caption As String = XtraInputBox.Show("الوصف البديل للصورة في المتجر", "وصف الصورة", Convert.ToString(row("AltText")))
                ' A Nothing result means the box was cancelled, so nothing is saved.
                If caption Is Nothing Then Return
                service.Change(item, CType(row("ImageID"), Guid), "alt", caption)
                Reload()
                ' The status is set after Reload, because Reload overwrites the status text.
                StatusLabel.Text = "حُفظ وصف الصورة."
            End Sub, "")
    End Sub

    Private Sub FrmStoreImages_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Escape closes the form only with no modifier keys and only when
        ' VelratoEscClose.ShouldClose allows it.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            Me.Close()
        End If
    End Sub
End Class
