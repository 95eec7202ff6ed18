' Models for an archive browser: folder items with a display caption, and per-page drawing edits
' that a recipe stores as XML text. Pen marks go into a page's edits, and the recipe keeps one
' edits object per page number. Serialize and Parse turn the recipe into XML and back.
Imports System.Drawing
Imports System.IO

Public NotInheritable Class SilaArchiveFolderItem
    Public Property Name As String
    Public Property Description As String
    Public Property Folder As String
    Public Property IsFolder As Boolean
    Public Property Entry As SilaArchiveEntry
    Public Property Thumbnail As Image
    Public Property Checked As Boolean
    Public Property SavedAt As DateTime
    Public ReadOnly Property Caption As String
        Get
            ' Folders show only their name. Files add the description on a second line and the
            ' entry's revision caption on a third, unless there is no entry or its caption equals
            ' the one fixed text compared here.
            Return Name & If(IsFolder, "", Environment.NewLine & Description & If(Entry Is Nothing OrElse Entry.RevisionCaption = "الأصل", "", Environment.NewLine & Entry.RevisionCaption))
        End Get
    End Property
End Class

Public Class SilaArchiveMark
    Public Property Kind As String = "Pen"
    Public Property Points As New List(Of PointF)
    Public Property Text As String = ""
    Public Property ColorArgb As Integer = Color.Red.ToArgb()
    Public Property Width As Single = 3
End Class

Public Class SilaArchivePageEdits
    Public Property Number As Integer
    Public Property Marks As New List(Of SilaArchiveMark)
    ''' <summary>
    ''' The default crop spans 0 to 1 on both axes. Together with Brightness 0 and Contrast 1, this
    ''' is the starting state of an unedited page.
    ''' </summary>
    Public Property Crop As New RectangleF(0, 0, 1, 1)
    Public Property Rotation As Integer
    Public Property Brightness As Single
    Public Property Contrast As Single = 1
End Class

Public Class SilaArchiveDrawingRecipe
    Public Property FormatVersion As Integer = 1
    Public Property Pages As New List(Of SilaArchivePageEdits)
    ''' <summary>
    ''' Returns the first edits with this number, or appends a new one, so even a read can grow
    ''' Pages. If parsed XML holds duplicate numbers, later duplicates are never returned.
    ''' </summary>
    Public Function Page(number As Integer) As SilaArchivePageEdits
        Dim result = Pages.FirstOrDefault(Function(x) x.Number = number)
        If result Is Nothing Then result = New SilaArchivePageEdits() With {.Number = number} : Pages.Add(result)
        Return result
    End Function
    Public Function Serialize() As String
        Using writer As New StringWriter() : Dim serializer As New Xml.Serialization.XmlSerializer(GetType(SilaArchiveDrawingRecipe)) : serializer.Serialize(writer, Me) : Return writer.ToString() : End Using
    End Function
    Public Shared Function Parse(value As String) As SilaArchiveDrawingRecipe
        ' Null, empty or whitespace input gives a fresh recipe at version 1 instead of failing.
        If String.IsNullOrWhiteSpace(value) Then Return New SilaArchiveDrawingRecipe()
        ' The reader forbids DTDs and resolves no external entities.
        Using reader As New StringReader(value), xml As Xml.XmlReader = System.Xml.XmlReader.Create(reader, New Xml.XmlReaderSettings() With {.DtdProcessing = System.Xml.DtdProcessing.Prohibit, .XmlResolver = Nothing})
            Dim result = CType(New Xml.Serialization.XmlSerializer(GetType(SilaArchiveDrawingRecipe)).Deserialize(xml), SilaArchiveDrawingRecipe)
            ' The version is checked only after the whole document has been deserialized. Any
            ' value other than 1 throws NotSupportedException, so callers must handle it before
            ' editing.
            If result.FormatVersion <> 1 Then Throw New NotSupportedException("صيغة تحرير أحدث؛ حدّث النظام قبل التحرير.")
            Return result
        End Using
    End Function
End Class
