''' <summary>
''' The outcome of an offline licence check, with a short reason code and
''' the Arabic message to show when work is refused.
''' </summary>
Public NotInheritable Class SilaOfflineLicenceDecision

    Private ReadOnly _outcome As SilaOfflineLicenceOutcome
    Private ReadOnly _reason As String
    Private ReadOnly _message As String
    Private ReadOnly _daysLeft As Integer

    ''' <summary>
    ''' Friend, so code outside this assembly builds decisions only through Allow and Refuse. Those
    ''' pass zero days on a refusal and never a negative count on an allow.
    ''' </summary>
    Friend Sub New(outcome As SilaOfflineLicenceOutcome, reason As String,
                   message As String, daysLeft As Integer)
        _outcome = outcome
        _reason = reason
        _message = message
        _daysLeft = daysLeft
    End Sub

    ''' <summary>Allowed or refused, and why.</summary>
    Public ReadOnly Property Outcome As SilaOfflineLicenceOutcome
        Get
            Return _outcome
        End Get
    End Property

    ''' <summary>A short stable code: grace, grant-device, clone, …</summary>
    Public ReadOnly Property Reason As String
        Get
            Return _reason
        End Get
    End Property

    ''' <summary>The Arabic line to show.</summary>
    Public ReadOnly Property Message As String
        Get
            Return _message
        End Get
    End Property

    ''' <summary>Days left before the offline grace runs out (0 when not at stake).</summary>
    Public ReadOnly Property DaysLeft As Integer
        Get
            Return _daysLeft
        End Get
    End Property

    ''' <summary>
    ''' True only for the Allowed outcome; every refusal reads False, whatever its reason.
    ''' </summary>
    Public ReadOnly Property Allowed As Boolean
        Get
            Return _outcome = SilaOfflineLicenceOutcome.Allowed
        End Get
    End Property

End Class
