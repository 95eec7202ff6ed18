' Data carriers and exceptions for submitting support tickets. A draft collects the requester's
' text, priority, entry point and pending attachments, and a result object reports how a
' submission ended. Separate exception types distinguish a domain rejection, a concurrency
' conflict and an unreachable transport, so callers can catch each one on its own. Each draft and
' each pending attachment gets a fresh Guid when it is constructed.
Imports ZaldaTor.Core

Public NotInheritable Class ZaldaTorTicketDraft
    ''' <summary>
    ''' A new Guid is created per instance, so reusing one draft across retries keeps the same
    ''' ClientRequestId, while building a new draft yields a different one.
    ''' </summary>
    Public Property ClientRequestId As Guid = Guid.NewGuid()
    Public Property LocalCompanyKey As String = String.Empty
    Public Property LocalCompanyName As String = String.Empty
    Public Property RequesterName As String = String.Empty
    Public Property RequesterContact As String = String.Empty
    Public Property Subject As String = String.Empty
    Public Property Description As String = String.Empty
    Public Property Category As String = "General"
    ''' <summary>
    ''' Unlike the other string properties, no default is set, so Department is Nothing until it is
    ''' assigned.
    ''' </summary>
    Public Property Department As String
    Public Property Priority As SupportPriority = SupportPriority.Normal
    Public Property RustDeskId As String = String.Empty
    Public Property EntryPoint As SupportEntryPoint = SupportEntryPoint.DesktopBrowser
    ''' <summary>
    ''' Starts as an empty list created with the draft, so items can be added without a null check
    ''' unless the property is replaced with Nothing.
    ''' </summary>
    Public Property Attachments As New List(Of ZaldaTorPendingAttachment)()
End Class

Public NotInheritable Class ZaldaTorPendingAttachment
    Public Property UploadRequestId As Guid = Guid.NewGuid()
    Public Property FileName As String = String.Empty
    Public Property Content As Byte() = Array.Empty(Of Byte)()
    Public Property Kind As SupportAttachmentKind = SupportAttachmentKind.Other
End Class

Public NotInheritable Class ZaldaTorSubmissionResult
    Public Property IsOfficial As Boolean
    Public Property IsExistingOpenTicket As Boolean
    Public Property IsQueued As Boolean
    Public Property IsDisabled As Boolean
    Public Property TicketId As Long
    Public Property PublicNumber As String
    Public Property RowVersion As Byte()
    Public Property ErrorMessage As String
    Public Property Failure As SupportSubmissionFailure
    Public Property FailureException As Exception

    ''' <summary>
    ''' True when either flag is set. For example, IsQueued True with IsOfficial False still counts
    ''' as persisted, while a result with only IsDisabled or IsExistingOpenTicket set does not.
    ''' </summary>
    Public ReadOnly Property IsPersisted As Boolean
        Get
            Return IsOfficial OrElse IsQueued
        End Get
    End Property
End Class

Public NotInheritable Class ZaldaTorDomainException
    Inherits Exception

    Private ReadOnly _resultCode As String

    Public Sub New(resultCode As String)
        ' A Nothing code becomes an empty string. Message keeps the code as given, but ResultCode
        ' stores it trimmed, so " X " keeps its spaces in Message and ResultCode returns "X".
        MyBase.New("Support domain rejection: " & If(resultCode, String.Empty))
        _resultCode = If(resultCode, String.Empty).Trim()
    End Sub

    Public ReadOnly Property ResultCode As String
        Get
            Return _resultCode
        End Get
    End Property
End Class

Public NotInheritable Class ZaldaTorConcurrencyException
    Inherits Exception

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class

Public NotInheritable Class SilaRemoteAccessCardInfo
    Public Property IsReady As Boolean
    Public Property ServiceState As String
    Public Property RustDeskId As String
    Public Property Password As String
    Public Property Message As String
End Class

Public NotInheritable Class ZaldaTorTransportUnavailableException
    Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class
