' Checks that an archive entry's correct and reply rights follow its folder rights, where View
' with Edit allows correcting but not replying.
Imports TelvaBex

Public Class ArchiveEntryRightsTests
    <Fact>
    Public Sub NoteRightsFollowTheFolderRightsOfASavedEntryOnly()
        Dim saved As New SilaArchiveEntry With {.IDNumber = 7}
        Assert.False(saved.CanCorrect OrElse saved.CanReply)
        saved.Rights = SilaArchiveFolderRights.View Or SilaArchiveFolderRights.Edit
        Assert.True(saved.CanCorrect)
        Assert.False(saved.CanReply)
        ' Without an IDNumber, even all folder rights give neither right.
        Dim unsaved As New SilaArchiveEntry With {.Rights = SilaArchiveFolderRights.All}
        Assert.False(unsaved.CanCorrect OrElse unsaved.CanReply)
    End Sub
End Class
