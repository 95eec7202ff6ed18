''' <summary>
''' Plain data holders that move between the host, registry and runner implementations and their
''' callers. Two are registry records for installed versions and named instances. The rest carry
''' outcomes of process runs, SQL queries, downloads, signature checks and MSI reads through flags
''' and text. String properties start as empty strings and Bytes starts as an empty array, so a
''' fresh object has no Nothing fields.
''' </summary>
Friend NotInheritable Class LocalDbRegistryRecord
    Public Property VersionKey As String = ""
    Public Property InstanceApiPath As String = ""
End Class

Friend NotInheritable Class SqlInstanceRecord
    Public Property Name As String = ""
    Public Property InstanceId As String = ""
End Class

Friend NotInheritable Class LocalEngineRunResult
    ''' <summary>
    ''' This keeps its default of 0 whenever the runner returns without seeing the process exit.
    ''' Read TimedOut, Cancelled, StartFailed and ConsentDeclined first.
    ''' </summary>
    Public Property ExitCode As Integer
    Public Property StdOut As String = ""
    Public Property StdErr As String = ""
    Public Property TimedOut As Boolean
    Public Property Cancelled As Boolean
    Public Property StartFailed As Boolean
    Public Property ConsentDeclined As Boolean
    ''' <summary>
    ''' On a start failure the runner stores the exception's type name here, not its message text.
    ''' </summary>
    Public Property Message As String = ""
End Class

Friend NotInheritable Class LocalEngineSqlResult
    Public Property Connected As Boolean
    Public Property Value As String = ""
    Public Property ErrorNumber As Integer
    Public Property TimedOut As Boolean
    Public Property Message As String = ""
End Class

Friend NotInheritable Class LocalEngineDownloadResult
    Public Property Status As LocalEngineDownloadStatus
    Public Property Bytes As Byte() = New Byte() {}
    Public Property HttpStatus As Integer
    Public Property Message As String = ""
End Class

Friend NotInheritable Class LocalEngineSignatureResult
    Public Property TrustValid As Boolean
    Public Property SignerSubject As String = ""
    Public Property SignerIsMicrosoft As Boolean
    Public Property RootIsMicrosoft As Boolean
    Public Property RevocationChecked As Boolean
    Public Property Reason As String = ""
End Class

Friend NotInheritable Class LocalEngineMsiInfo
    Public Property Readable As Boolean
    Public Property ProductName As String = ""
    Public Property ProductVersion As String = ""
    Public Property Manufacturer As String = ""
End Class
