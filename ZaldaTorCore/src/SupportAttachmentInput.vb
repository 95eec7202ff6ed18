''' <summary>
''' One file offered as a ticket attachment, as SupportAttachmentPolicy.Validate checks it.
''' </summary>
Public NotInheritable Class SupportAttachmentInput
    Public Property FileName As String
    Public Property Content As Byte()
    Public Property Kind As SupportAttachmentKind
End Class
