' Defines the data carried between the request-processing code and its callers: the outcome of one
' processing run, the document attachments sent with it, and a structured query plan with its
' entity references. SilaProcessResult is built through its shared factory methods, which pass
' user-visible text through NormalizeVisible before storing it. SilaQueryPlan and SilaPlanEntities
' map to snake_case JSON keys through Newtonsoft attributes. Their constructors pre-fill every
' collection and entity slot so that fresh or partly deserialized plans can be read without null
' checks. ClonePlan copies a plan by a JSON round trip, so only what serializes is carried into
' the copy.
Imports Newtonsoft.Json

''' <summary>
''' Holds the outcome of one processing run in one of three shapes: success, a request for the user
''' to pick an option, or failure. Succeeded and NeedsUserPick are the two flags that tell them
''' apart. The pick case has Succeeded False, so callers must check NeedsUserPick before treating a
''' result as an error.
''' </summary>
Public Class SilaProcessResult
    Private _Succeeded As Boolean
    Private _NeedsUserPick As Boolean
    Private _MessageText As String
    Private _ReplyMarkup As Object
    Private _SqlText As String
    Private _RowsCount As Integer
    Private _PendingSession As SilaPendingPlanSession
    Private _ErrorMessage As String
    Private _ResultClassification As String
    ''' <summary>
    ''' The four Document* fields describe a single attachment and are set by CreateSuccess; a batch
    ''' of attachments goes in _Documents instead and leaves these fields empty.
    ''' </summary>
    Private _DocumentPath As String
    Private _DocumentCaption As String
    Private _DocumentFileName As String
    Private _DocumentMimeType As String
    ''' <summary>
    ''' Attachments for a batch result; CreateDocumentBatch fills this list, while the other
    ''' factories leave it empty or as the constructor made it.
    ''' </summary>
    Private _Documents As List(Of SilaTelegramDocumentAttachment)
    Private _RequestId As String
    ''' <summary>
    ''' The token, cost, model and request-count fields below are not set by any factory in this
    ''' class; they stay at zero or empty until a caller assigns them after building the result.
    ''' </summary>
    Private _InputTokens As Long
    Private _OutputTokens As Long
    Private _CachedTokens As Long
    Private _ReasoningTokens As Long
    Private _ActualTokens As Long
    Private _EstimatedTokens As Long
    Private _ActualCostUsd As Decimal
    Private _EstimatedCostUsd As Decimal
    Private _ModelName As String
    Private _AiRequestCount As Integer

    Public Property Succeeded() As Boolean
        Get
            Return _Succeeded
        End Get
        Set(value As Boolean)
            _Succeeded = value
        End Set
    End Property

    Public Property NeedsUserPick() As Boolean
        Get
            Return _NeedsUserPick
        End Get
        Set(value As Boolean)
            _NeedsUserPick = value
        End Set
    End Property

    Public Property MessageText() As String
        Get
            Return _MessageText
        End Get
        Set(value As String)
            _MessageText = value
        End Set
    End Property

    Public Property ReplyMarkup() As Object
        Get
            Return _ReplyMarkup
        End Get
        Set(value As Object)
            _ReplyMarkup = value
        End Set
    End Property

    Public Property SqlText() As String
        Get
            Return _SqlText
        End Get
        Set(value As String)
            _SqlText = value
        End Set
    End Property

    Public Property RowsCount() As Integer
        Get
            Return _RowsCount
        End Get
        Set(value As Integer)
            _RowsCount = value
        End Set
    End Property

    Public Property PendingSession() As SilaPendingPlanSession
        Get
            Return _PendingSession
        End Get
        Set(value As SilaPendingPlanSession)
            _PendingSession = value
        End Set
    End Property

    Public Property ErrorMessage() As String
        Get
            Return _ErrorMessage
        End Get
        Set(value As String)
            _ErrorMessage = value
        End Set
    End Property

    Public Property ResultClassification() As String
        Get
            Return _ResultClassification
        End Get
        Set(value As String)
            _ResultClassification = value
        End Set
    End Property

    Public Property DocumentPath() As String
        Get
            Return _DocumentPath
        End Get
        Set(value As String)
            _DocumentPath = value
        End Set
    End Property

    Public Property DocumentCaption() As String
        Get
            Return _DocumentCaption
        End Get
        Set(value As String)
            _DocumentCaption = value
        End Set
    End Property

    Public Property DocumentFileName() As String
        Get
            Return _DocumentFileName
        End Get
        Set(value As String)
            _DocumentFileName = value
        End Set
    End Property

    Public Property DocumentMimeType() As String
        Get
            Return _DocumentMimeType
        End Get
        Set(value As String)
            _DocumentMimeType = value
        End Set
    End Property

    Public Property Documents() As List(Of SilaTelegramDocumentAttachment)
        Get
            Return _Documents
        End Get
        Set(value As List(Of SilaTelegramDocumentAttachment))
            _Documents = value
        End Set
    End Property

    Public Property RequestId() As String
        Get
            Return _RequestId
        End Get
        Set(value As String)
            _RequestId = value
        End Set
    End Property

    Public Property InputTokens() As Long
        Get
            Return _InputTokens
        End Get
        Set(value As Long)
            _InputTokens = value
        End Set
    End Property

    Public Property OutputTokens() As Long
        Get
            Return _OutputTokens
        End Get
        Set(value As Long)
            _OutputTokens = value
        End Set
    End Property

    Public Property CachedTokens() As Long
        Get
            Return _CachedTokens
        End Get
        Set(value As Long)
            _CachedTokens = value
        End Set
    End Property

    Public Property ReasoningTokens() As Long
        Get
            Return _ReasoningTokens
        End Get
        Set(value As Long)
            _ReasoningTokens = value
        End Set
    End Property

    Public Property ActualTokens() As Long
        Get
            Return _ActualTokens
        End Get
        Set(value As Long)
            _ActualTokens = value
        End Set
    End Property

    Public Property EstimatedTokens() As Long
        Get
            Return _EstimatedTokens
        End Get
        Set(value As Long)
            _EstimatedTokens = value
        End Set
    End Property

    Public Property ActualCostUsd() As Decimal
        Get
            Return _ActualCostUsd
        End Get
        Set(value As Decimal)
            _ActualCostUsd = value
        End Set
    End Property

    Public Property EstimatedCostUsd() As Decimal
        Get
            Return _EstimatedCostUsd
        End Get
        Set(value As Decimal)
            _EstimatedCostUsd = value
        End Set
    End Property

    Public Property ModelName() As String
        Get
            Return _ModelName
        End Get
        Set(value As String)
            _ModelName = value
        End Set
    End Property

    Public Property AiRequestCount() As Integer
        Get
            Return _AiRequestCount
        End Get
        Set(value As Integer)
            _AiRequestCount = value
        End Set
    End Property

    ''' <summary>
    ''' Gives every string an empty value and Documents an empty list, so a new result can be read
    ''' without null checks; the setters still accept Nothing afterwards.
    ''' </summary>
    Public Sub New()
        Succeeded = False
        NeedsUserPick = False
        MessageText = ""
        ReplyMarkup = Nothing
        SqlText = ""
        RowsCount = 0
        PendingSession = Nothing
        ErrorMessage = ""
        ResultClassification = ""
        DocumentPath = ""
        DocumentCaption = ""
        DocumentFileName = ""
        DocumentMimeType = ""
        Documents = New List(Of SilaTelegramDocumentAttachment)()
        RequestId = ""
        InputTokens = 0
        OutputTokens = 0
        CachedTokens = 0
        ReasoningTokens = 0
        ActualTokens = 0
        EstimatedTokens = 0
        ActualCostUsd = 0D
        EstimatedCostUsd = 0D
        ModelName = ""
        AiRequestCount = 0
    End Sub

    ''' <summary>
    ''' Builds a success result for at most one attachment, which goes in the Document* fields.
    ''' Optional defaults only apply when an argument is omitted, so an explicit Nothing is caught
    ''' by the If fallbacks: a Nothing MIME type becomes "application/pdf", and other Nothing
    ''' strings become "". A negative row count is clamped, so -3 gives 0 and 12 stays 12. Only the
    ''' message, caption and file name pass through NormalizeVisible; the SQL, classification and
    ''' path are stored as given.
    ''' </summary>
    Public Shared Function CreateSuccess(messageText As String,
                                         Optional sqlText As String = "",
                                         Optional rowsCount As Integer = 0,
                                         Optional resultClassification As String = "",
                                         Optional documentPath As String = "",
                                         Optional documentCaption As String = "",
                                         Optional documentFileName As String = "",
                                         Optional documentMimeType As String = "application/pdf") As SilaProcessResult
        Return New SilaProcessResult With {
            .Succeeded = True,
            .NeedsUserPick = False,
            .MessageText = NormalizeVisible(messageText),
            .SqlText = If(sqlText, ""),
            .RowsCount = Math.Max(0, rowsCount),
            .ResultClassification = If(resultClassification, ""),
            .DocumentPath = If(documentPath, ""),
            .DocumentCaption = NormalizeVisible(documentCaption),
            .DocumentFileName = NormalizeVisible(documentFileName),
            .DocumentMimeType = If(documentMimeType, "application/pdf"),
            .Documents = New List(Of SilaTelegramDocumentAttachment)()
        }
    End Function

    ''' <summary>
    ''' Builds a success result carrying several attachments in Documents, while the single-document
    ''' fields keep their empty defaults. The classification defaults to "invoice_detail_batch" when
    ''' omitted and becomes "" when Nothing is passed. A Nothing sequence gives an empty list. Row
    ''' counts are clamped at zero as in CreateSuccess.
    ''' </summary>
    Public Shared Function CreateDocumentBatch(messageText As String,
                                               documents As IEnumerable(Of SilaTelegramDocumentAttachment),
                                               Optional sqlText As String = "",
                                               Optional rowsCount As Integer = 0,
                                               Optional resultClassification As String = "invoice_detail_batch") As SilaProcessResult
        Dim result As New SilaProcessResult With {
            .Succeeded = True,
            .NeedsUserPick = False,
            .MessageText = NormalizeVisible(messageText),
            .SqlText = If(sqlText, ""),
            .RowsCount = Math.Max(0, rowsCount),
            .ResultClassification = If(resultClassification, ""),
            .Documents = New List(Of SilaTelegramDocumentAttachment)()
        }

        ' Each kept attachment is the caller's own object, not a copy, so its caption and file
        ' name are rewritten in place. The caller sees the normalized text on its own instances
        ' after this returns.
        If documents IsNot Nothing Then
            For Each document As SilaTelegramDocumentAttachment In documents
                ' Skips Nothing entries and any attachment whose path is empty or only whitespace.
                ' For example, with three inputs where one is Nothing and one has the path "  ",
                ' only the third is added. MIME type and NativeSilaReport are kept unchanged.
                If document IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(document.DocumentPath) Then
                    document.DocumentCaption = NormalizeVisible(document.DocumentCaption)
                    document.DocumentFileName = NormalizeVisible(document.DocumentFileName)
                    result.Documents.Add(document)
                End If
            Next
        End If

        Return result
    End Function

    ''' <summary>
    ''' Builds the result for when the user must choose an option before processing can go on.
    ''' Succeeded is False but NeedsUserPick is True, and the classification is fixed to
    ''' "suggestion". The reply markup and pending session are stored exactly as passed, Nothing
    ''' included; only the message text is normalized.
    ''' </summary>
    Public Shared Function CreateNeedUserPick(messageText As String,
                                              replyMarkup As Object,
                                              pendingSession As SilaPendingPlanSession) As SilaProcessResult
        Return New SilaProcessResult With {
            .Succeeded = False,
            .NeedsUserPick = True,
            .MessageText = NormalizeVisible(messageText),
            .ReplyMarkup = replyMarkup,
            .PendingSession = pendingSession,
            .ResultClassification = "suggestion"
        }
    End Function

    ''' <summary>
    ''' Builds a failure result. Both the user-facing message and the error detail go through
    ''' NormalizeVisible, so a Nothing error message becomes an empty string, not Nothing.
    ''' NeedsUserPick stays False, which separates this case from a pick request.
    ''' </summary>
    Public Shared Function CreateFailure(messageText As String,
                                         Optional errorMessage As String = "") As SilaProcessResult
        Return New SilaProcessResult With {
            .Succeeded = False,
            .NeedsUserPick = False,
            .MessageText = NormalizeVisible(messageText),
            .ErrorMessage = NormalizeVisible(errorMessage)
        }
    End Function

    ''' <summary>
    ''' Passes text through SilaResultFormatter.NormalizeOutgoingText, with Nothing as the second
    ''' argument, after turning a Nothing input into an empty string. If that call throws, the
    ''' exception is swallowed and the input comes back unchanged (or "" for Nothing). Building a
    ''' result therefore never fails because of formatting.
    ''' </summary>
    Private Shared Function NormalizeVisible(value As String) As String
        Try
            Return SilaResultFormatter.NormalizeOutgoingText(If(value, ""), Nothing)
        Catch ex As Exception
            Return If(value, "")
        End Try
    End Function

End Class

''' <summary>
''' Describes one file to be sent with a result. The constructor makes the path, caption and file
''' name empty and the MIME type "application/pdf". CreateDocumentBatch keeps an attachment only
''' when DocumentPath is not blank.
''' </summary>
Public Class SilaTelegramDocumentAttachment
    Private _NativeSilaReport As Boolean
    Private _DocumentPath As String
    Private _DocumentCaption As String
    Private _DocumentFileName As String
    Private _DocumentMimeType As String

    ''' <summary>
    ''' Friend limits this flag to code in the same assembly. It starts as False, and nothing in
    ''' this class sets or reads it.
    ''' </summary>
    Friend Property NativeSilaReport() As Boolean
        Get
            Return _NativeSilaReport
        End Get
        Set(value As Boolean)
            _NativeSilaReport = value
        End Set
    End Property

    Public Property DocumentPath() As String
        Get
            Return _DocumentPath
        End Get
        Set(value As String)
            _DocumentPath = value
        End Set
    End Property

    Public Property DocumentCaption() As String
        Get
            Return _DocumentCaption
        End Get
        Set(value As String)
            _DocumentCaption = value
        End Set
    End Property

    Public Property DocumentFileName() As String
        Get
            Return _DocumentFileName
        End Get
        Set(value As String)
            _DocumentFileName = value
        End Set
    End Property

    Public Property DocumentMimeType() As String
        Get
            Return _DocumentMimeType
        End Get
        Set(value As String)
            _DocumentMimeType = value
        End Set
    End Property

    Public Sub New()
        DocumentPath = ""
        DocumentCaption = ""
        DocumentFileName = ""
        DocumentMimeType = "application/pdf"
    End Sub
