' An immutable result from a license evaluation: whether use is allowed, why, and whether the
' caller should show an expiry warning or run an online check. All four values are set once in the
' constructor and are only read afterwards.
Option Strict On
Option Explicit On
Option Infer Off

Public NotInheritable Class LicenseRuntimeDecision
    Private ReadOnly _isAllowed As Boolean
    Private ReadOnly _reason As LicenseDecisionReason
    Private ReadOnly _showExpiryWarning As Boolean
    Private ReadOnly _requiresOnlineCheck As Boolean

    ''' <summary>
    ''' Any combination is stored as given; LicenseRuntimePolicy's Blocked helper always passes
    ''' False for the warning flag.
    ''' </summary>
    Public Sub New(ByVal isAllowed As Boolean, ByVal reason As LicenseDecisionReason,
                   ByVal showExpiryWarning As Boolean, ByVal requiresOnlineCheck As Boolean)
        _isAllowed = isAllowed
        _reason = reason
        _showExpiryWarning = showExpiryWarning
        _requiresOnlineCheck = requiresOnlineCheck
    End Sub

    Public ReadOnly Property IsAllowed() As Boolean
        Get
            Return _isAllowed
        End Get
    End Property

    Public ReadOnly Property Reason() As LicenseDecisionReason
        Get
            Return _reason
        End Get
    End Property

    Public ReadOnly Property ShowExpiryWarning() As Boolean
        Get
            Return _showExpiryWarning
        End Get
    End Property

    Public ReadOnly Property RequiresOnlineCheck() As Boolean
        Get
            Return _requiresOnlineCheck
        End Get
    End Property
End Class
