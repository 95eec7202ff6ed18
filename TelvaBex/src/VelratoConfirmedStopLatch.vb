''' <summary>
''' Holds at most one pending decision and hands it to one handler at a time. Capture stores the
''' first decision offered, TryBeginHandling claims it and marks it in flight, and CompleteHandling
''' clears both. Each successful TryBeginHandling must be followed by CompleteHandling, or later
''' captures are dropped.
''' </summary>
Public NotInheritable Class VelratoConfirmedStopLatch(Of T)
    Private ReadOnly _gate As New Object
    Private _pending As T
    Private _inFlight As Boolean

    Public Sub Capture(decision As T)
        If decision Is Nothing Then Exit Sub
        SyncLock _gate
            ' The first decision wins; later ones are dropped until the pending one is completed
            ' or cancelled.
            If _inFlight OrElse _pending IsNot Nothing Then Exit Sub
            _pending = decision
        End SyncLock
    End Sub

    Public Function TryBeginHandling(stillAuthoritative As Func(Of T, Boolean)) As T
        SyncLock _gate
            If _inFlight OrElse _pending Is Nothing Then Return Nothing
            ' A decision the callback rejects is discarded, not kept for later.
            If stillAuthoritative IsNot Nothing AndAlso Not stillAuthoritative(_pending) Then
                _pending = Nothing
                Return Nothing
            End If

            Dim decision As T = _pending
            _inFlight = True
            Return decision
        End SyncLock
    End Function

    Public Sub CompleteHandling()
        SyncLock _gate
            _pending = Nothing
            _inFlight = False
        End SyncLock
    End Sub

    Public ReadOnly Property IsPendingOrInFlight As Boolean
        Get
            SyncLock _gate
                Return _pending IsNot Nothing OrElse _inFlight
            End SyncLock
        End Get
    End Property

    Public Function PendingDecision() As T
        SyncLock _gate
            Return _pending
        End SyncLock
    End Function

    Public Sub CancelIfNotInFlight()
        SyncLock _gate
            If Not _inFlight Then _pending = Nothing
        End SyncLock
    End Sub
End Class
