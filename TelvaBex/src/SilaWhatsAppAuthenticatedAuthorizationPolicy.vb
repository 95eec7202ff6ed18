' Grants queue and mutation rights only when the expected user number equals the current session's
' non-negative number and both the entitlement and permission checks pass. Every public check
' funnels into IsAuthorized, which calls the supplied delegates afresh each time.
Option Strict On
Option Explicit On

''' <summary>
''' Authorizes callers only when the supplied authenticated user matches the current session.
''' </summary>
Public NotInheritable Class SilaWhatsAppAuthenticatedAuthorizationPolicy
    Implements ISilaWhatsAppRuntimeAuthorizationPolicy

    Private ReadOnly _currentUserNumber As Func(Of Long)
    Private ReadOnly _hasEntitlement As Func(Of Boolean)
    Private ReadOnly _hasPermission As Func(Of Boolean)

    Public Sub New(currentUserNumber As Func(Of Long), hasEntitlement As Func(Of Boolean), hasPermission As Func(Of Boolean))
        If currentUserNumber Is Nothing Then Throw New ArgumentNullException(NameOf(currentUserNumber))
        If hasEntitlement Is Nothing Then Throw New ArgumentNullException(NameOf(hasEntitlement))
        If hasPermission Is Nothing Then Throw New ArgumentNullException(NameOf(hasPermission))
        _currentUserNumber = currentUserNumber
        _hasEntitlement = hasEntitlement
        _hasPermission = hasPermission
    End Sub

    ''' <summary>
    ''' sourceKind and sourceId do not affect the answer; only the user id is checked.
    ''' </summary>
    Public Function CanEnqueue(userId As Long?, sourceKind As String, sourceId As String) As Boolean Implements ISilaWhatsAppQueueAuthorizationPolicy.CanEnqueue
        Return IsAuthorized(userId)
    End Function

    Public Function CanProcessQueue(userId As Long?) As Boolean Implements ISilaWhatsAppRuntimeAuthorizationPolicy.CanProcessQueue
        Return IsAuthorized(userId)
    End Function

    Public Function CanMutate(expectedAuthenticatedUser As Long) As Boolean
        Return IsAuthorized(expectedAuthenticatedUser)
    End Function

    Public Function CanAdminMutate(expectedAuthenticatedUser As Long) As Boolean
        ' Passes only when both the expected and the current user number are 0 and the entitlement
        ' and permission checks succeed; for user 5 it is always False.
        Return expectedAuthenticatedUser = 0 AndAlso IsAuthorized(expectedAuthenticatedUser)
    End Function

    Private Function IsAuthorized(expectedAuthenticatedUser As Long?) As Boolean
        Dim current = _currentUserNumber.Invoke()
        ' A null expected id or a negative current number fails; AndAlso short-circuits, so the
        ' entitlement and permission delegates run only once the numbers match, for example
        ' expected 7 and current 7.
        Return current >= 0 AndAlso expectedAuthenticatedUser.HasValue AndAlso expectedAuthenticatedUser.Value = current AndAlso _hasEntitlement.Invoke() AndAlso _hasPermission.Invoke()
    End Function
End Class
