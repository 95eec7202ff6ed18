''' <summary>
''' Holds a report name, a document type number and Base64 content.
''' </summary>
Public NotInheritable Class SilaSnapLayout
    Public ReportName As String = String.Empty
    Public DocumentType As Integer
    Public Base64 As String = String.Empty
End Class
