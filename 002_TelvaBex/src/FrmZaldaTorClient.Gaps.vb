Partial Public Class FrmZaldaTorClient
    ''' <summary>True when both row versions hold the same bytes, or both are Nothing.</summary>
    Private Shared Function RowVersionsEqual(left As Byte(), right As Byte()) As Boolean
        If left Is Nothing OrElse right Is Nothing Then Return left Is right
        Return left.SequenceEqual(right)
    End Function

    ''' <summary>Deletes a recording file; an empty path, a missing file or a file still in use is left alone.</summary>
    Private Shared Sub DeleteVoiceFile(filePath As String)
        If String.IsNullOrWhiteSpace(filePath) Then Return
        Try
            If IO.File.Exists(filePath) Then IO.File.Delete(filePath)
        Catch ex As IO.IOException
        Catch ex As UnauthorizedAccessException
        End Try
    End Sub

    ''' <summary>Shows the staged-attachment count in the staged group's header button.</summary>
    Private Sub UpdateAttachmentToggles()
        If StagedAttachmentsToggle IsNot Nothing Then StagedAttachmentsToggle.Caption = "المرفقات (" & _stagedAttachments.Count & ")"
    End Sub

    ''' <summary>Keeps the failure for «تفاصيل المشكلة» and the problem bundle, and shows it when the user started the action.</summary>
    Private Sub PresentSupportFailure(failure As ZaldaTor.Core.SupportSubmissionFailure, ex As Exception, interactive As Boolean)
        _lastSupportFailureCaption = failure.Message
        _lastSupportFailureCode = failure.DiagnosticCode
        _lastSupportFailureUtc = Date.UtcNow
        _lastSupportFailure = VelratoFailureDiagnostics.Capture(ex, "FrmZaldaTorClient.Support", failure.DiagnosticCode)
        RefreshProblemRecordingState()
        If interactive AndAlso CanContinue() Then DevExpress.XtraEditors.XtraMessageBox.Show(Me, failure.ToDisplayText(), Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    ''' <summary>The actor pictures the conversation templates name (client, velrato, system), drawn once from the designer's SVG collection.</summary>
    Private Sub EnsureConversationHtmlImages()
        If _conversationHtmlImages IsNot Nothing Then Return
        _clientActorImage = supportActorImages.GetImage("client")
        _agentActorImage = supportActorImages.GetImage("agent")
        _systemActorImage = supportActorImages.GetImage("system")
        _conversationHtmlImages = New DevExpress.Utils.ImageCollection() With {.ImageSize = supportActorImages.ImageSize}
        _conversationHtmlImages.AddImage(_clientActorImage, "client")
        _conversationHtmlImages.AddImage(_agentActorImage, "velrato")
        _conversationHtmlImages.AddImage(_systemActorImage, "system")
    End Sub

    Private Sub DisposeActorImages()
        If _conversationHtmlImages IsNot Nothing Then _conversationHtmlImages.Dispose()
        _conversationHtmlImages = Nothing
        For Each image As System.Drawing.Image In {_clientActorImage, _agentActorImage, _systemActorImage}
            If image IsNot Nothing Then image.Dispose()
        Next
        _clientActorImage = Nothing : _agentActorImage = Nothing : _systemActorImage = Nothing
    End Sub
End Class
