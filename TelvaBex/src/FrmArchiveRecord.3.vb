' Draws one document icon per file extension, caches it, and releases the form's archive resources
' when the form closes. TypeIcon keys the cache by lowercased extension, so every row with that
' type shares the same Bitmap. Because of that sharing, DisposeRowThumbnails skips cached icons,
' and DisposeArchive frees the row thumbnails before the cached icons. A flag makes DisposeArchive
' run only once.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports DevExpress.XtraEditors

Partial Public Class FrmArchiveRecord
    Inherits DevExpress.XtraEditors.XtraForm

    Private Function TypeIcon(extension As String) As Image
        ' A null extension becomes an empty key, and ".PDF" and ".pdf" map to the same cache
        ' entry.
        Dim key = (If(extension, "")).ToLowerInvariant()
        Dim existing As Image = Nothing
        If typeIcons.TryGetValue(key, existing) Then Return existing

        Dim iconBitmap As New Bitmap(96, 96)
        Using canvas = Graphics.FromImage(iconBitmap)
            Using outline As New Pen(Color.SteelBlue, 3), fill As New SolidBrush(Color.White), textBrush As New SolidBrush(Color.SteelBlue)
                Using labelFont As New Font("Segoe UI", 13, FontStyle.Bold)
                    canvas.SmoothingMode = SmoothingMode.AntiAlias

                    ' These five points outline a page whose top-right corner is cut off; the
                    ' lines drawn below add the folded flap.
                    Dim foldedPage() As Point = {
                        New Point(22, 8), New Point(57, 8), New Point(75, 27),
                        New Point(75, 87), New Point(22, 87)
                    }
                    canvas.FillPolygon(fill, foldedPage)
                    canvas.DrawPolygon(outline, foldedPage)
                    canvas.DrawLines(outline, {New Point(57, 8), New Point(57, 27), New Point(75, 27)})

                    Dim label = key.TrimStart("."c).ToUpperInvariant()
                    ' For example, ".docx" gives "DOCX", while ".config" is cut to "CONFI" so it
                    ' fits the 88-pixel label box.
                    If label.Length > 5 Then label = label.Substring(0, 5)
                    Using textFormat As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
                        canvas.DrawString(label, labelFont, textBrush, New RectangleF(4, 36, 88, 34), textFormat)
                    End Using
                End Using
            End Using
        End Using

        ' The cache owns this bitmap, and DisposeArchive is the only code here that disposes it.
        typeIcons(key) = iconBitmap
        Return iconBitmap
    End Function

    Private Sub DisposeRowThumbnails()
        For Each row In gridRows
            ' Type icons are cached by file type and intentionally may be shared by many rows.
            ' Disposing a shared icon here would leave other rows with an invalid Image object.
            If row.Thumbnail IsNot Nothing AndAlso Not typeIcons.Values.Contains(row.Thumbnail) Then
                row.Thumbnail.Dispose()
            End If
        Next
    End Sub

    Private Sub DisposeArchive()
        ' Repeated calls return here, so event handlers and images are never released twice.
        If disposedArchive Then Return
        RemoveHandler VelratoDocumentClassificationRuntime.AccessInvalidated, AddressOf ClassificationAccessInvalidated
        disposedArchive = True
        previewVersion += 1
        Preview?.Clear()
        ' This has to run before the icon loop, because it checks thumbnails against typeIcons,
        ' which must still hold the icons.
        DisposeRowThumbnails()
        For Each cachedIcon In typeIcons.Values
            cachedIcon.Dispose()
        Next
        typeIcons.Clear()
        staging?.Dispose()
    End Sub

    Private Sub ShowError(ex As Exception)
        FrmVelratoErrorDetails.ShowFailureWithSeverity(
            "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex,
            "FrmArchiveRecord.ShowError", Me, ex.Message,
            MessageBoxIcon.Exclamation, "")
    End Sub

    <DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        ' Archive cleanup runs only on an explicit Dispose, while the base class is called either
        ' way.
        If disposing Then
            DisposeArchive()
            If components IsNot Nothing Then components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
