' Defines the JSON shape of a semantic decision about a user's query: domain, query shape,
' requested fields, filters, named entities, date range, grouping, sorting and limit, mapped to
' snake_case names through Newtonsoft attributes. Property initializers give usable defaults for
' keys the JSON omits. SilaDecisionEntities holds one reference per entity kind and can look them
' up by type name or restore missing ones. Two result classes carry the outcome of validating a
' decision and of building a query plan from it, including whether it fell back to the legacy
' path.
Imports Newtonsoft.Json

Public Class SilaSemanticDecision
    ''' <summary>
    ''' Nullable properties such as RequiresSingleEntity, Confidence and Limit stay Nothing when the
    ''' JSON omits them, which keeps "not given" apart from False or zero.
    ''' </summary>
    <JsonProperty("version")> Public Property Version As String = "2.0"
    <JsonProperty("user_text")> Public Property UserText As String = ""
    <JsonProperty("domain")> Public Property Domain As String = "unknown"
    <JsonProperty("query_shape")> Public Property QueryShape As String = ""
    <JsonProperty("requested_fields")> Public Property RequestedFields As List(Of String) = New List(Of String)()
    <JsonProperty("filters")> Public Property Filters As List(Of SilaDecisionFilter) = New List(Of SilaDecisionFilter)()
    <JsonProperty("requires_single_entity")> Public Property RequiresSingleEntity As Boolean? = Nothing
    <JsonProperty("output_preference")> Public Property OutputPreference As String = "auto"
    <JsonProperty("confidence")> Public Property Confidence As Decimal? = Nothing

    <JsonProperty("entities")> Public Property Entities As SilaDecisionEntities = New SilaDecisionEntities()
    <JsonProperty("date_range")> Public Property DateRange As VelratoPlanDateRange = New VelratoPlanDateRange()
    <JsonProperty("group_by")> Public Property GroupBy As List(Of String) = New List(Of String)()
    <JsonProperty("sort")> Public Property Sort As List(Of VelratoPlanSort) = New List(Of VelratoPlanSort)()
    <JsonProperty("limit")> Public Property Limit As Integer? = Nothing
End Class

Public Class SilaDecisionEntities
    ''' <summary>
    ''' Each reference starts tagged with its own entity type, so a consumer can read the type from
    ''' the reference itself.
    ''' </summary>
    <JsonProperty("customer")> Public Property Customer As SilaDecisionEntityRef = New SilaDecisionEntityRef("customer")
    <JsonProperty("item")> Public Property Item As SilaDecisionEntityRef = New SilaDecisionEntityRef("item")
    <JsonProperty("invoice")> Public Property Invoice As SilaDecisionEntityRef = New SilaDecisionEntityRef("invoice")
    <JsonProperty("account")> Public Property Account As SilaDecisionEntityRef = New SilaDecisionEntityRef("account")
    <JsonProperty("store")> Public Property Store As SilaDecisionEntityRef = New SilaDecisionEntityRef("store")
    <JsonProperty("barcode")> Public Property Barcode As SilaDecisionEntityRef = New SilaDecisionEntityRef("barcode")

    ''' <summary>
    ''' The name is trimmed and compared in lower case, and "tree" is an alias for the account
    ''' reference: " Tree " returns Account, while Nothing or an unknown name returns Nothing.
    ''' </summary>
    Public Function GetRef(entityType As String) As SilaDecisionEntityRef
        Select Case If(entityType, "").Trim.ToLowerInvariant
            Case "customer" : Return Customer
            Case "item" : Return Item
            Case "invoice" : Return Invoice
            Case "account", "tree" : Return Account
            Case "store" : Return Store
            Case "barcode" : Return Barcode
            Case Else : Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' An explicit JSON null replaces an initializer with Nothing during deserialization; this puts
    ''' a tagged empty reference back, but it does not re-tag a reference whose EntityType is empty.
    ''' </summary>
    Public Sub EnsureDefaults()
        If Customer Is Nothing Then Customer = New SilaDecisionEntityRef("customer")
        If Item Is Nothing Then Item = New SilaDecisionEntityRef("item")
        If Invoice Is Nothing Then Invoice = New SilaDecisionEntityRef("invoice")
        If Account Is Nothing Then Account = New SilaDecisionEntityRef("account")
        If Store Is Nothing Then Store = New SilaDecisionEntityRef("store")
        If Barcode Is Nothing Then Barcode = New SilaDecisionEntityRef("barcode")
    End Sub
End Class

Public Class SilaDecisionEntityRef
    <JsonProperty("entity_type")> Public Property EntityType As String = ""
    <JsonProperty("text")> Public Property Text As String = ""
    <JsonProperty("id")> Public Property Id As Integer? = Nothing
    <JsonProperty("name")> Public Property Name As String = ""
    <JsonProperty("code")> Public Property Code As String = ""

    ''' <summary>
    ''' The parameterless constructor leaves EntityType empty; the deserializer can fill it from
    ''' "entity_type".
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(entityType As String)
        Me.EntityType = If(entityType, "").Trim.ToLowerInvariant
    End Sub

    ''' <summary>
    ''' EntityType is ignored here, and an Id of 0 still counts as a user value because only
    ''' HasValue is tested.
    ''' </summary>
    Public Function HasUserValue() As Boolean
        Return Not String.IsNullOrWhiteSpace(Text) OrElse Not String.IsNullOrWhiteSpace(Name) OrElse Not String.IsNullOrWhiteSpace(Code) OrElse Id.HasValue
    End Function
End Class

Public Class SilaDecisionFilter
    <JsonProperty("field")> Public Property Field As String = ""
    ''' <summary>
    ''' Brackets are needed because Operator is a reserved word; filters default to "=".
    ''' </summary>
    <JsonProperty("operator")> Public Property [Operator] As String = "="
    <JsonProperty("value")> Public Property Value As String = ""
    <JsonProperty("value_to")> Public Property ValueTo As String = ""
End Class

Public Class SilaDecisionValidationResult
    ''' <summary>
    ''' Both flags default to False, so a result counts as failed until it is set explicitly.
    ''' </summary>
    Public Property IsValid As Boolean = False
    Public Property IsSupportedForExecution As Boolean = False
    Public Property FailureReason As String = ""
    Public Property Decision As SilaSemanticDecision = Nothing
End Class

Public Class SilaSemanticDecisionBuildResult
    Public Property UsedAiDecision As Boolean = False
    ''' <summary>
    ''' FallbackReason explains why the legacy path was taken, and ShadowLegacyPlan can hold a
    ''' legacy plan beside the AI-built Plan.
    ''' </summary>
    Public Property FallbackToLegacy As Boolean = False
    Public Property FallbackReason As String = ""
    Public Property Decision As SilaSemanticDecision = Nothing
    Public Property Plan As SilaQueryPlan = Nothing
    Public Property ShadowLegacyPlan As SilaQueryPlan = Nothing
End Class
