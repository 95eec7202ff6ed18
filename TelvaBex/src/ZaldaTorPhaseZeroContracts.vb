' Plain data contracts for outbox status, device identity, downloaded attachments, client
' inventory and diagnostics, plus a stateless mapper that turns support values into codes and
' display labels. The mapper's code functions return enum member names. Its display functions
' convert any value to a string and look it up in SupportDisplayCatalog.
Imports ZaldaTor.Core

Public NotInheritable Class ZaldaTorOutboxAcknowledgment
    Public Property ClientRequestId As Guid
    Public Property LocalNumber As String
    Public Property PublicNumber As String
    Public Property AcknowledgedAtUtc As DateTime
End Class

Public NotInheritable Class ZaldaTorOutboxStatus
    Public Property PendingCount As Integer
    Public Property CorruptCount As Integer
    ''' <summary>
    ''' Initialised to an empty list so readers can enumerate Acknowledgments without a null check,
    ''' unless a caller assigns Nothing.
    ''' </summary>
    Public Property Acknowledgments As IList(Of ZaldaTorOutboxAcknowledgment) = New List(Of ZaldaTorOutboxAcknowledgment)()
End Class

Public NotInheritable Class ZaldaTorDeviceIdentity
    Public Property IsUnregistered As Boolean
    Public Property WindowsUser As String
    Public Property SilaUser As String
    Public Property CompanyName As String
    Public Property AppCode As String
    Public Property ActivationCode As String
    Public Property DeviceFingerprint As String
    Public Property DeviceName As String
    Public Property ClientVersion As String
End Class

Public NotInheritable Class ZaldaTorDownloadedAttachment
    Public Property AttachmentId As Long
    Public Property FileName As String
    Public Property MimeType As String
    Public Property ContentSha256 As Byte()
    Public Property Content As Byte()
End Class

Public NotInheritable Class ZaldaTorCodeMapper
    ''' <summary>
    ''' The private constructor prevents instances, so the class is used only through its shared
    ''' functions.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function PriorityCode(value As SupportPriority) As String
        ' Enum ToString returns the member name, for example SupportPriority.Normal becomes
        ' "Normal". A numeric value with no defined member comes back as its digits.
        Return value.ToString()
    End Function

    Public Shared Function EntryPointCode(value As SupportEntryPoint) As String
        Return value.ToString()
    End Function

    Public Shared Function PriorityArabic(value As Object) As String
        ' Convert.ToString turns Nothing into an empty string and any other value into its text
        ' before the catalog lookup, so both enum values and stored code strings are accepted.
        Return SupportDisplayCatalog.PriorityCode(Convert.ToString(value))
    End Function

    Public Shared Function StatusArabic(value As Object) As String
        Return SupportDisplayCatalog.StatusCode(Convert.ToString(value))
    End Function

    Public Shared Function AttachmentKindArabic(value As Object) As String
        Dim result = SupportDisplayCatalog.AttachmentKindCode(Convert.ToString(value))
        ' Ordinal comparison against the exact label "غير معروف" (unknown). Only that text is
        ' replaced with the generic "مرفق" (attachment), and every other catalog result passes
        ' through unchanged.
        If String.Equals(result, "غير معروف", StringComparison.Ordinal) Then
            Return "مرفق"
        End If

        Return result
    End Function
End Class

Public NotInheritable Class SilaClientDeviceInventory
    Public Property CpuModel As String
    ''' <summary>
    ''' Nullable, so each numeric measurement can be left unset instead of being reported as zero.
    ''' </summary>
    Public Property Cores As Integer?
    Public Property MemoryMb As Integer?
    Public Property DiskTotalGb As Integer?
    Public Property DiskFreeGb As Integer?
    Public Property OsVersion As String
    Public Property DotNetVersion As String
    Public Property ScreenDpi As Integer?
End Class

Public NotInheritable Class SilaClientDiagnosticsPayload
    ''' <summary>
    ''' No initialiser, so Reference stays Guid.Empty until a caller sets it.
    ''' </summary>
    Public Property Reference As Guid
    ''' <summary>
    ''' Captures the UTC time when the payload object is constructed, not when it is sent. Kind
    ''' defaults to "Error" unless it is overwritten.
    ''' </summary>
    Public Property OccurredUtc As DateTime = DateTime.UtcNow
    Public Property Kind As String = "Error"
    Public Property Stage As String
    Public Property ReasonCodes As String
    Public Property SqlNumber As Integer?
    Public Property ExceptionTypes As String
    Public Property Frames As String
    Public Property ScreenName As String
    Public Property DurationMs As Integer?
End Class