End Class

''' <summary>
''' Structured description of a user's query. Each property maps to a snake_case JSON key through
''' JsonProperty, so the JSON field names stay fixed even if the .NET names change.
''' </summary>
Public Class SilaQueryPlan
    Private _Version As String
    Private _UserText As String
    Private _IntentType As String
    Private _Domain As String
    Private _Action As String
    Private _Measure As String
    Private _DetailLevel As String
    Private _QueryShape As String
    Private _RequestedFields As List(Of String)
    ''' <summary>
    ''' Nullable so that "not stated" (Nothing, written as JSON null) stays distinct from an
    ''' explicit False.
    ''' </summary>
    Private _RequiresSingleEntity As Boolean?
    Private _OutputPreference As String
    Private _Entities As SilaPlanEntities
    Private _Filters As List(Of VelratoPlanFilter)
    Private _DateRange As VelratoPlanDateRange
    Private _GroupBy As List(Of String)
    Private _Sort As List(Of VelratoPlanSort)
    ''' <summary>
    ''' Nothing means no limit was given; a number is stored as is, with no range check here.
    ''' </summary>
    Private _Limit As Integer?
    ''' <summary>
    ''' Kept as a list of plain strings; nothing in this class checks what they contain.
    ''' </summary>
    Private _NeedsResolution As List(Of String)
    Private _Ambiguities As List(Of VelratoPlanAmbiguity)
    Private _FollowupMode As String
    ''' <summary>
    ''' Nullable so that a missing confidence stays distinct from a stated value of zero.
    ''' </summary>
    Private _Confidence As Decimal?

#Region "Properties"

    <JsonProperty("version")>
    Public Property Version() As String
        Get
            Return _Version
        End Get
        Set(value As String)
            _Version = value
        End Set
    End Property

    <JsonProperty("user_text")>
    Public Property UserText() As String
        Get
            Return _UserText
        End Get
        Set(value As String)
            _UserText = value
        End Set
    End Property

    <JsonProperty("intent_type")>
    Public Property IntentType() As String
        Get
            Return _IntentType
        End Get
        Set(value As String)
            _IntentType = value
        End Set
    End Property

    <JsonProperty("domain")>
    Public Property Domain() As String
        Get
            Return _Domain
        End Get
        Set(value As String)
            _Domain = value
        End Set
    End Property

    <JsonProperty("action")>
    Public Property Action() As String
        Get
            Return _Action
        End Get
        Set(value As String)
            _Action = value
        End Set
    End Property

    <JsonProperty("measure")>
    Public Property Measure() As String
        Get
            Return _Measure
        End Get
        Set(value As String)
            _Measure = value
        End Set
    End Property

    <JsonProperty("detail_level")>
    Public Property DetailLevel() As String
        Get
            Return _DetailLevel
        End Get
        Set(value As String)
            _DetailLevel = value
        End Set
    End Property

    <JsonProperty("query_shape")>
    Public Property QueryShape() As String
        Get
            Return _QueryShape
        End Get
        Set(value As String)
            _QueryShape = value
        End Set
    End Property

    <JsonProperty("requested_fields")>
    Public Property RequestedFields() As List(Of String)
        Get
            Return _RequestedFields
        End Get
        Set(value As List(Of String))
            _RequestedFields = value
        End Set
    End Property

    <JsonProperty("requires_single_entity")>
    Public Property RequiresSingleEntity() As Boolean?
        Get
            Return _RequiresSingleEntity
        End Get
        Set(value As Boolean?)
            _RequiresSingleEntity = value
        End Set
    End Property

    <JsonProperty("output_preference")>
    Public Property OutputPreference() As String
        Get
            Return _OutputPreference
        End Get
        Set(value As String)
            _OutputPreference = value
        End Set
    End Property

    <JsonProperty("entities")>
    Public Property Entities() As SilaPlanEntities
        Get
            Return _Entities
        End Get
        Set(value As SilaPlanEntities)
            _Entities = value
        End Set
    End Property

    <JsonProperty("filters")>
    Public Property Filters() As List(Of VelratoPlanFilter)
        Get
            Return _Filters
        End Get
        Set(value As List(Of VelratoPlanFilter))
            _Filters = value
        End Set
    End Property

    <JsonProperty("date_range")>
    Public Property DateRange() As VelratoPlanDateRange
        Get
            Return _DateRange
        End Get
        Set(value As VelratoPlanDateRange)
            _DateRange = value
        End Set
    End Property

    <JsonProperty("group_by")>
    Public Property GroupBy() As List(Of String)
        Get
            Return _GroupBy
        End Get
        Set(value As List(Of String))
            _GroupBy = value
        End Set
    End Property

    <JsonProperty("sort")>
    Public Property Sort() As List(Of VelratoPlanSort)
        Get
            Return _Sort
        End Get
        Set(value As List(Of VelratoPlanSort))
            _Sort = value
        End Set
    End Property

    <JsonProperty("limit")>
    Public Property Limit() As Integer?
        Get
            Return _Limit
        End Get
        Set(value As Integer?)
            _Limit = value
        End Set
    End Property

    <JsonProperty("needs_resolution")>
    Public Property NeedsResolution() As List(Of String)
        Get
            Return _NeedsResolution
        End Get
        Set(value As List(Of String))
            _NeedsResolution = value
        End Set
    End Property

    <JsonProperty("ambiguities")>
    Public Property Ambiguities() As List(Of VelratoPlanAmbiguity)
        Get
            Return _Ambiguities
        End Get
        Set(value As List(Of VelratoPlanAmbiguity))
            _Ambiguities = value
        End Set
    End Property

    <JsonProperty("followup_mode")>
    Public Property FollowupMode() As String
        Get
            Return _FollowupMode
        End Get
        Set(value As String)
            _FollowupMode = value
        End Set
    End Property

    <JsonProperty("confidence")>
    Public Property Confidence() As Decimal?
        Get
            Return _Confidence
        End Get
        Set(value As Decimal?)
            _Confidence = value
        End Set
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Sets the defaults a plan starts with: version "1.0", intent "query", domain "unknown",
    ''' action "lookup", detail "summary", output "auto", follow-up "none", and empty lists. When
    ''' JSON is deserialized into this type, Newtonsoft runs this constructor first, so keys missing
    ''' from the JSON keep these defaults. A key sent as explicit null still overwrites its default
    ''' with Nothing.
    ''' </summary>
    Public Sub New()
        Version = "1.0"
        UserText = ""
        IntentType = "query"
        Domain = "unknown"
        Action = "lookup"
        Measure = ""
        DetailLevel = "summary"
        QueryShape = ""
        RequestedFields = New List(Of String)()
        RequiresSingleEntity = Nothing
        OutputPreference = "auto"
        ' The nested entities object comes with all its reference slots already filled by its own
        ' constructor.
        Entities = New SilaPlanEntities()
        Filters = New List(Of VelratoPlanFilter)()
        DateRange = New VelratoPlanDateRange()
        GroupBy = New List(Of String)()
        Sort = New List(Of VelratoPlanSort)()
        Limit = Nothing
        NeedsResolution = New List(Of String)()
        Ambiguities = New List(Of VelratoPlanAmbiguity)()
        FollowupMode = "none"
        Confidence = Nothing
    End Sub

    ''' <summary>
    ''' Makes a deep copy by serializing this plan to JSON and reading it back, so changing the
    ''' clone's lists or entities does not affect the original. Only what serializes survives the
    ''' round trip, and nested objects are copied only as far as their JSON form carries them. Each
    ''' call pays the full cost of serializing and parsing.
    ''' </summary>
    Public Function ClonePlan() As SilaQueryPlan
        Return JsonConvert.DeserializeObject(Of SilaQueryPlan)(JsonConvert.SerializeObject(Me))
    End Function

