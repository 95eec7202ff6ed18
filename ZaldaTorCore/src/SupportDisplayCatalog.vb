''' <summary>
''' Shared Arabic display vocabulary for ZaldaTor clients and DTOs.
''' </summary>
Public NotInheritable Class SupportDisplayCatalog
    ''' <summary>
    ''' Every mapper in this class returns this text for values or codes it does not recognise.
    ''' </summary>
    Public Const UnknownText As String = "غير معروف"

    ''' <summary>
    ''' The private constructor blocks instantiation, because every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The Case Else branch catches integers cast to SupportTicketStatus that match none of the
    ''' listed members, so callers never receive Nothing.
    ''' </summary>
    Public Shared Function TicketStatus(value As SupportTicketStatus) As String
        Select Case value
            Case SupportTicketStatus.NewTicket : Return "جديد"
            Case SupportTicketStatus.Assigned : Return "مُعيّن"
            Case SupportTicketStatus.InProgress : Return "جارٍ العمل"
            Case SupportTicketStatus.AwaitingCustomerApproval : Return "بانتظار موافقة العميل"
            Case SupportTicketStatus.ResolvedAwaitingCustomer : Return "تم التنفيذ وبانتظار العميل"
            Case SupportTicketStatus.Disputed : Return "معترض عليه"
            Case SupportTicketStatus.Closed : Return "مغلق"
            Case SupportTicketStatus.Cancelled : Return "مقفل"
            Case Else : Return UnknownText
        End Select
    End Function

    ''' <summary>
    ''' The code is trimmed and parsed case-insensitively, and a Nothing code is treated as empty.
    ''' Enum.TryParse also accepts numeric strings and comma-joined names, and these can yield a
    ''' value that names no member. IsDefined rejects such results. Anything that is not a defined
    ''' status, including empty input, falls through to CommercialStatus. For example, " closed "
    ''' returns the Closed label, while "pending" returns the commercial "awaiting approval" label,
    ''' unless the status enum defines a member with that name.
    ''' </summary>
    Public Shared Function StatusCode(code As String) As String
        Dim parsed As SupportTicketStatus
        If [Enum].TryParse(If(code, String.Empty).Trim(), True, parsed) _
           AndAlso [Enum].IsDefined(GetType(SupportTicketStatus), parsed) Then Return TicketStatus(parsed)
        Return CommercialStatus(code)
    End Function

    Public Shared Function Priority(value As SupportPriority) As String
        Select Case value
            Case SupportPriority.Normal : Return "عادي"
            Case SupportPriority.Urgent : Return "عاجل"
            Case SupportPriority.Critical : Return "حرج"
            Case Else : Return UnknownText
        End Select
    End Function

    ''' <summary>
    ''' This uses the same parse-and-validate pattern as StatusCode. A failed or undefined parse
    ''' returns UnknownText directly and has no fallback.
    ''' </summary>
    Public Shared Function PriorityCode(code As String) As String
        Dim parsed As SupportPriority
        If [Enum].TryParse(If(code, String.Empty).Trim(), True, parsed) _
           AndAlso [Enum].IsDefined(GetType(SupportPriority), parsed) Then Return Priority(parsed)
        Return UnknownText
    End Function

    Public Shared Function ActorType(value As SupportActorType) As String
        Select Case value
            Case SupportActorType.Client : Return "العميل"
            Case SupportActorType.Technician : Return "فني الدعم"
            Case SupportActorType.Manager : Return "المدير"
            Case SupportActorType.SystemActor : Return "النظام"
            Case Else : Return UnknownText
        End Select
    End Function

    ''' <summary>
    ''' The parse-and-validate pattern is the same as PriorityCode. An input such as "technician"
    ''' resolves, whatever its casing, but a padded numeric string for an undefined value yields
    ''' UnknownText.
    ''' </summary>
    Public Shared Function ActorTypeCode(code As String) As String
        Dim parsed As SupportActorType
        If [Enum].TryParse(If(code, String.Empty).Trim(), True, parsed) _
           AndAlso [Enum].IsDefined(GetType(SupportActorType), parsed) Then Return ActorType(parsed)
        Return UnknownText
    End Function

    Public Shared Function Role(value As SupportRole) As String
        Select Case value
            Case SupportRole.Manager : Return "مدير"
            Case SupportRole.Technician : Return "فني دعم"
            Case SupportRole.Viewer : Return "مشاهدة"
            Case Else : Return UnknownText
        End Select
    End Function

    Public Shared Function RoleCode(code As String) As String
        Dim parsed As SupportRole
        If [Enum].TryParse(If(code, String.Empty).Trim(), True, parsed) _
           AndAlso [Enum].IsDefined(GetType(SupportRole), parsed) Then Return Role(parsed)
        Return UnknownText
    End Function

    Public Shared Function CommercialMode(value As SupportCommercialMode) As String
        Select Case value
            Case SupportCommercialMode.CourtesyFree : Return "مجاني"
            Case SupportCommercialMode.IncludedService : Return "ضمن الخدمة"
            Case SupportCommercialMode.QuoteApproval : Return "مدفوع بموافقة"
            Case SupportCommercialMode.ExternalAgreement : Return "اتفاق خارجي"
            Case SupportCommercialMode.EmergencyPostPriced : Return "طارئ قبل التسعير"
            Case Else : Return UnknownText
        End Select
    End Function

    ''' <summary>
    ''' Only names or numbers of a defined SupportCommercialMode member resolve. Commercial status
    ''' words such as "approved" are handled by CommercialStatus, not here.
    ''' </summary>
    Public Shared Function CommercialModeCode(code As String) As String
        Dim parsed As SupportCommercialMode
        If [Enum].TryParse(If(code, String.Empty).Trim(), True, parsed) _
           AndAlso [Enum].IsDefined(GetType(SupportCommercialMode), parsed) Then Return CommercialMode(parsed)
        Return UnknownText
    End Function

    Public Shared Function AttachmentKind(value As SupportAttachmentKind) As String
        Select Case value
            Case SupportAttachmentKind.IssueEvidence : Return "إثبات المشكلة"
            Case SupportAttachmentKind.ServiceReport : Return "محضر خدمة"
            Case SupportAttachmentKind.Quote : Return "عرض سعر"
            Case SupportAttachmentKind.Approval : Return "موافقة"
            Case SupportAttachmentKind.Invoice : Return "فاتورة"
            Case SupportAttachmentKind.Other : Return "مستند آخر"
            Case SupportAttachmentKind.VoiceMessage : Return "رسالة صوتية"
            Case Else : Return UnknownText
        End Select
    End Function

    Public Shared Function AttachmentKindCode(code As String) As String
        Dim parsed As SupportAttachmentKind
        If [Enum].TryParse(If(code, String.Empty).Trim(), True, parsed) _
           AndAlso [Enum].IsDefined(GetType(SupportAttachmentKind), parsed) Then Return AttachmentKind(parsed)
        Return UnknownText
    End Function

    ''' <summary>
    ''' Only the two listed members have labels. Any other value of the enum shows as UnknownText.
    ''' </summary>
    Public Shared Function Visibility(value As SupportVisibility) As String
        Select Case value
            Case SupportVisibility.SharedWithClient : Return "مشترك مع العميل"
            Case SupportVisibility.InternalOnly : Return "داخلي لسِـيلا"
            Case Else : Return UnknownText
        End Select
    End Function

    Public Shared Function VisibilityCode(code As String) As String
        Dim parsed As SupportVisibility
        If [Enum].TryParse(If(code, String.Empty).Trim(), True, parsed) _
           AndAlso [Enum].IsDefined(GetType(SupportVisibility), parsed) Then Return Visibility(parsed)
        Return UnknownText
    End Function

    ''' <summary>
    ''' The input is matched after Normalize, so "  Approved" becomes "approved" and returns the
    ''' approved label. A Nothing or empty code, or any word not listed, returns UnknownText.
    ''' StatusCode also reaches this method when a code is not a ticket status.
    ''' </summary>
    Public Shared Function CommercialStatus(code As String) As String
        Select Case Normalize(code)
            Case "pending" : Return "بانتظار الموافقة"
            Case "approved" : Return "معتمد"
            Case "rejected" : Return "مرفوض"
            Case "accepted" : Return "مقبول"
            Case "superseded" : Return "مستبدل بإصدار أحدث"
            Case Else : Return UnknownText
        End Select
    End Function

    ''' <summary>
    ''' Event codes are compared as trimmed lowercase strings, so "TicketCreated" and
    ''' "ticketcreated" both match. A differently spelled form such as "ticket_created" matches no
    ''' case and returns UnknownText.
    ''' </summary>
    Public Shared Function EventType(code As String) As String
        Select Case Normalize(code)
            Case "ticketcreated" : Return "إنشاء طلب الدعم"
            Case "assigned" : Return "تعيين الفني"
            Case "workstarted" : Return "بدء العمل"
            Case "workended" : Return "إنهاء جلسة العمل"
            Case "commercialaction" : Return "إجراء مالي"
            Case "commercialresponse" : Return "رد العميل على الإجراء المالي"
            Case "clientmessage" : Return "رسالة العميل"
            Case "agentnote" : Return "ملاحظة دعم"
            Case "resolved" : Return "تم تنفيذ الحل"
            Case "resolutionresponse" : Return "رد العميل على الحل"
            Case "closed" : Return "إغلاق الطلب"
            Case "cancelled" : Return "قفل الطلب"
            Case Else : Return UnknownText
        End Select
    End Function

    Public Shared Function BooleanValue(value As Boolean) As String
        Return If(value, "نعم", "لا")
    End Function

    ''' <summary>
    ''' Nothing becomes an empty string. ToLowerInvariant makes the comparison independent of the
    ''' current culture's casing rules.
    ''' </summary>
    Private Shared Function Normalize(value As String) As String
        Return If(value, String.Empty).Trim().ToLowerInvariant()
    End Function
End Class
