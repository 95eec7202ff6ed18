' Lets the customer download or preview a ticket attachment after checking its SHA-256 hash, and
' answer the selected ticket by sending a message, approving or rejecting a commercial action, or
' accepting or disputing a resolution. Every handler reads the selected ticket id, row version,
' requester name and response text before any await. The answer buttons then pass a transport
' call, closed over those values, to ExecuteDetailActionAsync along with the ticket id.
Imports System.IO
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSpreadsheet
Imports ZaldaTor.Core

Partial Public Class FrmZaldaTorClient
    Inherits XtraForm

    Private Async Function DownloadAttachmentAsync(attachmentId As Long, preview As Boolean) As Task
        ' This check sits outside the Try, so a refused TryBeginOperation returns without reaching
        ' the EndOperation call in Finally.
        If Not HasSelection() OrElse Not TryBeginOperation(ZaldaTorOperationKind.UserAction) Then
            Return
        End If

        Try
            ' The ticket id is copied to a local so the background download uses the ticket that
            ' was selected at click time, even if the selection changes during the await.
            Dim ticketId = _selectedTicketId
            Dim attachment = Await Task.Run(
                Function() _transport.DownloadAttachment(ticketId, attachmentId),
                _lifetimeCancellation.Token)

            ' Returning here still runs Finally, so the operation is ended even when the form can
            ' no longer continue.
            If Not CanContinue() Then Return
            Using sha256 = Security.Cryptography.SHA256.Create()
                ' A missing hash is rejected just like a mismatching one. The exception goes to
                ' the general Catch below and is shown to the user only if the form can still
                ' continue.
                If attachment.ContentSha256 Is Nothing OrElse
                   Not sha256.ComputeHash(attachment.Content).SequenceEqual(attachment.ContentSha256) Then
                    Throw New InvalidDataException("فشل التحقق من بصمة المرفق.")
                End If
            End Using
            ' The sanitized name is used for the preview, the voice player and the save dialog's
            ' default name.
            Dim sanitizedFileName = SupportAttachmentPolicy.SanitizeDownloadFileName(attachment.FileName)

            If preview Then
                ' WAV attachments open in the voice player, which is also given the verified hash.
                ' Any other file goes to the default application.
                If IsWaveAttachment(sanitizedFileName) Then
                    OpenVoicePlayer(sanitizedFileName, attachment.Content, attachment.ContentSha256)
                Else
                    _attachmentOpener.OpenWithDefaultApplication(sanitizedFileName, attachment.Content)
                End If
            Else
                Using dialog As New SaveFileDialog With {
                    .FileName = sanitizedFileName,
                    .Filter = "كل الملفات|*.*",
                    .OverwritePrompt = True
                }
                    If dialog.ShowDialog(Me) = DialogResult.OK Then
                        ' Bytes are written only when the user confirms the dialog. Cancelling it
                        ' does nothing.
                        File.WriteAllBytes(dialog.FileName, attachment.Content)
                    End If
                End Using
            End If
        Catch ex As OperationCanceledException
        Catch ex As Exception
            ' Cancellation is swallowed by the empty Catch above. Other errors are reported only
            ' while CanContinue allows it.
            If CanContinue() Then
                PresentSupportException(ex, "تنزيل المرفق", True)
            End If
        Finally
            EndOperation(ZaldaTorOperationKind.UserAction)
        End Try
    End Function

    Private Async Sub btnAddMessage_Click(sender As Object, e As EventArgs) Handles btnAddMessage.Click
        Await SendCustomerMessageAsync()
    End Sub

    Private Async Function SendCustomerMessageAsync() As Task
        ' Whitespace-only text sends nothing, and a missing response signer stops the send before
        ' any transport call.
        If Not CanSelectedTicketAcceptConversation() OrElse
           String.IsNullOrWhiteSpace(txtCustomerResponse.Text) OrElse
           Not EnsureResponseSigner() Then Return

        Dim ticketId = _selectedTicketId
        ' The lambda runs later inside ExecuteDetailActionAsync, so it works with these locals
        ' rather than the live fields and text boxes.
        Dim rowVersion = CloneRowVersion(_selectedRowVersion)
        Dim operatorName = txtRequesterName.Text.Trim()
        Dim message = txtCustomerResponse.Text.Trim()
        Await ExecuteDetailActionAsync(
            Sub() _transport.AddSharedEvent(ticketId, "ClientMessage", message, operatorName, rowVersion),
            ticketId)
    End Function

    Private Async Sub btnApprove_Click(sender As Object, e As EventArgs) Handles btnApprove.Click
        ' A commercial action id of zero means there is no action to answer, so the click is
        ' ignored.
        If Not HasSelection() OrElse _selectedCommercialActionId = 0 OrElse Not EnsureResponseSigner() Then Return
        Dim ticketId = _selectedTicketId
        Dim actionId = _selectedCommercialActionId
        Dim rowVersion = CloneRowVersion(_selectedRowVersion)
        Dim operatorName = txtRequesterName.Text.Trim()
        ' Unlike a message, an empty comment is allowed here and is passed on as an empty string.
        Dim comment = txtCustomerResponse.Text.Trim()
        Await ExecuteDetailActionAsync(
            Sub() _transport.RespondToCommercialAction(ticketId, actionId, "Approved", operatorName, comment, rowVersion),
            ticketId)
    End Sub

    Private Async Sub btnReject_Click(sender As Object, e As EventArgs) Handles btnReject.Click
        ' This is the same as Approve except that the transport receives "Rejected".
        If Not HasSelection() OrElse _selectedCommercialActionId = 0 OrElse Not EnsureResponseSigner() Then Return
        Dim ticketId = _selectedTicketId
        Dim actionId = _selectedCommercialActionId
        Dim rowVersion = CloneRowVersion(_selectedRowVersion)
        Dim operatorName = txtRequesterName.Text.Trim()
        Dim comment = txtCustomerResponse.Text.Trim()
        Await ExecuteDetailActionAsync(
            Sub() _transport.RespondToCommercialAction(ticketId, actionId, "Rejected", operatorName, comment, rowVersion),
            ticketId)
    End Sub

    Private Async Sub btnResolved_Click(sender As Object, e As EventArgs) Handles btnResolved.Click
        ' Resolution answers need only a selection and a signer, with no commercial-action check.
        If Not HasSelection() OrElse Not EnsureResponseSigner() Then Return
        Dim ticketId = _selectedTicketId
        Dim rowVersion = CloneRowVersion(_selectedRowVersion)
        Dim operatorName = txtRequesterName.Text.Trim()
        Dim comment = txtCustomerResponse.Text.Trim()
        Await ExecuteDetailActionAsync(
            Sub() _transport.RespondToResolution(ticketId, "Accepted", operatorName, comment, rowVersion),
            ticketId)
    End Sub

    ''' <summary>
    ''' This matches the Resolved handler except that the transport receives "Disputed".
    ''' </summary>
    Private Async Sub btnDispute_Click(sender As Object, e As EventArgs) Handles btnDispute.Click
        If Not HasSelection() OrElse Not EnsureResponseSigner() Then Return
        Dim ticketId = _selectedTicketId
        Dim rowVersion = CloneRowVersion(_selectedRowVersion)
        Dim operatorName = txtRequesterName.Text.Trim()
        Dim comment = txtCustomerResponse.Text.Trim()
        Await ExecuteDetailActionAsync(
            Sub() _transport.RespondToResolution(ticketId, "Disputed", operatorName, comment, rowVersion),
            ticketId)
    End Sub

End Class
