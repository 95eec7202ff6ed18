''' <summary>Size of the file thumbnails in the archive's folder view.</summary>
Friend NotInheritable Class SilaArchiveThumbnails

    ''' <summary>Thumbnails fit a square of this many pixels, the size of the folder and type icons.</summary>
    Friend Const ThumbnailSize As Integer = 96

    Private Sub New()
    End Sub

End Class
