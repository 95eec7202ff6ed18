''' <summary>Filter for desktop review of web request history.</summary>
Public NotInheritable Class SilaWebSyncFilter
    Public State As String = ""
    Public UserNo As Long = -1
    Public Kind As String = ""
    Public Device As String = ""
    ''' <summary>
    ''' Either bound may be left null.
    ''' </summary>
    Public FromUtc As Date?
    Public ToUtc As Date?
    Public Search As String = ""
    Public MaxRows As Integer = 2000
End Class

''' <summary>Snapshot of web request data shipped to the desktop form.</summary>
Public NotInheritable Class SilaWebSyncSnapshot
    Public SchemaMessage As String = ""
    Public CanView As Boolean
    Public CanManage As Boolean
    Public Requests As DataTable
    Public Awaiting As DataTable
    Public Devices As DataTable
    Public Worker As DataTable
    Public Audit As DataTable
    Public Users As DataTable
    Public ElapsedMs As Long
    ''' <summary>
    ''' Local time taken when the object is constructed, while the filter bounds are UTC.
    ''' </summary>
    Public CapturedLocal As DateTime = Date.Now
End Class

''' <summary>Detail data: one request row, its processing audit row-set, and customer-facing labels/error.</summary>
Public NotInheritable Class SilaWebSyncRequestDetails
    Public Row As DataRow
    Public Audit As DataTable
    Public KindLabel As String = ""
    Public StateLabel As String = ""
    Public ErrorText As String = ""
    Public CanRetry As Boolean
    Public CanCancel As Boolean
    Public CanResubmit As Boolean
End Class
