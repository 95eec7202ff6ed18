Option Strict On

Imports System.Globalization

'==============================================================================
' SilaMailboxIdentity
' Derived mailbox identities for the Private File Channel. The desktop derives
' the mailbox_id from the company public key.
'==============================================================================
Public NotInheritable Class SilaMailboxIdentity

    Private Sub New()
    End Sub

    '----------------------------------------------------------------------
    ' mailbox_id = CompanyKeyId(company_public_key_xml) as hex characters.
    ' Both ends derive it identically.
    '----------------------------------------------------------------------
    Public Shared Function MailboxIdFor(companyPublicKeyXml As String) As String
        Return VelratoOfflineCrypto.ToHex(VelratoOfflineFileSync.CompanyKeyId(companyPublicKeyXml))
    End Function

    '----------------------------------------------------------------------
    ' Deterministic work item id for the same device slice. The same inputs
    ' give the same id. Shaped like a version 5 UUID so every Guid column
    ' accepts it.
    '----------------------------------------------------------------------
    Public Shared Function WorkItemId(deviceKey As Guid, firstSeq As Long, lastSeq As Long, sha256Hex As String) As Guid
        ' Every field is rendered culture-invariant and lower-cased, and a null hash counts as
        ' empty, so both ends build identical text. Changing any byte of this format changes
        ' every id.
        Dim canonical As String = "SILA-MAILBOX-ITEM-V1" & vbLf & deviceKey.ToString("D").ToLowerInvariant() & vbLf & firstSeq.ToString(CultureInfo.InvariantCulture) & vbLf & lastSeq.ToString(CultureInfo.InvariantCulture) & vbLf & (If(sha256Hex, String.Empty)).Trim.ToLowerInvariant()
        Dim digest As Byte() = VelratoOfflineCrypto.Sha256Bytes(System.Text.Encoding.UTF8.GetBytes(canonical))
        Dim bytes(15) As Byte
        ' Only the first 16 of the 32 digest bytes are kept.
        Buffer.BlockCopy(digest, 0, bytes, 0, 16)
        ' The Guid byte constructor reads bytes 6-7 little-endian, so byte 7's high nibble
        ' becomes the version digit in the third group. Setting it to 5 shows as "5xxx" there.
        bytes(7) = CByte((bytes(7) And &HF) Or &H50)
        ' The top two bits become 10, the RFC 4122 variant.
        bytes(8) = CByte((bytes(8) And &H3F) Or &H80)
        Return New Guid(bytes)
    End Function

    '----------------------------------------------------------------------
    ' The relay service address, a single configuration value. Empty when it
    ' cannot be read.
    '----------------------------------------------------------------------
    Public Shared Function ServiceUrl() As String
        ' Only the listed exception types map to empty; any other error propagates to the
        ' caller.
        Try
            Return (If(SilaCloudRuntime.ServiceUrl, String.Empty)).Trim
        Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is IO.IOException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is UriFormatException
            Return String.Empty
        End Try
    End Function

    '----------------------------------------------------------------------
    ' Return the owner session token used to reserve a mailbox. Any failure
    ' gives empty: the import simply waits.
    '----------------------------------------------------------------------
    Private Shared _rejectedOwnerToken As String

    Public Shared Function OwnerSessionAsync(token As Threading.CancellationToken) As Threading.Tasks.Task(Of String)
        ' Read at call time, so a rejection noted after this call reaches only later calls.
        Dim rejectedToken As String = _rejectedOwnerToken
        Return Threading.Tasks.Task.Run(Function() As String
                                            Try
                                                ' Cancellation yields empty rather than a cancelled
                                                ' task.
                                                If token.IsCancellationRequested Then Return String.Empty
                                                Return If(SilaWebShareRelay.OwnerSessionToken(rejectedToken, token), String.Empty)
                                            Catch ex As Exception
                                                Return String.Empty
                                            End Try
                                        End Function)
    End Function
    ''' <summary>
    ''' Only the most recent rejected token is kept.
    ''' </summary>
    Friend Shared Sub NoteOwnerTokenRejected(rejectedToken As String)
        _rejectedOwnerToken = rejectedToken
    End Sub

End Class
