Imports System.IO
Imports System.Drawing
Imports TelvaBex

Public Class ArchiveMediaTests
    <Fact>
    Public Sub DroppedFolderGivesOnlyNonEmptyFilesOfArchiveKinds()
        Dim root = Path.Combine(Path.GetTempPath(), "archive-media-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(root, "sub"))
        Try
            File.WriteAllText(Path.Combine(root, "scan.PDF"), "x")
            File.WriteAllText(Path.Combine(root, "sub", "note.docx"), "x")
            File.WriteAllText(Path.Combine(root, "empty.png"), "")
            File.WriteAllText(Path.Combine(root, "tool.exe"), "x")
            Dim names = VelratoArchiveMediaProcessor.FilesInFolder(root).Select(Function(p) Path.GetFileName(p)).OrderBy(Function(n) n).ToArray()
            Assert.Equal({"note.docx", "scan.PDF"}, names)
        Finally
            Directory.Delete(root, True)
        End Try
    End Sub

    <Fact>
    Public Sub ImageThumbnailFitsTheSquareKeepingProportions()
        Dim data As New MemoryStream()
        Using picture As New Bitmap(400, 200)
            picture.Save(data, Imaging.ImageFormat.Png)
        End Using
        data.Position = 0
        Using thumbnail = VelratoArchiveMediaProcessor.Thumbnail(data, ".PNG")
            Assert.Equal(New Size(96, 48), thumbnail.Size)
        End Using
        Assert.False(data.CanRead)
        Assert.Null(VelratoArchiveMediaProcessor.Thumbnail(New MemoryStream({1, 2}), ".docx"))
    End Sub
End Class
