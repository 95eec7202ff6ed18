''' <summary>
''' Holds one output outcome as plain settable properties: a text payload, a single PDF result or a
''' list of them, or failure text.
''' </summary>
Public Class SilaOutputProjectionResult
    Public Property OutputMode As String = ""
    Public Property ProjectionModel As String = ""

    Public Property TextPayload As String = ""
    Public Property PdfResult As TelvaBex.SilaPdfExportResult = Nothing
    Public Property PdfResults As List(Of TelvaBex.SilaPdfExportResult) = New List(Of SilaPdfExportResult)

    Public Property FailureMessage As String = ""
    Public Property FailureReason As String = ""
End Class
