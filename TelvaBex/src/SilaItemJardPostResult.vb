''' <summary>
''' Holds posting output: identifiers, document number, calculation details and an optional warning
''' message.
''' </summary>
Public Class SilaItemJardPostResult
    Public Property FatoraID As Long
    Public Property DocumentNo As String
    Public Property QaidID As Long
    Public Property Calculation As VelratoInventoryCountResult
    Public Property WarningMessage As String
End Class
