''' <summary>
''' Holds one job kind's schedule settings and its last and next run details as public fields.
''' </summary>
Public NotInheritable Class VelratoServiceJobKindRow
Public Kind As String = ""
Public Caption As String = ""
Public Enabled As Boolean
Public IntervalMinutes As Integer?
Public AllowedHourFrom As Integer?
Public AllowedHourTo As Integer?
Public LastRunUtc As Date?
Public LastResult As String = ""
Public NextRunUtc As Date?
End Class
