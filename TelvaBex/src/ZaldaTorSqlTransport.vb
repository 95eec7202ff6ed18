' Runs one device's support work against a SQL Server database, entirely through stored
' procedures: creating and reading tickets, updating them, moving attachments and confirming
' verifications. Every public instance method runs its database call inside WithTokenRetry. That
' wrapper first gets a 32-byte access token from EnsureAccessToken, registering the device when no
' usable token is stored, then maps selected SqlException numbers, timeouts and I/O failures to
' this library's exception types. Updates send an 8-byte expected rowversion, and several return
' the new one for the caller's next update. Friend Shared factories build and validate commands
' without a connection, and separate Shared calls identify the device by app code, activation code
' and fingerprint rather than by token.
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports ZaldaTor.Core

''' <summary>
''' Holds mutable per-instance state (the two flags below) that EnsureAccessToken changes in the
''' middle of a call, so one instance should not be driven from several threads at once without
''' outside coordination.
''' </summary>
Public NotInheritable Class ZaldaTorSqlTransport
    Implements IZaldaTorTransport, IZaldaTorAttachmentTransport
    Private ReadOnly _connectionString As String
    Private ReadOnly _identity As ZaldaTorDeviceIdentity
    Private ReadOnly _tokenStore As ZaldaTorDeviceTokenStore
    ''' <summary>
    ''' Store used for the unregistered-device token. It is the main store when the identity is
    ''' already flagged unregistered, otherwise the optional fourth constructor argument. When it is
    ''' Nothing, the registration fallback in EnsureAccessToken is never taken.
    ''' </summary>
    Private ReadOnly _unregisteredTokenStore As ZaldaTorDeviceTokenStore
    ''' <summary>
    ''' Set only after client.usp_RegisterUnregisteredDevice has answered successfully once in this
    ''' instance. Until then, a stored unregistered token is sent to the server for checking instead
    ''' of being reused directly.
    ''' </summary>
    Private _unregisteredVerified As Boolean
    ''' <summary>
    ''' Starts as the identity's IsUnregistered flag and is switched on for the rest of the
    ''' instance's life when registration falls back. Once true, every later call goes straight to
    ''' the unregistered token path and invalid-token errors are no longer retried.
    ''' </summary>
    Private _usingUnregistered As Boolean
    Public ReadOnly Property IsUnregistered As Boolean
        Get
            Return _usingUnregistered
        End Get
    End Property

    Public Sub New(connectionString As String, identity As ZaldaTorDeviceIdentity, tokenStore As ZaldaTorDeviceTokenStore)
        Me.New(connectionString, identity, tokenStore, Nothing)
    End Sub

    ''' <summary>
    ''' The three-argument overload passes Nothing for unregisteredTokenStore, which disables the
    ''' fallback for registered identities. For an identity already flagged unregistered, the fourth
    ''' argument is ignored and tokenStore serves both roles.
    ''' </summary>
    Public Sub New(connectionString As String, identity As ZaldaTorDeviceIdentity, tokenStore As ZaldaTorDeviceTokenStore, unregisteredTokenStore As ZaldaTorDeviceTokenStore)
        If String.IsNullOrWhiteSpace(connectionString) Then Throw New ArgumentException("Support connection is required.", NameOf(connectionString))
        If identity Is Nothing Then Throw New ArgumentNullException(NameOf(identity))
        If tokenStore Is Nothing Then Throw New ArgumentNullException(NameOf(tokenStore))
        _connectionString = connectionString
        _identity = identity
        _tokenStore = tokenStore
        _unregisteredTokenStore = If(identity.IsUnregistered, tokenStore, unregisteredTokenStore)
        _usingUnregistered = identity.IsUnregistered
    End Sub

    ''' <summary>
    ''' The token argument is filled in by WithTokenRetry, so a rejected token leads to one
    ''' re-registration and a second CreateTicket attempt.
    ''' </summary>
    Public Function Submit(draft As ZaldaTorTicketDraft) As ZaldaTorSubmissionResult Implements IZaldaTorTransport.Submit
        If draft Is Nothing Then Throw New ArgumentNullException(NameOf(draft))

        Return WithTokenRetry(Of ZaldaTorSubmissionResult)(Function(token) CreateTicket(draft, token))
    End Function

    Public Function GetCustomerTickets() As DataTable
        ' Loads every row of every column returned by client.usp_GetCustomerTickets into a table
        ' named "Tickets". The connection is opened only after the token parameter is in place,
        ' and the Using block disposes the connection once the table is filled.
        Return WithTokenRetry(Of DataTable)(Function(token)
                                                Using connection As New SqlConnection(_connectionString),
                                                      command = StoredProcedure(connection, "client.usp_GetCustomerTickets")
                                                    AddToken(command, token)
                                                    Dim table As New DataTable("Tickets")
                                                    connection.Open()
                                                    table.Load(command.ExecuteReader())
                                                    Return table
                                                End Using
                                            End Function)
    End Function

    Public Function GetTicketDetails(ticketId As Long) As DataSet
        ' SqlDataAdapter.Fill opens and closes the connection itself, so no explicit Open is
        ' needed. Each result set the procedure returns becomes its own table in the DataSet, in
        ' the order returned.
        Return WithTokenRetry(Of DataSet)(Function(token)
                                              Using connection As New SqlConnection(_connectionString),
                                                    command = StoredProcedure(connection, "client.usp_GetTicketDetails"),
                                                    adapter As New SqlDataAdapter(command)
                                                  AddToken(command, token)
                                                  command.Parameters.Add("@TicketId", SqlDbType.BigInt).Value = ticketId
                                                  Dim result As New DataSet()
                                                  adapter.Fill(result)
                                                  Return result
                                              End Using
                                          End Function)
    End Function

    ''' <summary>
    ''' Returns the ticket's new rowversion, which the caller must use as expectedRowVersion on its
    ''' next update. An empty result raises InvalidOperationException, which WithTokenRetry passes
    ''' through unchanged.
    ''' </summary>
    Public Function UpdateTicketRemoteAccess(ticketId As Long, rustDeskId As String, expectedRowVersion() As Byte) As Byte()
        Return WithTokenRetry(Of Byte())(Function(token)
                                             Using connection As New SqlConnection(_connectionString),
                                                   command = CreateUpdateTicketRemoteAccessCommand(token, ticketId, rustDeskId, expectedRowVersion)
                                                 ' The factory builds the command with no connection,
                                                 ' so it can be validated on its own; the connection
                                                 ' is attached here before opening.
                                                 command.Connection = connection
                                                 connection.Open()
                                                 Using reader = command.ExecuteReader(System.Data.CommandBehavior.SingleRow)
                                                     If Not reader.Read() Then Throw New InvalidOperationException("Remote access synchronization did not return a rowversion.")
                                                     Return CType(reader("RowVersion"), Byte())
                                                 End Using
                                             End Using
                                         End Function)
    End Function

    ''' <summary>
    ''' All checks run before a command exists, so bad input throws ArgumentException without
    ''' touching the database. Input "123 456 789" loses its spaces to become "123456789" (nine
    ''' digits) and passes, while "12 3" becomes "123" (three digits) and fails the four-to-thirty
    ''' digit rule.
    ''' </summary>
    Friend Shared Function CreateUpdateTicketRemoteAccessCommand(token() As Byte, ticketId As Long, rustDeskId As String, expectedRowVersion() As Byte) As SqlCommand
        If token Is Nothing OrElse token.Length <> 32 Then Throw New ArgumentException("A 32-byte support token is required.", NameOf(token))
        If ticketId <= 0 Then Throw New ArgumentOutOfRangeException(NameOf(ticketId))
        If expectedRowVersion Is Nothing OrElse expectedRowVersion.Length <> 8 Then Throw New ArgumentException("An 8-byte rowversion is required.", NameOf(expectedRowVersion))
        Dim normalizedRustDeskId = Regex.Replace(If(rustDeskId, String.Empty), "\s+", String.Empty)
        If Not Regex.IsMatch(normalizedRustDeskId, "^\d{4,30}$") Then Throw New ArgumentException("A numeric RustDesk ID is required.", NameOf(rustDeskId))
        Dim command As New SqlCommand("client.usp_UpdateTicketRemoteAccess") With {.CommandType = CommandType.StoredProcedure, .CommandTimeout = 12}
        AddToken(command, token)
        command.Parameters.Add("@TicketId", SqlDbType.BigInt).Value = ticketId
        command.Parameters.Add("@RustDeskId", SqlDbType.NVarChar, 100).Value = normalizedRustDeskId
        ' The caller's rowversion array is cloned, so later changes to that array do not alter the
        ' value the command sends.
        command.Parameters.Add("@ExpectedRowVersion", SqlDbType.Timestamp).Value = CType(expectedRowVersion.Clone(), Byte())
        Return command
    End Function

    ''' <summary>
    ''' actorName is checked before any token or connection work and is sent trimmed. The other
    ''' strings and the rowversion go to the procedure as given, with no cloning or length check
    ''' here.
    ''' </summary>
    Public Sub AddSharedEvent(ticketId As Long, eventType As String, sharedText As String, actorName As String, expectedRowVersion() As Byte)
        If String.IsNullOrWhiteSpace(actorName) Then Throw New ArgumentException("Actor name is required.", NameOf(actorName))
        WithTokenRetry(Of Boolean)(Function(token)
                                       Using connection As New SqlConnection(_connectionString),
                                             command = StoredProcedure(connection, "client.usp_AddSharedEvent")
                                           AddToken(command, token)
                                           command.Parameters.Add("@TicketId", SqlDbType.BigInt).Value = ticketId
                                           command.Parameters.Add("@EventType", SqlDbType.NVarChar, 50).Value = eventType
                                           ' A size of -1 maps the parameter to NVARCHAR(MAX), so
                                           ' the shared text has no client-side length limit.
                                           command.Parameters.Add("@SharedText", SqlDbType.NVarChar, -1).Value = sharedText
                                           command.Parameters.Add("@ActorName", SqlDbType.NVarChar, 200).Value = actorName.Trim()
                                           command.Parameters.Add("@ExpectedRowVersion", SqlDbType.Timestamp).Value = expectedRowVersion
                                           connection.Open()
                                           command.ExecuteNonQuery()
                                       End Using
                                       Return True
                                   End Function)
    End Sub

    ''' <summary>
    ''' A null responseNote is sent as an empty string, not as NULL. response and responseName are
    ''' passed as given, untrimmed.
    ''' </summary>
    Public Sub RespondToCommercialAction(ticketId As Long, commercialActionId As Long, response As String, responseName As String, responseNote As String, expectedRowVersion() As Byte)
        WithTokenRetry(Of Boolean)(Function(token)
                                       Using connection As New SqlConnection(_connectionString),
                                             command = StoredProcedure(connection, "client.usp_RespondToCommercialAction")
                                           AddToken(command, token)
                                           command.Parameters.Add("@TicketId", SqlDbType.BigInt).Value = ticketId
                                           command.Parameters.Add("@CommercialActionId", SqlDbType.BigInt).Value = commercialActionId
                                           command.Parameters.Add("@Response", SqlDbType.NVarChar, 20).Value = response
                                           command.Parameters.Add("@ResponseName", SqlDbType.NVarChar, 200).Value = responseName
                                           command.Parameters.Add("@ResponseNote", SqlDbType.NVarChar, 1000).Value = If(responseNote, String.Empty)
                                           command.Parameters.Add("@ExpectedRowVersion", SqlDbType.Timestamp).Value = expectedRowVersion
                                           connection.Open()
                                           command.ExecuteNonQuery()
                                       End Using
                                       Return True
                                   End Function)
    End Sub

    ''' <summary>
    ''' A null sharedText is sent as an empty string. As in the other update procedures, a
    ''' rowversion mismatch reported as SQL error 51001 surfaces as ZaldaTorConcurrencyException.
    ''' </summary>
    Public Sub RespondToResolution(ticketId As Long, response As String, responseName As String, sharedText As String, expectedRowVersion() As Byte)
        WithTokenRetry(Of Boolean)(Function(token)
                                       Using connection As New SqlConnection(_connectionString),
                                             command = StoredProcedure(connection, "client.usp_RespondToResolution")
                                           AddToken(command, token)
                                           command.Parameters.Add("@TicketId", SqlDbType.BigInt).Value = ticketId
                                           command.Parameters.Add("@Response", SqlDbType.NVarChar, 20).Value = response
                                           command.Parameters.Add("@ResponseName", SqlDbType.NVarChar, 200).Value = responseName
                                           command.Parameters.Add("@SharedText", SqlDbType.NVarChar, -1).Value = If(sharedText, String.Empty)
                                           command.Parameters.Add("@ExpectedRowVersion", SqlDbType.Timestamp).Value = expectedRowVersion
                                           connection.Open()
                                           command.ExecuteNonQuery()
                                       End Using
                                       Return True
                                   End Function)
    End Sub

    Friend Shared Function CreateConfirmSupportVerificationCommand(token() As Byte, requestId As Guid, acknowledgmentId As Guid, targetVersion As String, targetModuleVersionId As Guid, targetModuleSha256() As Byte, accepted As Boolean) As SqlCommand
        If token Is Nothing OrElse token.Length <> 32 Then Throw New ArgumentException("A 32-byte support token is required.", NameOf(token))
        If requestId = Guid.Empty Then Throw New ArgumentException("A verification request id is required.", NameOf(requestId))
        If acknowledgmentId = Guid.Empty Then Throw New ArgumentException("An acknowledgment id is required.", NameOf(acknowledgmentId))
        If targetModuleVersionId = Guid.Empty Then Throw New ArgumentException("A module version id is required.", NameOf(targetModuleVersionId))
        If Not Regex.IsMatch(If(targetVersion, String.Empty), "\A[0-9.]{1,30}\z") Then Throw New ArgumentException("A numeric file version is required.", NameOf(targetVersion))
        If targetModuleSha256 Is Nothing OrElse targetModuleSha256.Length <> 32 Then Throw New ArgumentException("A 32-byte module hash is required.", NameOf(targetModuleSha256))

        Dim command As New SqlCommand("client.usp_ConfirmSupportVerification") With {.CommandType = CommandType.StoredProcedure, .CommandTimeout = 12}
        AddToken(command, token)
        command.Parameters.Add("@RequestId", SqlDbType.UniqueIdentifier).Value = requestId
        command.Parameters.Add("@AcknowledgmentId", SqlDbType.UniqueIdentifier).Value = acknowledgmentId
        command.Parameters.Add("@TargetVersion", SqlDbType.VarChar, 30).Value = targetVersion
        command.Parameters.Add("@TargetModuleVersionId", SqlDbType.UniqueIdentifier).Value = targetModuleVersionId
        ' The hash array is cloned so the parameter keeps the bytes as they were when the command
        ' was built.
        command.Parameters.Add("@TargetModuleSha256", SqlDbType.Binary, 32).Value = CType(targetModuleSha256.Clone(), Byte())
        command.Parameters.Add("@Accepted", SqlDbType.Bit).Value = accepted
        Return command
    End Function

    ''' <summary>
    ''' Does nothing unless a verification context exists for the ticket at the current UTC time and
    ''' the loaded module identity can be read. Complete is called only after the confirmation
    ''' command has run without error. Every exception in the block is discarded, including argument
    ''' errors from the command factory, so callers never see a failure.
    ''' </summary>
    Public Sub ConfirmSupportVerificationBestEffort(ticketId As Long, accepted As Boolean)
        Try
            Dim context = ZaldaTorVerificationContext.FindLatest(ticketId, DateTime.UtcNow)
            If context Is Nothing Then Return
            Dim targetVersion As String = Nothing
            Dim moduleVersionId As Guid
            Dim moduleHash() As Byte = Nothing
            If Not VelratoNamedSupportDiagnostic.TryGetLoadedIdentity(targetVersion, moduleVersionId, moduleHash) Then Return
            WithTokenRetry(Of Boolean)(Function(token)
                                           Using connection As New SqlConnection(_connectionString),
                                                 command = CreateConfirmSupportVerificationCommand(token, context.RequestId, context.AcknowledgmentId, targetVersion, moduleVersionId, moduleHash, accepted)
                                               command.Connection = connection
                                               connection.Open()
                                               command.ExecuteNonQuery()
                                           End Using
                                           Return True
                                       End Function)
            ZaldaTorVerificationContext.Complete(context)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as GetCustomerTickets, filtered by ticketId, with the table named
    ''' "Attachments".
    ''' </summary>
    Public Function GetTicketAttachments(ticketId As Long) As DataTable
        Return WithTokenRetry(Of DataTable)(Function(token)
                                                Using connection As New SqlConnection(_connectionString),
                                                      command = StoredProcedure(connection, "client.usp_GetTicketAttachments")
                                                    AddToken(command, token)
                                                    command.Parameters.Add("@TicketId", SqlDbType.BigInt).Value = ticketId
                                                    Dim table As New DataTable("Attachments")
                                                    connection.Open()
                                                    table.Load(command.ExecuteReader())
                                                    Return table
                                                End Using
                                            End Function)
    End Function

    ''' <summary>
    ''' Convenience wrapper that packs the loose arguments into a ZaldaTorPendingAttachment. It
    ''' discards the ticket rowversion that UploadAttachment returns.
    ''' </summary>
    Public Sub AddAttachment(ticketId As Long, uploadRequestId As Guid, fileName As String, content() As Byte, kind As SupportAttachmentKind, expectedRowVersion() As Byte)
        UploadAttachment(ticketId, New ZaldaTorPendingAttachment With {.UploadRequestId = uploadRequestId, .FileName = fileName, .Content = content, .Kind = kind}, expectedRowVersion)
    End Sub

    ''' <summary>
    ''' Validation and hashing happen inside CreateClientAttachmentCommand, so an invalid file
    ''' throws InvalidDataException before a connection is opened. The returned value comes from the
    ''' TicketRowVersion column, not RowVersion.
    ''' </summary>
    Public Function UploadAttachment(ticketId As Long, attachment As ZaldaTorPendingAttachment, expectedRowVersion() As Byte) As Byte() Implements IZaldaTorAttachmentTransport.UploadAttachment
        If attachment Is Nothing Then Throw New ArgumentNullException(NameOf(attachment))
        Return WithTokenRetry(Of Byte())(Function(token)
                                             Using connection As New SqlConnection(_connectionString),
                                           command = CreateClientAttachmentCommand(token,
                                                                                    ticketId,
                                                                                    attachment.UploadRequestId,
                                                                                    attachment.FileName,
                                                                                    attachment.Content,
                                                                                    attachment.Kind,
                                                                                    expectedRowVersion)
                                                 command.Connection = connection
                                                 connection.Open()
                                                 Using reader = command.ExecuteReader(CommandBehavior.SingleRow)
                                                     If Not reader.Read() Then Throw New InvalidOperationException("Attachment upload did not return a result.")
                                                     Return CType(reader("TicketRowVersion"), Byte())
                                                 End Using
                                             End Using
                                         End Function)
    End Function

    ''' <summary>
    ''' Reads one row and rebuilds the attachment from the named columns, then hands it to
    ''' VerifyDownloadedAttachment. Any mismatch there throws InvalidDataException rather than
    ''' returning unverified content. A missing row throws InvalidOperationException.
    ''' </summary>
    Public Function DownloadAttachment(ticketId As Long, attachmentId As Long) As ZaldaTorDownloadedAttachment
        Return WithTokenRetry(Of ZaldaTorDownloadedAttachment)(Function(token)
                                                                      Using connection As New SqlConnection(_connectionString),
                                                                            command = StoredProcedure(connection, "client.usp_DownloadAttachment")
                                                                          AddToken(command, token)
                                                                          command.Parameters.Add("@TicketId", SqlDbType.BigInt).Value = ticketId
                                                                          command.Parameters.Add("@AttachmentId", SqlDbType.BigInt).Value = attachmentId
                                                                          connection.Open()
                                                                          Using reader = command.ExecuteReader(CommandBehavior.SingleRow)
                                                                              If Not reader.Read() Then Throw New InvalidOperationException("Attachment was not found.")
                                                                              Dim result As New ZaldaTorDownloadedAttachment() With {.AttachmentId = Convert.ToInt64(reader("AttachmentId")), .FileName = Convert.ToString(reader("FileName")), .MimeType = Convert.ToString(reader("MimeType")), .ContentSha256 = CType(reader("ContentSha256"), Byte()), .Content = CType(reader("Content"), Byte())}
                                                                              Dim kind As SupportAttachmentKind
                                                                              ' TryParse is case-sensitive here and also accepts
                                                                              ' numeric strings, so IsDefined is also needed. A
                                                                              ' stored value of "99" parses to an undefined member
                                                                              ' and is rejected, while a correctly cased member
                                                                              ' name passes. Kinds are written by name in
                                                                              ' CreateClientAttachmentCommand, which is what this
                                                                              ' parse expects.
                                                                              If Not [Enum].TryParse(Convert.ToString(reader("Kind")), False, kind) OrElse Not [Enum].IsDefined(GetType(SupportAttachmentKind), kind) Then Throw New InvalidDataException("Attachment kind is invalid.")
                                                                              Return VerifyDownloadedAttachment(result, kind)
                                                                          End Using
                                                                      End Using
                                                                  End Function)
    End Function

    ''' <summary>
    ''' Checks run in this order: required data and a 32-byte stored hash; the sanitized name's
    ''' extension must map to the stored MIME type (case-insensitive); the SHA-256 of the content
    ''' must equal the stored hash; the attachment policy must accept the content. Only then is
    ''' FileName replaced by the sanitized name. The same object is modified and returned.
    ''' </summary>
    Friend Shared Function VerifyDownloadedAttachment(downloaded As ZaldaTorDownloadedAttachment, kind As SupportAttachmentKind) As ZaldaTorDownloadedAttachment
        If downloaded Is Nothing OrElse downloaded.Content Is Nothing OrElse downloaded.ContentSha256 Is Nothing OrElse downloaded.ContentSha256.Length <> 32 Then Throw New InvalidDataException("Attachment verification data is missing.")
        Dim safeFileName = SupportAttachmentPolicy.SanitizeDownloadFileName(downloaded.FileName)
        ' MimeTypeFor throws InvalidDataException for an extension outside its list, so a
        ' disallowed name fails here before the hash is computed.
        If Not String.Equals(downloaded.MimeType, MimeTypeFor(safeFileName), StringComparison.OrdinalIgnoreCase) Then Throw New InvalidDataException("Attachment MIME does not match its file name.")
        Using sha As SHA256 = SHA256.Create()
            Dim hash = sha.ComputeHash(downloaded.Content)
            ' Both arrays are 32 bytes long (SHA-256 output, and the length checked above), so
            ' indexing the stored hash by the computed hash's index stays in range.
            For i = 0 To hash.Length - 1
                If hash(i) <> downloaded.ContentSha256(i) Then Throw New InvalidDataException("Attachment hash does not match.")
            Next
        End Using
        If Not SupportAttachmentPolicy.Validate(New SupportAttachmentInput() With {.FileName = safeFileName, .Content = downloaded.Content, .Kind = kind}, 0, 0L).IsValid Then Throw New InvalidDataException("Attachment content failed validation.")
        downloaded.FileName = safeFileName
        Return downloaded
    End Function

    ''' <summary>
    ''' The file name is sanitized and the content normalized before validation, and the hash is
    ''' computed over the normalized bytes. The stored hash therefore matches the content the server
    ''' receives, which is what VerifyDownloadedAttachment later checks on download.
    ''' </summary>
    Friend Shared Function CreateClientAttachmentCommand(token() As Byte, ticketId As Long, uploadRequestId As Guid, fileName As String, content() As Byte, kind As SupportAttachmentKind, expectedRowVersion() As Byte) As SqlCommand
        If token Is Nothing OrElse token.Length <> 32 Then Throw New ArgumentException("A 32-byte support token is required.", NameOf(token))
        If expectedRowVersion Is Nothing OrElse expectedRowVersion.Length <> 8 Then Throw New ArgumentException("An 8-byte rowversion is required.", NameOf(expectedRowVersion))
        Dim safeFileName = SupportAttachmentPolicy.SanitizeDownloadFileName(fileName)
        Dim normalizedContent = SupportAttachmentPolicy.NormalizeContentForUpload(safeFileName, content)
        ' Uses the same policy call as VerifyDownloadedAttachment, so content accepted on upload
        ' meets the same check applied on download.
        Dim validation = SupportAttachmentPolicy.Validate(New SupportAttachmentInput() With {.FileName = safeFileName, .Content = normalizedContent, .Kind = kind}, 0, 0L)
        If Not validation.IsValid Then Throw New InvalidDataException(validation.ErrorMessage)
        Dim command As New SqlCommand("client.usp_AddAttachment") With {.CommandType = CommandType.StoredProcedure, .CommandTimeout = 30}
        AddToken(command, token)
        command.Parameters.Add("@TicketId", SqlDbType.BigInt).Value = ticketId
        command.Parameters.Add("@UploadRequestId", SqlDbType.UniqueIdentifier).Value = uploadRequestId
        command.Parameters.Add("@FileName", SqlDbType.NVarChar, 255).Value = safeFileName
        command.Parameters.Add("@MimeType", SqlDbType.NVarChar, 150).Value = MimeTypeFor(safeFileName)
        command.Parameters.Add("@Content", SqlDbType.VarBinary, -1).Value = normalizedContent
        Using sha As SHA256 = SHA256.Create()
            command.Parameters.Add("@ContentSha256", SqlDbType.VarBinary, 32).Value = sha.ComputeHash(normalizedContent)
        End Using
        ' The enum is sent by member name, the form that DownloadAttachment parses back.
        command.Parameters.Add("@Kind", SqlDbType.NVarChar, 30).Value = kind.ToString()
        ' Every attachment sent through this command is given the fixed visibility
        ' "SharedWithClient".
        command.Parameters.Add("@Visibility", SqlDbType.NVarChar, 20).Value = "SharedWithClient"
        command.Parameters.Add("@ExpectedRowVersion", SqlDbType.Timestamp).Value = CType(expectedRowVersion.Clone(), Byte())
        Return command
    End Function

    ''' <summary>
    ''' Uses no access token: the device is identified by app code, activation code and fingerprint,
    ''' and errors are not translated or retried as they are in WithTokenRetry. Optional text fields
    ''' pass through DbText and optional numbers through DbNullableInt, so blanks and missing values
    ''' reach the procedure as NULL. Returns the procedure's ResultCode as text.
    ''' </summary>
    Friend Shared Function ReportDiagnostic(connectionString As String, identity As ZaldaTorDeviceIdentity, payload As SilaClientDiagnosticsPayload) As String
        If identity Is Nothing Then Throw New ArgumentNullException(NameOf(identity))
        If payload Is Nothing Then Throw New ArgumentNullException(NameOf(payload))
        Using connection As New SqlConnection(connectionString)
            ' This command is not in a Using block of its own; the Using on the connection closes
            ' that connection when the method ends.
            Dim command As New SqlCommand("cw.usp_ReportDiagnostic", connection) With {.CommandType = CommandType.StoredProcedure, .CommandTimeout = 12}
            command.Parameters.Add("@AppCode", SqlDbType.NVarChar, 50).Value = identity.AppCode
            command.Parameters.Add("@ActivationCode", SqlDbType.NVarChar, 75).Value = identity.ActivationCode
            command.Parameters.Add("@DeviceFingerprint", SqlDbType.NVarChar, 200).Value = identity.DeviceFingerprint
            command.Parameters.Add("@Reference", SqlDbType.UniqueIdentifier).Value = payload.Reference
            command.Parameters.Add("@OccurredUtc", SqlDbType.DateTime2).Value = payload.OccurredUtc
            command.Parameters.Add("@Kind", SqlDbType.VarChar, 16).Value = payload.Kind
            command.Parameters.Add("@ClientVersion", SqlDbType.NVarChar, 50).Value = DbText(identity.ClientVersion)
            command.Parameters.Add("@Stage", SqlDbType.NVarChar, 64).Value = DbText(payload.Stage)
            command.Parameters.Add("@ReasonCodes", SqlDbType.NVarChar, 400).Value = DbText(payload.ReasonCodes)
            command.Parameters.Add("@SqlNumber", SqlDbType.Int).Value = DbNullableInt(payload.SqlNumber)
            command.Parameters.Add("@ExceptionTypes", SqlDbType.NVarChar, 400).Value = DbText(payload.ExceptionTypes)
            command.Parameters.Add("@Frames", SqlDbType.NVarChar, 2000).Value = DbText(payload.Frames)
            command.Parameters.Add("@ScreenName", SqlDbType.NVarChar, 120).Value = DbText(payload.ScreenName)
            command.Parameters.Add("@DurationMs", SqlDbType.Int).Value = DbNullableInt(payload.DurationMs)
            connection.Open()
            Using reader = command.ExecuteReader(CommandBehavior.SingleRow)
                If Not reader.Read() Then Throw New InvalidOperationException("The diagnostics endpoint did not return a result.")
                Return Convert.ToString(reader("ResultCode"))
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns a result code in every case without throwing for a missing row: "NO_ROW" when the
    ''' procedure returns no row, and only ResultCode when the code is anything other than "OK"
    ''' (case-insensitive). The offer fields are filled only for "OK".
    ''' </summary>
    Friend Shared Function GetClientUpdate(connectionString As String, identity As ZaldaTorDeviceIdentity, brand As String) As SilaClientUpdateOffer
        If identity Is Nothing Then Throw New ArgumentNullException(NameOf(identity))
        Using connection As New SqlConnection(connectionString)
            Dim command As New SqlCommand("cw.usp_GetClientUpdate", connection) With {.CommandType = CommandType.StoredProcedure, .CommandTimeout = 12}
            command.Parameters.Add("@AppCode", SqlDbType.NVarChar, 50).Value = identity.AppCode
            command.Parameters.Add("@ActivationCode", SqlDbType.NVarChar, 75).Value = identity.ActivationCode
            command.Parameters.Add("@DeviceFingerprint", SqlDbType.NVarChar, 200).Value = identity.DeviceFingerprint
            command.Parameters.Add("@ClientVersion", SqlDbType.NVarChar, 50).Value = DbText(identity.ClientVersion)
            command.Parameters.Add("@Brand", SqlDbType.NVarChar, 30).Value = DbText(brand)
            connection.Open()
            Using reader = command.ExecuteReader(CommandBehavior.SingleRow)
                If Not reader.Read() Then Return New SilaClientUpdateOffer With {.ResultCode = "NO_ROW"}
                Dim offer = New SilaClientUpdateOffer With {.ResultCode = Convert.ToString(reader("ResultCode"))}
                If Not String.Equals(offer.ResultCode, "OK", StringComparison.OrdinalIgnoreCase) Then Return offer
                ' The column readers tolerate absent or NULL columns, giving an empty string, 0 or
                ' False instead of throwing, so a procedure that leaves out optional columns still
                ' yields an offer.
                offer.Version = ReaderText(reader, "Version")
                offer.ManifestUrl = ReaderText(reader, "ManifestUrl")
                offer.WebServerManifestUrl = ReaderText(reader, "WebServerManifestUrl")
                offer.SetupUrl = ReaderText(reader, "SetupUrl")
                offer.SetupSha256 = ReaderText(reader, "SetupSha256")
                offer.SetupBytes = ReaderLong(reader, "SetupBytes")
                offer.FilesUrl = ReaderText(reader, "FilesUrl")
                offer.FilesSha256 = ReaderText(reader, "FilesSha256")
                offer.RequiresFullSetup = ReaderBoolean(reader, "RequiresFullSetup")
                offer.MinimumClientVersion = ReaderText(reader, "MinimumClientVersion")
                offer.NotesAr = ReaderText(reader, "NotesAr")
                offer.WhatsNewJson = ReaderText(reader, "WhatsNewJson")
                Return offer
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Thin forwarder that unpacks the identity's three identifying values for
    ''' ZaldaTorCommandChannel. Like the other Shared calls, it uses no access token.
    ''' </summary>
    Friend Shared Function PollSupportCommands(connectionString As String, identity As ZaldaTorDeviceIdentity, canElevate As Boolean, maxCommands As Integer) As ZaldaTorCommandPollResult
        If identity Is Nothing Then Throw New ArgumentNullException(NameOf(identity))
        Return ZaldaTorCommandChannel.PollSupportCommands(connectionString, identity.AppCode, identity.ActivationCode, identity.DeviceFingerprint, canElevate, maxCommands)
    End Function

    ''' <summary>
    ''' Same forwarding as PollSupportCommands, passing the command id, outcome and result payload
    ''' through unchanged.
    ''' </summary>
    Friend Shared Function CompleteSupportCommand(connectionString As String, identity As ZaldaTorDeviceIdentity, commandGuid As Guid, succeeded As Boolean, resultJson As String, resultAttachmentIds As String) As String
        If identity Is Nothing Then Throw New ArgumentNullException(NameOf(identity))
        Return ZaldaTorCommandChannel.CompleteSupportCommand(connectionString, identity.AppCode, identity.ActivationCode, identity.DeviceFingerprint, commandGuid, succeeded, resultJson, resultAttachmentIds)
    End Function

    ''' <summary>
    ''' Looks the column up by name, ignoring case, rather than by ordinal. A column that is absent
    ''' or NULL gives an empty string instead of an exception.
    ''' </summary>
    Private Shared Function ReaderText(reader As IDataRecord, columnName As String) As String
        For i = 0 To reader.FieldCount - 1
            If String.Equals(reader.GetName(i), columnName, StringComparison.OrdinalIgnoreCase) Then
                If reader.IsDBNull(i) Then Return String.Empty
                Return Convert.ToString(reader.GetValue(i))
            End If
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' Same lookup as ReaderText. An absent or NULL column gives 0, which makes "missing" and a
    ''' true zero look the same to the caller.
    ''' </summary>
    Private Shared Function ReaderLong(reader As IDataRecord, columnName As String) As Int64
        For i = 0 To reader.FieldCount - 1
            If String.Equals(reader.GetName(i), columnName, StringComparison.OrdinalIgnoreCase) Then
                If reader.IsDBNull(i) Then Return 0
                Return Convert.ToInt64(reader.GetValue(i))
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Follows the same token-free pattern as ReportDiagnostic. Each nullable numeric field becomes
    ''' NULL when it has no value, and text fields are trimmed or sent as NULL when blank.
    ''' </summary>
    Friend Shared Function ReportDeviceInventory(connectionString As String, identity As ZaldaTorDeviceIdentity, inventory As SilaClientDeviceInventory) As String
        If identity Is Nothing Then Throw New ArgumentNullException(NameOf(identity))
        If inventory Is Nothing Then Throw New ArgumentNullException(NameOf(inventory))
        Using connection As New SqlConnection(connectionString)
            Dim command As New SqlCommand("cw.usp_ReportDeviceInventory", connection) With {.CommandType = CommandType.StoredProcedure, .CommandTimeout = 12}
            command.Parameters.Add("@AppCode", SqlDbType.NVarChar, 50).Value = identity.AppCode
            command.Parameters.Add("@ActivationCode", SqlDbType.NVarChar, 75).Value = identity.ActivationCode
            command.Parameters.Add("@DeviceFingerprint", SqlDbType.NVarChar, 200).Value = identity.DeviceFingerprint
            command.Parameters.Add("@ClientVersion", SqlDbType.NVarChar, 50).Value = DbText(identity.ClientVersion)
            command.Parameters.Add("@CpuModel", SqlDbType.NVarChar, 120).Value = DbText(inventory.CpuModel)
            command.Parameters.Add("@Cores", SqlDbType.Int).Value = DbNullableInt(inventory.Cores)
            command.Parameters.Add("@MemoryMb", SqlDbType.Int).Value = DbNullableInt(inventory.MemoryMb)
            command.Parameters.Add("@DiskTotalGb", SqlDbType.Int).Value = DbNullableInt(inventory.DiskTotalGb)
            command.Parameters.Add("@DiskFreeGb", SqlDbType.Int).Value = DbNullableInt(inventory.DiskFreeGb)
            command.Parameters.Add("@OsVersion", SqlDbType.NVarChar, 80).Value = DbText(inventory.OsVersion)
            command.Parameters.Add("@DotNetVersion", SqlDbType.NVarChar, 40).Value = DbText(inventory.DotNetVersion)
            command.Parameters.Add("@ScreenDpi", SqlDbType.Int).Value = DbNullableInt(inventory.ScreenDpi)
            connection.Open()
            Using reader = command.ExecuteReader(CommandBehavior.SingleRow)
                If Not reader.Read() Then Throw New InvalidOperationException("The inventory endpoint did not return a result.")
                Return Convert.ToString(reader("ResultCode"))
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Boxes a present value and turns a missing one into DBNull.Value. Both branches are cast to
    ''' Object so If can return either.
    ''' </summary>
    Private Shared Function DbNullableInt(value As Integer?) As Object
        Return If(value.HasValue, CType(value.Value, Object), DBNull.Value)
    End Function

    ''' <summary>
    ''' Maps the extension, ignoring case, to a fixed MIME type, so "Scan.JPG" gives "image/jpeg". A
    ''' name with no extension gives an empty string and falls to Case Else. The same list decides
    ''' MIME on upload and checks it on download.
    ''' </summary>
    Private Shared Function MimeTypeFor(fileName As String) As String
        Select Case Path.GetExtension(fileName).ToLowerInvariant()
            Case ".jpg", ".jpeg" : Return "image/jpeg"
            Case ".png" : Return "image/png"
            Case ".pdf" : Return "application/pdf"
            Case ".docx" : Return "application/vnd.openxmlformats-officedocument.wordprocessingml.document"
            Case ".xlsx" : Return "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet"
            Case ".txt" : Return "text/plain"
            Case ".wav" : Return "audio/wav"
            Case ".zip" : Return "application/zip"
            Case Else : Throw New InvalidDataException("Attachment extension is not allowed.")
        End Select
    End Function

    ''' <summary>
    ''' Runs the operation with a fresh token lookup on each pass. Catch clauses are tested in
    ''' order. The first invalid-token error of a registered device clears the registered store and
    ''' loops, so EnsureAccessToken registers again unless the store still yields a 32-byte token. A
    ''' second invalid-token error, or any exception not matched here, propagates unchanged. Because
    ''' EnsureAccessToken runs inside the Try, errors from registration itself are mapped the same
    ''' way.
    ''' </summary>
    Private Function WithTokenRetry(Of T)(operation As Func(Of Byte(), T)) As T
        Dim retried As Boolean
        Do
            Try
                Return operation(EnsureAccessToken())
            Catch ex As SqlException When IsInvalidToken(ex) AndAlso Not retried AndAlso Not _usingUnregistered
                retried = True
                _tokenStore.Clear()
            Catch ex As SqlException When ex.Number = 51001
                Throw New ZaldaTorConcurrencyException("تغيرت بيانات طلب الدعم بواسطة مستخدم آخر.", ex)
            Catch ex As SqlException When IsTransient(ex)
                Throw New ZaldaTorTransportUnavailableException("قاعدة الدعم غير متاحة مؤقتًا.", ex)
            Catch ex As TimeoutException
                Throw New ZaldaTorTransportUnavailableException("انتهت مهلة الاتصال بقاعدة الدعم.", ex)
            Catch ex As IOException
                Throw New ZaldaTorTransportUnavailableException("تعذر الوصول إلى قناة الدعم.", ex)
            End Try
        Loop
    End Function

    ''' <summary>
    ''' Both tests must hold: error number 51000 and a message containing "support token"
    ''' (case-insensitive). A 51000 error with any other text does not trigger the retry.
    ''' </summary>
    Private Shared Function IsInvalidToken(ex As SqlException) As Boolean
        Return ex IsNot Nothing AndAlso ex.Number = 51000 AndAlso ex.Message.IndexOf("support token", StringComparison.OrdinalIgnoreCase) >= 0
    End Function

    Private Shared Function IsTransient(ex As SqlException) As Boolean
        Return ex IsNot Nothing AndAlso ZaldaTorSqlTransientClassifier.IsTransientNumber(ex.Number)
    End Function

    ''' <summary>
    ''' A registered device reuses its stored token only when that token is exactly 32 bytes.
    ''' Otherwise it calls client.usp_RegisterDevice, accepts only a 32-byte AccessToken from an
    ''' "OK" result, and saves it before returning. An instance already in unregistered mode skips
    ''' all of this and goes to EnsureUnregisteredAccessToken.
    ''' </summary>
    Private Function EnsureAccessToken() As Byte()
        If _usingUnregistered Then Return EnsureUnregisteredAccessToken(_unregisteredTokenStore.Load())
        Dim token = _tokenStore.Load()
        If token IsNot Nothing AndAlso token.Length = 32 Then Return token
        Using connection As New SqlConnection(_connectionString),
              command = StoredProcedure(connection, "client.usp_RegisterDevice")
            command.Parameters.Add("@AppCode", SqlDbType.NVarChar, 50).Value = _identity.AppCode
            command.Parameters.Add("@ActivationCode", SqlDbType.NVarChar, 75).Value = _identity.ActivationCode
            command.Parameters.Add("@DeviceFingerprint", SqlDbType.NVarChar, 200).Value = _identity.DeviceFingerprint
            command.Parameters.Add("@DeviceName", SqlDbType.NVarChar, 200).Value = DbText(_identity.DeviceName)
            command.Parameters.Add("@ClientVersion", SqlDbType.NVarChar, 50).Value = DbText(_identity.ClientVersion)
            connection.Open()
            Using reader = command.ExecuteReader(CommandBehavior.SingleRow)
                If Not reader.Read() Then Throw New InvalidOperationException("لم تُرجع خدمة الدعم نتيجة تسجيل الجهاز.")
                Dim resultCode = Convert.ToString(reader("ResultCode"))
                If Not String.Equals(resultCode, "OK", StringComparison.OrdinalIgnoreCase) Then
                    ' Falling back to the unregistered path needs three things: an
                    ' unregistered store was supplied, the app code is exactly "TelvaBex"
                    ' (ordinal, case-sensitive), and the result is INVALID_KEY or
                    ' NOT_ACTIVATED. Any other non-OK code becomes a
                    ' ZaldaTorDomainException carrying that code.
                    If _unregisteredTokenStore IsNot Nothing AndAlso String.Equals(_identity.AppCode, "TelvaBex", StringComparison.Ordinal) _
                       AndAlso (String.Equals(resultCode, "INVALID_KEY", StringComparison.Ordinal) OrElse String.Equals(resultCode, "NOT_ACTIVATED", StringComparison.Ordinal)) Then
                        ' Closes the registration reader and connection before
                        ' EnsureUnregisteredAccessToken opens its own connection, rather than
                        ' keeping the first one open until the Using blocks end.
                        reader.Close()
                        connection.Close()
                        ' Switching here makes the fallback permanent for this instance: later
                        ' calls skip registration, IsUnregistered reports true, and WithTokenRetry
                        ' stops retrying invalid-token errors.
                        _usingUnregistered = True
                        Return EnsureUnregisteredAccessToken(_unregisteredTokenStore.Load())
                    End If
                    Throw New ZaldaTorDomainException(resultCode)
                End If
                ' DirectCast throws InvalidCastException when the column holds anything other than
                ' a byte array, including DBNull, so the length check below only sees real arrays.
                token = DirectCast(reader("AccessToken"), Byte())
                If token Is Nothing OrElse token.Length <> 32 Then Throw New InvalidOperationException("رمز جهاز الدعم غير صالح.")
                _tokenStore.Save(token)
                Return token
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Accepts only the "TelvaBex" app code. An identity flagged unregistered must carry no
    ''' activation code. An identity that reached here through the fallback may still hold the
    ''' rejected activation code, which is not sent by this procedure.
    ''' </summary>
    Private Function EnsureUnregisteredAccessToken(existing() As Byte) As Byte()
        ' The first call in each instance always reaches the server, even when a stored token
        ' exists; that token is sent as @PreviousAccessToken. After one successful reply sets
        ' _unregisteredVerified, a stored 32-byte token is returned without a round trip.
        If Not String.Equals(_identity.AppCode, "TelvaBex", StringComparison.Ordinal) OrElse
           (_identity.IsUnregistered AndAlso Not String.IsNullOrWhiteSpace(_identity.ActivationCode)) _
           Then Throw New InvalidOperationException("هوية طلب الدعم غير المسجل غير صالحة.")
        If _unregisteredVerified AndAlso existing IsNot Nothing AndAlso existing.Length = 32 Then Return existing
        Using connection As New SqlConnection(_connectionString),
              command = StoredProcedure(connection, "client.usp_RegisterUnregisteredDevice")
            command.Parameters.Add("@AppCode", SqlDbType.NVarChar, 50).Value = _identity.AppCode
            command.Parameters.Add("@DeviceFingerprint", SqlDbType.NVarChar, 200).Value = _identity.DeviceFingerprint
            command.Parameters.Add("@DeviceName", SqlDbType.NVarChar, 200).Value = DbText(_identity.DeviceName)
            command.Parameters.Add("@ClientVersion", SqlDbType.NVarChar, 50).Value = DbText(_identity.ClientVersion)
            command.Parameters.Add("@WindowsUser", SqlDbType.NVarChar, 200).Value = DbText(_identity.WindowsUser)
            command.Parameters.Add("@SilaUser", SqlDbType.NVarChar, 200).Value = DbText(_identity.SilaUser)
            command.Parameters.Add("@CompanyName", SqlDbType.NVarChar, 250).Value = DbText(_identity.CompanyName)
            ' A stored value that is not exactly 32 bytes is sent as NULL rather than as a short
            ' or long array.
            command.Parameters.Add("@PreviousAccessToken", SqlDbType.VarBinary, 32).Value = If(existing IsNot Nothing AndAlso existing.Length = 32, CType(existing, Object), DBNull.Value)
            connection.Open()
            Using reader = command.ExecuteReader(CommandBehavior.SingleRow)
                ' A reply counts only when a row exists and its IsUnregistered column is true. An
                ' absent or NULL column reads as False and is rejected.
                If Not reader.Read() OrElse Not ReaderBoolean(reader, "IsUnregistered") Then Throw New InvalidOperationException("لم تُرجع خدمة الدعم هوية الجهاز غير المسجل.")
                ' TryCast gives Nothing for DBNull or a value of another type, so those cases
                ' reach the length check below instead of throwing a cast error.
                Dim token = TryCast(reader("AccessToken"), Byte())
                If token Is Nothing OrElse token.Length <> 32 Then Throw New InvalidOperationException("رمز جهاز الدعم غير صالح.")
                ' The returned token is saved only when no valid 32-byte token was stored before;
                ' a stored token is left as it is. The returned token is still used for the
                ' current call.
                If existing Is Nothing OrElse existing.Length <> 32 Then _unregisteredTokenStore.Save(token)
                _unregisteredVerified = True
                Return token
            End Using
        End Using
    End Function

    ''' <summary>
    ''' RequesterName, Subject and Description are trimmed directly and must not be null. The local
    ''' company key and name become empty strings when null, while the contact, department and
    ''' remote-access id go through DbText and become NULL when blank. Priority and entry point are
    ''' sent as codes from ZaldaTorCodeMapper.
    ''' </summary>
    Private Function CreateTicket(draft As ZaldaTorTicketDraft, token() As Byte) As ZaldaTorSubmissionResult
        Using connection As New SqlConnection(_connectionString),
              command = StoredProcedure(connection, "client.usp_CreateTicket")
            AddToken(command, token)
            command.Parameters.Add("@ClientRequestId", SqlDbType.UniqueIdentifier).Value = draft.ClientRequestId
            command.Parameters.Add("@LocalCompanyKey", SqlDbType.NVarChar, 100).Value = If(draft.LocalCompanyKey, String.Empty)
            command.Parameters.Add("@LocalCompanyName", SqlDbType.NVarChar, 250).Value = If(draft.LocalCompanyName, String.Empty)
            command.Parameters.Add("@RequesterName", SqlDbType.NVarChar, 200).Value = draft.RequesterName.Trim()
            command.Parameters.Add("@RequesterContact", SqlDbType.NVarChar, 200).Value = DbText(draft.RequesterContact)
            command.Parameters.Add("@Subject", SqlDbType.NVarChar, 250).Value = draft.Subject.Trim()
            command.Parameters.Add("@Description", SqlDbType.NVarChar, -1).Value = draft.Description.Trim()
            command.Parameters.Add("@Category", SqlDbType.NVarChar, 50).Value = draft.Category
            command.Parameters.Add("@Department", SqlDbType.NVarChar, 100).Value = DbText(draft.Department)
            command.Parameters.Add("@Priority", SqlDbType.NVarChar, 20).Value = ZaldaTorCodeMapper.PriorityCode(draft.Priority)
            command.Parameters.Add("@RustDeskId", SqlDbType.NVarChar, 100).Value = DbText(draft.RustDeskId)
            command.Parameters.Add("@EntryPoint", SqlDbType.NVarChar, 30).Value = ZaldaTorCodeMapper.EntryPointCode(draft.EntryPoint)
            connection.Open()
            Using reader = command.ExecuteReader(CommandBehavior.SingleRow)
                If Not reader.Read() Then Throw New InvalidOperationException("لم تُرجع خدمة الدعم رقم التذكرة.")
                ' Results from this path always have IsOfficial set to True. IsExistingOpenTicket
                ' reads as False when the column is missing or NULL.
                Return New ZaldaTorSubmissionResult() With {.IsOfficial = True, .IsExistingOpenTicket = ReaderBoolean(reader, "IsExistingOpenTicket"), .TicketId = Convert.ToInt64(reader("TicketId")), .PublicNumber = Convert.ToString(reader("PublicNumber")), .RowVersion = DirectCast(reader("RowVersion"), Byte())}
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Every command built here gets a 12-second timeout. The attachment upload command, built
    ''' separately, allows 30 seconds.
    ''' </summary>
    Private Shared Function StoredProcedure(connection As SqlConnection, name As String) As SqlCommand
        Return New SqlCommand(name, connection) With {.CommandType = CommandType.StoredProcedure, .CommandTimeout = 12}
    End Function

    Private Shared Sub AddToken(command As SqlCommand, token() As Byte)
        ' The token goes in as VarBinary(32), the length that EnsureAccessToken and the command
        ' factories require.
        command.Parameters.Add("@AccessToken", SqlDbType.VarBinary, 32).Value = token
    End Sub

    ''' <summary>
    ''' Blank or whitespace-only text becomes DBNull.Value, and anything else is trimmed, so "  abc
    ''' " is sent as "abc" and "   " as NULL.
    ''' </summary>
    Private Shared Function DbText(value As String) As Object
        Return If(Not String.IsNullOrWhiteSpace(value), CType(value.Trim(), Object), DBNull.Value)
    End Function

    ''' <summary>
    ''' Matches the column name ignoring case. An absent column or a NULL value gives False, so
    ''' callers cannot tell those cases from a stored false.
    ''' </summary>
    Private Shared Function ReaderBoolean(reader As IDataRecord, columnName As String) As Boolean
        For i = 0 To reader.FieldCount - 1
            If String.Equals(reader.GetName(i), columnName, StringComparison.OrdinalIgnoreCase) Then Return Not reader.IsDBNull(i) AndAlso Convert.ToBoolean(reader.GetValue(i))
        Next
        Return False
    End Function
End Class
