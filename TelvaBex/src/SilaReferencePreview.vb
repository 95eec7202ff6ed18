Imports DevExpress.XtraReports.UI

''' <summary>
''' The prepared, unshown report one reference operation produced.
''' </summary>
Public NotInheritable Class SilaReferencePreview
    ''' <summary>
    ''' Starts as Failed, so a preview whose operation never sets a status reads as failed.
    ''' </summary>
    Public Property Status As SilaReferencePreviewStatus = SilaReferencePreviewStatus.Failed
    Public Property Report As XtraReport
    Public Property FormType As Integer
    Public Property Title As String = String.Empty
    Public Property Reason As String = String.Empty
End Class
