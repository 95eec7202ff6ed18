''' <summary>
''' Picks the session poll interval: 5 seconds by default, and 20 seconds only when slimming is on
''' and idle time, time since start and time since the last signal have all reached two minutes.
''' </summary>
Public NotInheritable Class VelratoDeskQuietPolicy
Public Const ActiveSessionPollMilliseconds As Integer = 5000
Public Const QuietSessionPollMilliseconds As Integer = 20000
Public Const ActiveWindowMilliseconds As Long = 120000
Private Sub New()
End Sub
Public Shared Function SessionPollInterval(slimmingOn As Boolean, idleMilliseconds As Long, millisecondsSinceStart As Long, millisecondsSinceSignal As Long) As Integer
    If Not slimmingOn Then Return ActiveSessionPollMilliseconds
    If idleMilliseconds < ActiveWindowMilliseconds OrElse millisecondsSinceStart < ActiveWindowMilliseconds OrElse millisecondsSinceSignal < ActiveWindowMilliseconds Then Return ActiveSessionPollMilliseconds
    Return QuietSessionPollMilliseconds
End Function
End Class
