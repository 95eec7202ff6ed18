''' <summary>
''' Bundles a pick result: an Outcome that starts as Unavailable, Links and Controls lists created
''' empty, and a Message.
''' </summary>
Public NotInheritable Class SilaPartyPickDecision
    Public Property Outcome As VelratoPartyPickOutcome = VelratoPartyPickOutcome.Unavailable
    Public ReadOnly Property Links As New List(Of SilaPartyLinkInfo)
    Public ReadOnly Property Controls As New List(Of SilaSubLedgerControl)
    Public Property Message As String = ""
End Class
