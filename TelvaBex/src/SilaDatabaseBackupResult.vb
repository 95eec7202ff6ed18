''' <summary>
''' Plain data holders: one reports a database backup's outcome, file path and server machine; the
''' other describes a server's backup location, default folder and locality.
''' </summary>
Public NotInheritable Class SilaDatabaseBackupResult
    Public Property Success As Boolean
    Public Property Message As String = ""
    ''' <summary>مسار ملف النسخة.</summary>
    Public Property Path As String = ""
    Public Property ServerMachine As String = ""
    Public Property IsServerPath As Boolean
End Class

''' <summary>موقع نسخ الخادم.</summary>
Public NotInheritable Class SilaDatabaseBackupLocation
    Public Property ServerMachine As String = ""
    Public Property DefaultFolder As String = ""
    Public Property IsLocal As Boolean
End Class
