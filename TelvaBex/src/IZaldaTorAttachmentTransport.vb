''' <summary>
''' Uploads one attachment for a ticket against an expected row version, returning bytes.
''' </summary>
Public Interface IZaldaTorAttachmentTransport
    Function UploadAttachment(ByVal ticketId As Long, ByVal attachment As ZaldaTorPendingAttachment, ByVal expectedRowVersion As Byte()) As Byte()
End Interface
