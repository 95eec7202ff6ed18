''' <summary>
''' Decide turns the IDs that match an entered code exactly, plus an optional ID found by historical
''' number, into a decision: a status, the chosen ID when one wins, and every candidate considered.
''' IDs of zero or less and duplicates are dropped. A single code match wins unless a different
''' historical ID competes, which makes the result ambiguous. Several code matches are always
''' ambiguous. The historical ID is chosen only when no code matches.
''' </summary>
Public NotInheritable Class VelratoItemIdentifierResolutionDecision
    Public Property Status As SilaItemIdentifierResolutionStatus
    Public Property SelectedItemID As Long?
    Public Property CandidateItemIDs As New List(Of Long)()
End Class

''' <summary>
''' Resolves one entered item identifier, giving current item codes priority over historical numbers.
''' </summary>
Public NotInheritable Class VelratoItemIdentifierResolutionCore
    Private Sub New()
    End Sub

    Public Shared Function Decide(exactCodeItemIDs As IEnumerable(Of Long), historicalItemID As Long?) As VelratoItemIdentifierResolutionDecision
        Dim candidates As New List(Of Long)()
        Dim seen As New HashSet(Of Long)()
        If exactCodeItemIDs IsNot Nothing Then
            For Each itemID In exactCodeItemIDs
                ' seen keeps first-seen order while dropping repeats. Example: {7, 7, 0} becomes
                ' [7].
                If itemID > 0 AndAlso seen.Add(itemID) Then candidates.Add(itemID)
            Next
        End If

        If candidates.Count = 1 Then
            ' Example: with candidates [7] and historical 9, the result is Ambiguous with [7, 9]
            ' and no selected ID. A historical ID of 7, or none at all, gives CodeMatch 7.
            If historicalItemID.HasValue AndAlso historicalItemID.Value > 0 AndAlso historicalItemID.Value <> candidates(0) Then
                candidates.Add(historicalItemID.Value)
                Return New VelratoItemIdentifierResolutionDecision With {.Status = SilaItemIdentifierResolutionStatus.Ambiguous, .CandidateItemIDs = candidates}
            End If
            Return New VelratoItemIdentifierResolutionDecision With {.Status = SilaItemIdentifierResolutionStatus.CodeMatch, .SelectedItemID = candidates(0), .CandidateItemIDs = candidates}
        End If

        If candidates.Count > 1 Then
            ' seen.Add stops a historical ID that already appears among the code matches from
            ' being listed twice.
            If historicalItemID.HasValue AndAlso historicalItemID.Value > 0 AndAlso seen.Add(historicalItemID.Value) Then candidates.Add(historicalItemID.Value)
            Return New VelratoItemIdentifierResolutionDecision With {.Status = SilaItemIdentifierResolutionStatus.Ambiguous, .CandidateItemIDs = candidates}
        End If

        ' This is reached only when no positive code ID survived filtering.
        If historicalItemID.HasValue AndAlso historicalItemID.Value > 0 Then
            candidates.Add(historicalItemID.Value)
            Return New VelratoItemIdentifierResolutionDecision With {.Status = SilaItemIdentifierResolutionStatus.HistoricalNumberMatch, .SelectedItemID = historicalItemID, .CandidateItemIDs = candidates}
        End If

        ' The candidate list is empty here and SelectedItemID stays Nothing.
        Return New VelratoItemIdentifierResolutionDecision With {.Status = SilaItemIdentifierResolutionStatus.NoMatch, .CandidateItemIDs = candidates}
    End Function
End Class
