''' <summary>
''' Holds an exported PDF's path, file name, caption and title, each defaulting to an empty string.
''' </summary>
Public Class SilaPdfExportResult
    Public Property DocumentPath As String = ""
    Public Property DocumentFileName As String = ""
    Public Property DocumentCaption As String = ""
    Public Property Title As String = ""
End Class
