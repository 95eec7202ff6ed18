' Checks the support policies: ticket status transitions and which statuses still accept
' conversation, quote validation, attachment checks on type, content, count and total size, which
' side each actor's messages sit on, and a problem bundle's file limit. The bundle helper builds a
' real zip in memory with a JSON manifest and hashed entries, so only the file count varies.
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports ZaldaTor.Core

Public Class SupportPolicyTests
    <Fact>
    Public Sub WorkflowFollowsTheTicketLifecycle()
        Assert.True(SupportWorkflowPolicy.CanTransition(SupportTicketStatus.NewTicket, SupportTicketStatus.Assigned))
        Assert.True(SupportWorkflowPolicy.CanTransition(SupportTicketStatus.ResolvedAwaitingCustomer, SupportTicketStatus.Disputed))
        ' A resolved ticket can be disputed but not cancelled, and a closed one cannot go back to
        ' in progress.
        Assert.False(SupportWorkflowPolicy.CanTransition(SupportTicketStatus.ResolvedAwaitingCustomer, SupportTicketStatus.Cancelled))
        Assert.False(SupportWorkflowPolicy.CanTransition(SupportTicketStatus.Closed, SupportTicketStatus.InProgress))
        ' The status text is trimmed and matched without regard to case.
        Assert.True(SupportWorkflowPolicy.CanAcceptConversation(" inprogress "))
        Assert.False(SupportWorkflowPolicy.CanAcceptConversation("Closed"))
    End Sub

    <Fact>
    Public Sub QuoteNeedsAmountCurrencyAndDescription()
        Dim quote As New SupportCommercialActionInput With {.Mode = SupportCommercialMode.QuoteApproval, .Amount = 10D, .Currency = "USD"}
        ' Amount and currency alone fail with the description message, and adding the description
        ' makes the quote valid.
        Assert.Equal("Quote description is required.", SupportWorkflowPolicy.ValidateCommercialAction(quote).ErrorMessage)
        quote.Description = "Repair"
        Assert.True(SupportWorkflowPolicy.ValidateCommercialAction(quote).IsValid)
    End Sub

    <Fact>
    Public Sub AttachmentPolicyAcceptsMatchingContentOnly()
        Dim text = Encoding.UTF8.GetBytes("log line" & vbCrLf)
        ' Validate takes the attachment plus the count and byte total already present; zeros leave
        ' every limit free.
        Assert.True(SupportAttachmentPolicy.Validate(New SupportAttachmentInput With {.FileName = "log.txt", .Content = text}, 0, 0L).IsValid)
        ' A .png name over plain text fails the content check.
        Assert.Equal("Attachment content does not match its declared file type.",
                     SupportAttachmentPolicy.Validate(New SupportAttachmentInput With {.FileName = "shot.png", .Content = text}, 0, 0L).ErrorMessage)
        ' For an .exe, the ban on executables is reported even though its content is the same
        ' text.
        Assert.Equal("Executable and macro attachments are not allowed.",
                     SupportAttachmentPolicy.Validate(New SupportAttachmentInput With {.FileName = "run.exe", .Content = text}, 0, 0L).ErrorMessage)
    End Sub

    <Fact>
    Public Sub AttachmentPolicyEnforcesCountAndTotalLimits()
        Dim pdf = Encoding.ASCII.GetBytes("%PDF-1.4")
        Dim input As New SupportAttachmentInput With {.FileName = "a.pdf", .Content = pdf}
        ' With MaximumAttachmentCount attachments already present, one more is refused.
        Assert.False(SupportAttachmentPolicy.Validate(input, SupportAttachmentPolicy.MaximumAttachmentCount, 0L).IsValid)
        ' Trace: the 8-byte PDF on top of MaximumTotalBytes - 4 goes over the limit by 4. On top
        ' of MaximumTotalBytes - 8 it lands exactly on the limit and passes.
        Assert.False(SupportAttachmentPolicy.Validate(input, 0, SupportAttachmentPolicy.MaximumTotalBytes - 4L).IsValid)
        Assert.True(SupportAttachmentPolicy.Validate(input, 0, SupportAttachmentPolicy.MaximumTotalBytes - pdf.Length).IsValid)
        Dim voice As New SupportAttachmentInput With {.FileName = "a.mp3", .Content = pdf, .Kind = SupportAttachmentKind.VoiceMessage}
        ' A voice message with an .mp3 name is rejected for its format.
        Assert.Equal("Voice messages must use the WAV format.", SupportAttachmentPolicy.Validate(voice, 0, 0L).ErrorMessage)
    End Sub

    <Fact>
    Public Sub ConversationPlacesClientAndStaffOnOppositeSides()
        Dim customer = SupportConversationPerspective.Customer
        ' From the customer's view, client messages sit on the right and technician messages on
        ' the left, and internal notes are hidden.
        Assert.Equal(SupportConversationSide.Right, SupportConversationPerspectiveMapper.Resolve(New SupportConversationItem With {.ActorType = SupportActorType.Client}, customer).Side)
        Assert.Equal(SupportConversationSide.Left, SupportConversationPerspectiveMapper.Resolve(New SupportConversationItem With {.ActorType = SupportActorType.Technician}, customer).Side)
        Assert.False(SupportConversationPerspectiveMapper.Resolve(New SupportConversationItem With {.Kind = SupportConversationKind.InternalNote}, customer).IsVisible)
    End Sub
    <Fact>
    Public Sub ProblemBundleHoldsAsManyFilesAsTheProgramExports()
        Assert.True(SupportProblemBundlePolicy.Validate(ProblemBundle(60)).IsValid)
        ' 60 files pass and 61 fail, so 60 is the most a bundle may hold.
        Assert.False(SupportProblemBundlePolicy.Validate(ProblemBundle(61)).IsValid)
    End Sub

    Private Shared Function ProblemBundle(count As Integer) As Byte()
        Dim content = Encoding.ASCII.GetBytes("ok")
        ' Entry names are padded to three digits, as in attachments/001-f.txt.
        Dim paths = Enumerable.Range(1, count).Select(Function(i) "attachments/" & i.ToString("000") & "-f.txt").ToList()
        ' Each file entry declares 2 bytes and the SHA-256 of "ok", which matches the content
        ' written, so only the count can make the bundle invalid.
        Dim manifest = "{""format"":""zaldator-problem-v1"",""issue_id"":""" & Guid.NewGuid().ToString("N") & """,""created_utc"":""2026-01-01T00:00:00Z""," &
            """client"":{""name"":""C"",""contact"":"""",""requested_by"":""""},""product"":{""name"":"""",""version"":""""}," &
            """problem"":{""subject"":"""",""description"":"""",""diagnostic_reference"":""""},""files"":[" &
            String.Join(",", paths.Select(Function(p) "{""path"":""" & p & """,""original_name"":""f.txt"",""bytes"":2,""sha256"":""" &
                                                       SupportAttachmentPolicy.ComputeSha256Hex(content) & """}")) & "]}"
        Using buffer As New MemoryStream()
            ' leaveOpen True keeps the memory stream open after the archive is disposed, and the
            ' archive is disposed before ToArray so its central directory is already in the
            ' buffer.
            Using archive As New ZipArchive(buffer, ZipArchiveMode.Create, True)
                ' problem.json is written first, then the attachment entries.
                For Each entry In paths.Prepend("problem.json")
                    Dim bytes = If(entry = "problem.json", Encoding.UTF8.GetBytes(manifest), content)
                    Using stream = archive.CreateEntry(entry).Open()
                        stream.Write(bytes, 0, bytes.Length)
                    End Using
                Next
            End Using
            Return buffer.ToArray()
        End Using
    End Function
End Class
