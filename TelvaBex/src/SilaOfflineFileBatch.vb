' Plain data holders for an offline file batch: the export outcome, the import limits and options,
' and the per-entry and overall import outcomes, with no behavior of their own.
Imports System.Collections.Generic
Imports System.Threading

Public NotInheritable Class SilaOfflineFileExportResult
    ''' <summary>
    ''' Status starts as "ok", so an export reads as successful unless something sets it otherwise.
    ''' </summary>
    Public Property Status As String = "ok"
    Public Property FilePath As String = String.Empty
    Public Property Count As Integer
    Public Property FirstSeq As Long
    Public Property LastSeq As Long
    Public Property Bytes As Long
    Public Property Truncated As Boolean
    Public Property NextSeq As Long
    Public Property Message As String = String.Empty
End Class

Public NotInheritable Class SilaOfflineFileImportOptions
    ''' <summary>
    ''' 512 × 1024 × 1024 = 536,870,912 bytes, computed as Long because of the L suffixes.
    ''' </summary>
    Public Property MaxFileBytes As Long = 512L * 1024L * 1024L
    Public Property MaxEntries As Integer = 50000
    ''' <summary>
    ''' 4 × 1024 × 1024 = 4,194,304 bytes, computed as Integer.
    ''' </summary>
    Public Property MaxEntryBytes As Integer = 4 * 1024 * 1024
    Public Property ProcessAfter As Boolean = True
    Public Property Token As CancellationToken
End Class

Public NotInheritable Class SilaOfflineFileEntryResult
    Public Property Seq As Long
    Public Property RequestId As String = String.Empty
    Public Property Kind As String = String.Empty
    ''' <summary>
    ''' Each entry starts as "failed" until its status is set otherwise.
    ''' </summary>
    Public Property Status As String = "failed"
    Public Property Code As String = String.Empty
End Class

Public NotInheritable Class SilaOfflineFileImportResult
    Public Property Status As String = "ok"
    Public Property Code As String = String.Empty
    Public Property DeviceCode As String = String.Empty
    Public Property FileName As String = String.Empty
    Public Property EntryCount As Integer
    Public Property Accepted As Integer
    Public Property AlreadyReceived As Integer
    Public Property Failed As Integer
    Public Property Skipped As Integer
    Public Property ProcessStatus As String = String.Empty
    Public Property Processed As Integer
    ''' <summary>
    ''' The list is created with the object and cannot be replaced, only filled.
    ''' </summary>
    Public ReadOnly Property Entries As New List(Of SilaOfflineFileEntryResult)
End Class
