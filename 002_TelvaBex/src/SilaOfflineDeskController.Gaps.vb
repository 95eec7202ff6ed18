Partial Public NotInheritable Class SilaOfflineDeskController

    ''' <summary>
    ''' A cash or card settlement needs a delivered amount above zero, and what stays in the drawer
    ''' may be zero but not negative (the rules the settlement payload is validated by).
    ''' </summary>
    Private Sub CheckSettlement(doc As SilaDeskDocument, check As SilaDeskCheck)
        If doc.Amount <= 0D Then check.Refusals.Add(DeliveredLine)
        If doc.Remaining < 0D Then check.Refusals.Add(RemainingLine)
    End Sub
End Class
