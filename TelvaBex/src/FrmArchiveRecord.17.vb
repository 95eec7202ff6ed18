' Declares the form as a DevExpress XtraForm and builds a display row that copies an archive
' entry's fields once, normalizing its group and precomputing tile text.
Imports DevExpress.XtraEditors

Partial Public Class FrmArchiveRecord
    Inherits XtraForm

End Class

Friend NotInheritable Class SilaArchiveRecordRow
    Public ReadOnly Property Entry As SilaArchiveEntry
    Public ReadOnly Property FileName As String
    Public ReadOnly Property FileType As String
    Public ReadOnly Property FileGroup As String
    Public ReadOnly Property SavedAt As Date
    Public ReadOnly Property Status As String
    Public ReadOnly Property TileDescription As String

    Public Property Thumbnail As Image

    Public Sub New(ByVal entry As SilaArchiveEntry, ByVal thumbnail As Image)
        Me.Entry = entry
        FileName = entry.FileName
        FileType = entry.FileType
        FileGroup = VelratoArchiveGroups.Normalize(entry.FileGroup)
        SavedAt = entry.SavedAt
        Status = entry.Status
        Me.Thumbnail = thumbnail

        ' When IDNumber is zero, fixed placeholder text replaces the status.
        Dim statusText As String = If(entry.IDNumber = 0, "بانتظار الحفظ", entry.Status)
        ' A ".pdf" file gives "PDF • status", then the date unless SavedAt is Date.MinValue, then
        ' a line break and the group if it is non-empty.
        TileDescription = entry.FileType.TrimStart("."c).ToUpperInvariant() & " • " & statusText & If(entry.SavedAt = Date.MinValue, "", " • " & entry.SavedAt.ToString("yyyy/MM/dd")) & If(FileGroup.Length = 0, "", vbCrLf & FileGroup)
    End Sub
End Class
