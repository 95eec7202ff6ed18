''' <summary>
''' Lists the archive revisions in a grid, with an extra row for the original file, and lets the
''' user compare two versions page by page or pick one to use or restore. Compare turns the chosen
''' revision IDs into file paths through the supplied function and counts their pages. It then
''' renders the current page into the before and after pictures. Navigation, layout switching, zoom
''' and scroll syncing all work on the paths, page counts and page index that the compare step
''' stores in fields. Choosing a version sets the public properties and closes the form with OK for
''' the caller to read.
''' </summary>
Public Class FrmArchiveVersions
    Public Property SelectedRevision As Guid
    Public Property RestoreSelected As Boolean
    ''' <summary>
    ''' Turns a revision ID into a file path that is then counted and rendered; it is also called
    ''' with Guid.Empty, the ID given to the original row.
    ''' </summary>
    Private ReadOnly resolve As Func(Of Guid, String)
    ''' <summary>
    ''' يبني نافذة تاريخ النسخ والمقارنة بين الصفحات.
    ''' </summary>
    Public Sub New(table As DataTable, materialize As Func(Of Guid, String))
        InitializeComponent()
        resolve = materialize : VersionsGrid.DataSource = table
        ' Adds a row with Guid.Empty and version 0 so the original can be compared or chosen like
        ' any revision; VersionDisplay labels version 0 as the original.
        Dim original = table.NewRow() : original("RevisionID") = Guid.Empty : original("Sequence") = 0 : original("VersionNumber") = 0 : original("FileName") = "الأصل" : original("Description") = "الملف الأصلي دون تعديل" : original("UserName") = "" : table.Rows.Add(original)
    End Sub
    ''' <summary>
    ''' يجهز بيانات المقارنة بين الإصدارات قبل العرض.
    ''' </summary>
    Private Sub CompareClicked(sender As Object, e As EventArgs) Handles CompareVersions.Click
        Try
            ' Negative row handles are filtered out before rows are read, and an empty selection
            ' returns without any message.
            Dim selected = VersionsView.GetSelectedRows().Where(Function(i) i >= 0).Select(Function(i) VersionsView.GetDataRow(i)).ToList() : If selected.Count = 0 Then Return
            If selected.Count > 2 Then Throw New InvalidOperationException("حدد إصدارين للمقارنة.")
            ' With two rows, selected(1) is the before side and selected(0) the after side; with
            ' one row, the before side is Guid.Empty, so the resolver is asked for the original.
            Dim beforeRevision = If(selected.Count = 2, CType(selected(1)("RevisionID"), Guid), Guid.Empty), afterRevision = CType(selected(0)("RevisionID"), Guid)
            ' The page index is reset and each side's page count is kept separately, so documents
            ' of different lengths can still be compared.
            leftPath = resolve(beforeRevision) : rightPath = resolve(afterRevision) : page = 0 : beforePages = FrmArchiveEditor.CountPages(leftPath) : afterPages = FrmArchiveEditor.CountPages(rightPath)
            BeforeCaption.Text = If(selected.Count = 2, "قبل: " & CStr(selected(1)("Description")) & " — " & CStr(selected(1)("UserName")), "قبل: الأصل")
            AfterCaption.Text = "بعد: " & CStr(selected(0)("Description")) & " — " & CStr(selected(0)("UserName"))
            RenderComparison()
        Catch ex As Exception
            ' Failures are reported here with the method name, including the exception thrown when
            ' more than two rows are selected.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmArchiveVersions.CompareClicked", Me, ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Sub
    ''' <summary>
    ''' يرسم الصفحة الحالية في لوحتي المقارنة.
    ''' </summary>
    Private Sub RenderComparison()
        ' Does nothing until CompareClicked has set the paths.
        If leftPath Is Nothing Then Return
        Dim leftImage As Bitmap = Nothing, rightImage As Bitmap = Nothing
        Try
            ' A side with fewer pages gets Nothing and shows empty; for example, with 3 before
            ' pages and 5 after pages, page index 4 leaves the left side blank.
            If page < beforePages Then leftImage = FrmArchiveEditor.RenderPage(leftPath, page)
            If page < afterPages Then rightImage = FrmArchiveEditor.RenderPage(rightPath, page)
        Catch
            ' If the right page fails to render, the left bitmap is disposed before the exception
            ' goes back to the caller's handler.
            If leftImage IsNot Nothing Then leftImage.Dispose()
            Throw
        End Try
        ' Old bitmaps are disposed only after both new pages rendered, so a failed render leaves
        ' the previous page on screen.
        If BeforeImage.Image IsNot Nothing Then BeforeImage.Image.Dispose()
        If AfterImage.Image IsNot Nothing Then AfterImage.Image.Dispose()
        BeforeImage.Image = leftImage : AfterImage.Image = rightImage
        ' The counter uses the longer document; at index 0 with 3 and 5 pages it reads 1 / 5.
        ComparisonPage.Text = "صفحة " & (page + 1).ToString() & " / " & Math.Max(beforePages, afterPages).ToString()
        ComparePrevious.Enabled = page > 0 : CompareNext.Enabled = page + 1 < Math.Max(beforePages, afterPages)
    End Sub
    Private leftPath As String, rightPath As String, page As Integer, beforePages As Integer, afterPages As Integer, compareMode As Integer, syncingScroll As Boolean
    ''' <summary>
    ''' ينقل بين الصفحات ويبدل تخطيط المقارنة ويضبط التكبير.
    ''' </summary>
    Private Sub NavigateComparison(sender As Object, e As EventArgs) Handles ComparePrevious.Click, CompareNext.Click, CompareZoomIn.Click, CompareZoomOut.Click, CompareToggle.Click
        If sender Is CompareToggle Then
            ' Mode cycles 0, 1, 2. Both panels are expanded first so that at most one is
            ' collapsed: mode 1 hides Panel2 and mode 2 hides Panel1.
            compareMode = (compareMode + 1) Mod 3 : ComparisonSplit.Panel1Collapsed = False : ComparisonSplit.Panel2Collapsed = False
            If compareMode = 1 Then ComparisonSplit.Panel2Collapsed = True
            If compareMode = 2 Then ComparisonSplit.Panel1Collapsed = True
            CompareToggle.Text = If(compareMode = 0, "قبل / بعد", If(compareMode = 1, "عرض بعد", "جنبًا إلى جنب"))
        ElseIf sender Is ComparePrevious OrElse sender Is CompareNext Then
            ' Clamps the index to the longer document. With 5 pages at index 4, Next stays at 4;
            ' with no pages at all it stays at 0.
            page = Math.Max(0, Math.Min(Math.Max(beforePages, afterPages) - 1, page + If(sender Is CompareNext, 1, -1)))
            Try : RenderComparison() : Catch ex As Exception : FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmArchiveVersions.NavigateComparison", Me, ex.Message, MessageBoxIcon.Error, "") : End Try
        Else
            ' Clip mode is set before the zoom change; zooming in multiplies by 1.25 and zooming
            ' out by 0.8.
            Dim factor = If(sender Is CompareZoomIn, 1.25, 0.8) : BeforeImage.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Clip : AfterImage.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Clip
            ' The zoom is clamped to 10–400, so 320 zoomed in gives 400 rather than 500. The right
            ' picture copies the left value, so both stay equal.
            BeforeImage.Properties.ZoomPercent = Math.Max(10, Math.Min(400, BeforeImage.Properties.ZoomPercent * factor)) : AfterImage.Properties.ZoomPercent = BeforeImage.Properties.ZoomPercent
        End If
    End Sub
    ''' <summary>
    ''' يزامن التمرير والتكبير بين صورتي المقارنة.
    ''' </summary>
    Private Sub SyncComparison(sender As Object, e As MouseEventArgs) Handles BeforeImage.MouseMove, BeforeImage.MouseWheel, AfterImage.MouseMove, AfterImage.MouseWheel
        ' The flag stops the target's own scroll events from syncing back while values are copied;
        ' without a window handle, BeginInvoke cannot be used.
        If syncingScroll OrElse Not IsHandleCreated Then Return
        Dim source As DevExpress.XtraEditors.PictureEdit = CType(sender, DevExpress.XtraEditors.PictureEdit), target As DevExpress.XtraEditors.PictureEdit = If(source Is BeforeImage, AfterImage, BeforeImage)
        ' The copy is deferred to the message queue so it reads the source's positions after the
        ' mouse event has been handled.
        BeginInvoke(DirectCast(Sub()
                                   If IsDisposed Then Return
                                   syncingScroll = True : Try : target.HorizontalScrollPosition = source.HorizontalScrollPosition : target.VerticalScrollPosition = source.VerticalScrollPosition : target.Properties.ZoomPercent = source.Properties.ZoomPercent : Finally : syncingScroll = False : End Try
                               End Sub, Action))
    End Sub
    ''' <summary>
    ''' يحدد الإصدار المختار ويغلق النافذة.
    ''' </summary>
    Private Sub ChooseVersion(sender As Object, e As EventArgs) Handles UseVersion.Click, RestoreVersion.Click
        Dim row = VersionsView.GetFocusedDataRow()
        If row Is Nothing Then Return
        ' RestoreSelected is true only for the Restore button; choosing the original row yields
        ' Guid.Empty.
        SelectedRevision = CType(row("RevisionID"), Guid) : RestoreSelected = sender Is RestoreVersion : DialogResult = DialogResult.OK : Close()
    End Sub
    ''' <summary>
    ''' ينظف الصور ويحرر الموارد عند غلق النافذة.
    ''' </summary>
    Private Sub ClosedVersions(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Releases the last rendered bitmaps, which RenderComparison created and this form owns.
        If BeforeImage.Image IsNot Nothing Then BeforeImage.Image.Dispose()
        If AfterImage.Image IsNot Nothing Then AfterImage.Image.Dispose()
    End Sub
    ''' <summary>
    ''' يحسن طريقة عرض معلومات الإصدار والوقت في الشبكة.
    ''' </summary>
    Private Sub VersionDisplay(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) Handles VersionsView.CustomColumnDisplayText
        ' Stored times are marked as UTC and shown in local time.
        If e.Column.FieldName = "CreatedAt" AndAlso TypeOf e.Value Is Date Then e.DisplayText = DateTime.SpecifyKind(CDate(e.Value), DateTimeKind.Utc).ToLocalTime().ToString("yyyy/MM/dd HH:mm")
        ' Null and DBNull values are skipped before conversion; a zero version is labeled as the
        ' original, to match the added row.
        If e.Column.FieldName = "VersionNumber" AndAlso e.Value IsNot Nothing AndAlso Not Convert.IsDBNull(e.Value) AndAlso Convert.ToInt64(e.Value) = 0 Then e.DisplayText = "الأصل"
    End Sub
End Class
