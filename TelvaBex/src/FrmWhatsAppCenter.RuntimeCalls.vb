Partial Public Class FrmWhatsAppCenter

    ' Queues one archive file for the recipient and message fixed by the first confirmed batch.
    ' The file's own request id keeps a retry from queueing it twice.
    Private Function EnqueueArchiveFile(archiveFile As SilaWhatsAppArchiveFile, accountIdValue As Long) As SilaWhatsAppOutboxJob
        Return _runtime.Enqueue(archiveFile.RequestId, _archiveRecipient, _archiveMessage, "Archive", archiveFile.SourceId, Nothing, Nothing, archiveFile.BuildAttachment(), accountIdValue)
    End Function

    ''' <summary>Asks the session whether the (normalized) number is on WhatsApp; the check ends when the form closes.</summary>
    Private Function VerifyCurrentPhoneAsync(recipientE164 As String) As Task(Of SilaWhatsAppPhoneVerificationResult)
        Return _runtime.CheckWhatsAppPhoneAsync(recipientE164, _uiCancellation.Token)
    End Function

End Class