#End Region

End Class

''' <summary>
''' Groups the seven entity references a plan can hold. Each slot holds a VelratoEntityRef that is
''' created with its own type key.
''' </summary>
Public Class SilaPlanEntities
    Private _Customer As VelratoEntityRef
    Private _Item As VelratoEntityRef
    Private _Invoice As VelratoEntityRef
    Private _Account As VelratoEntityRef
    Private _Store As VelratoEntityRef
    Private _CostCenter As VelratoEntityRef
    Private _Barcode As VelratoEntityRef

#Region "Properties"

    <JsonProperty("customer")>
    Public Property Customer() As VelratoEntityRef
        Get
            Return _Customer
        End Get
        Set(value As VelratoEntityRef)
            _Customer = value
        End Set
    End Property

    <JsonProperty("item")>
    Public Property Item() As VelratoEntityRef
        Get
            Return _Item
        End Get
        Set(value As VelratoEntityRef)
            _Item = value
        End Set
    End Property

    <JsonProperty("invoice")>
    Public Property Invoice() As VelratoEntityRef
        Get
            Return _Invoice
        End Get
        Set(value As VelratoEntityRef)
            _Invoice = value
        End Set
    End Property

    <JsonProperty("account")>
    Public Property Account() As VelratoEntityRef
        Get
            Return _Account
        End Get
        Set(value As VelratoEntityRef)
            _Account = value
        End Set
    End Property

    <JsonProperty("store")>
    Public Property Store() As VelratoEntityRef
        Get
            Return _Store
        End Get
        Set(value As VelratoEntityRef)
            _Store = value
        End Set
    End Property

    <JsonProperty("cost_center")>
    Public Property CostCenter() As VelratoEntityRef
        Get
            Return _CostCenter
        End Get
        Set(value As VelratoEntityRef)
            _CostCenter = value
        End Set
    End Property

    <JsonProperty("barcode")>
    Public Property Barcode() As VelratoEntityRef
        Get
            Return _Barcode
        End Get
        Set(value As VelratoEntityRef)
            _Barcode = value
        End Set
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Fills every slot at once. Each slot's type key is the same string as its JSON property name.
    ''' </summary>
    Public Sub New()
        Customer = New VelratoEntityRef("customer")
        Item = New VelratoEntityRef("item")
        Invoice = New VelratoEntityRef("invoice")
        Account = New VelratoEntityRef("account")
        Store = New VelratoEntityRef("store")
        CostCenter = New VelratoEntityRef("cost_center")
        Barcode = New VelratoEntityRef("barcode")
    End Sub

    ''' <summary>
    ''' Looks up a slot by type name, ignoring case and surrounding spaces, so " Customer " returns
    ''' Customer. "tree" is accepted as an alias for Account, and "tree_cost" for CostCenter. An
    ''' unknown name or Nothing returns Nothing. The returned object is the live slot, so changes to
    ''' it change the plan itself.
    ''' </summary>
    Public Function GetRef(entityType As String) As VelratoEntityRef
        ' If(entityType, "") turns a Nothing argument into "" before Trim, so it falls through to
        ' Case Else instead of throwing.
        Select Case (If(entityType, "").Trim().ToLowerInvariant())
            Case "customer" : Return Customer
            Case "item" : Return Item
            Case "invoice" : Return Invoice
            Case "account", "tree" : Return Account
            Case "store" : Return Store
            Case "cost_center", "tree_cost" : Return CostCenter
            Case "barcode" : Return Barcode
            ' A known name can still give Nothing here if its slot was set to Nothing, for example
            ' by an explicit JSON null. Calling EnsureDefaults first prevents that.
            Case Else : Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Refills any slot that is Nothing with a fresh reference of the matching type, and leaves
    ''' filled slots as they are. Calling it again changes nothing. Run it after the slots may have
    ''' been cleared, such as after deserializing outside input, so that GetRef returns an object
    ''' for every known name.
    ''' </summary>
    Public Sub EnsureDefaults()
        If Customer Is Nothing Then Customer = New VelratoEntityRef("customer")
        If Item Is Nothing Then Item = New VelratoEntityRef("item")
        If Invoice Is Nothing Then Invoice = New VelratoEntityRef("invoice")
        If Account Is Nothing Then Account = New VelratoEntityRef("account")
        If Store Is Nothing Then Store = New VelratoEntityRef("store")
        If CostCenter Is Nothing Then CostCenter = New VelratoEntityRef("cost_center")
        If Barcode Is Nothing Then Barcode = New VelratoEntityRef("barcode")
    End Sub

#End Region

End Class
