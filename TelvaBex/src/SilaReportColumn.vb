''' <summary>
''' Describes one report column: key, caption, visibility (on by default), display format, value
''' expression and bucket.
''' </summary>
Public NotInheritable Class SilaReportColumn
    Public Property Key As String
    Public Property Caption As String
    Public Property Visible As Boolean = True
    Public Property Format As String
    Public Property Expression As VelratoReportExpression
    Public Property Bucket As String
End Class
