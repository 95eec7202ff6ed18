' Declares two plain property holders without logic: a public settings record with defaults and
' counters, and a Friend-only context of strings.
Option Strict On
Option Explicit On

Public NotInheritable Class VelratoWebShareRelaySettings
    Public Property Installed As Boolean
    Public Property Enabled As Boolean = True
    ''' <summary>
    ''' Days starts at 10 and MaxDays at 30; this class does not keep one within the other.
    ''' </summary>
    Public Property Days As Integer = 10
    Public Property MaxDays As Integer = 30
    Public Property Applicable As Boolean
    Public Property StateText As String = ""
    Public Property Published As Integer
    Public Property Pending As Integer
    Public Property Failed As Integer
End Class

Friend NotInheritable Class VelratoWebShareRelayContext
    ''' <summary>
    ''' Each string starts empty rather than Nothing.
    ''' </summary>
    Public Property ActivationCode As String = ""
    Public Property Fingerprint As String = ""
    Public Property LegacyFingerprint As String = ""
    Public Property DeviceName As String = ""
    Public Property ServiceUrl As String = ""
End Class
