''' <summary>
''' Keeps one activation code and suggested business name in shared state for thirty minutes after
''' SetPending. TryPeek reads the entry without consuming it, and TryTake reads it and then clears
''' it. An expired or blank entry is cleared on the next peek. UtcNowProvider supplies the clock
''' used both for setting and for expiry.
''' </summary>
Friend NotInheritable Class VelratoPendingActivationCode
    Private Sub New()
    End Sub

    Private Const LifetimeMinutes As Integer = 30
    Private Shared _code As String
    Private Shared _businessName As String
    Private Shared _setAtUtc As Date
    Private Shared _hasPending As Boolean

    ''' <summary>
    ''' A replaceable clock; both SetPending and IsLive read it, so swapping it shifts the expiry.
    ''' </summary>
    Friend Shared UtcNowProvider As Func(Of Date) = Function() Date.UtcNow

    Friend Shared Sub SetPending(activationCode As String, suggestedBusinessName As String)
        _code = If(activationCode, String.Empty)
        _businessName = If(suggestedBusinessName, String.Empty)
        _setAtUtc = UtcNowProvider()
        ' A whitespace-only code is stored but never counts as pending.
        _hasPending = _code.Trim().Length > 0
    End Sub

    Friend Shared Function TryPeek(ByRef activationCode As String, ByRef suggestedBusinessName As String) As Boolean
        activationCode = Nothing
        suggestedBusinessName = Nothing
        If Not IsLive() Then
            Clear()
            Return False
        End If

        activationCode = _code
        suggestedBusinessName = _businessName
        Return True
    End Function

    Friend Shared Function TryTake(ByRef activationCode As String, ByRef suggestedBusinessName As String) As Boolean
        If Not TryPeek(activationCode, suggestedBusinessName) Then Return False

        Clear()
        Return True
    End Function

    Friend Shared Function PeekSuggestedBusinessName() As String
        Dim code As String = Nothing
        Dim businessName As String = Nothing
        If Not TryPeek(code, businessName) Then Return String.Empty

        Return If(businessName, String.Empty)
    End Function

    Friend Shared Sub Clear()
        _code = Nothing
        _businessName = Nothing
        _hasPending = False
    End Sub

    Private Shared Function IsLive() As Boolean
        If Not _hasPending OrElse String.IsNullOrWhiteSpace(_code) Then Return False
        ' The limit is inclusive: for an entry set at 10:00, a peek at 10:30 still succeeds and
        ' one at 10:30:01 clears the entry.
        Return UtcNowProvider().Subtract(_setAtUtc).TotalMinutes <= LifetimeMinutes
    End Function
End Class
