''' <summary>Linked room invoice for one inpatient admission.</summary>
Public NotInheritable Class AdmissionRoomInvoiceLink
    Public Property FatoraID As Long
    Public Property DocumentType As Long
    ''' <summary>
    ''' Decimal, so fractional day counts can be stored.
    ''' </summary>
    Public Property Days As Decimal
    ''' <summary>True for legacy manual rows.</summary>
    Public Property IsLegacyManual As Boolean
End Class
