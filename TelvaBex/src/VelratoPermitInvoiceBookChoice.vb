''' <summary>
''' Holds a book choice as plain properties with no logic; Code and Problem start as empty strings,
''' Book starts as Nothing, and NotSetCode and UnavailableCode are fixed shared strings.
''' </summary>
Public NotInheritable Class VelratoPermitInvoiceBookChoice
    Public Const NotSetCode As String = "not_set"
    Public Const UnavailableCode As String = "unavailable"

    Public Property ConfiguredSheetID As Long
    Public Property Book As VelratoOrderTargetBook
    Public Property Code As String = String.Empty
    Public Property Problem As String = String.Empty
End Class
