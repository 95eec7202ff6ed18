''' <summary>
''' Plain data holders with no behaviour of their own: one reminder occurrence with its source
''' identifiers, times, texts and flags, and a settings snapshot whose initial values hold until a
''' caller assigns others.
''' </summary>
Public NotInheritable Class VelratoReminderItem
    Public Property ReminderID As Long
    ''' <summary>
    ''' String members start empty rather than Nothing, so reading them needs no null check unless
    ''' Nothing is assigned later.
    ''' </summary>
    Public Property SourceKind As String = ""
    Public Property SheetID As Long
    Public Property SourceID As Long
    Public Property EventAt As Date
    Public Property FireAt As Date
    Public Property Title As String = ""
    Public Property AlertText As String = ""
    Public Property ActionType As String = ""
    Public Property ContextKey As String = ""
    Public Property SourceStamp As String = ""
    Public Property OccurrenceToken As String = ""
    Public Property ReadRecorded As Boolean
    Public Property Overdue As Boolean
End Class

Public NotInheritable Class VelratoReminderSettingsSnapshot
    Public Property SchemaReady As Boolean
    Public Property DefaultLeadMinutes As Integer = 30
    Public Property CalendarReminders As Boolean = True
    Public Property Sound As Boolean
    Public Property NotifyAllUsers As Boolean
End Class
