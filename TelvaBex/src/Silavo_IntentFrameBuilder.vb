' Defines the data shapes for a parsed request and how they map to JSON. SilaIntentFrame holds the
' raw and normalized text, string classifications, and lists of entities, filters, requested
' fields and missing slots. Each of its properties maps to a snake_case key through a
' Newtonsoft.Json JsonProperty attribute. Its list properties start as empty lists, so a newly
' constructed frame can be iterated without null checks. SilaIntentFrameBuildResult pairs a frame
' with a SilaQueryPlan and with flags for how the result was reached.
Imports Newtonsoft.Json

Public Class SilaIntentFrame

    <JsonProperty("version")>
    Public Property Version As String = "1.0"

    <JsonProperty("raw_text")>
    Public Property RawText As String = ""

    <JsonProperty("normalized_text")>
    Public Property NormalizedText As String = ""

    <JsonProperty("operation_type")>
    Public Property OperationType As String = "read_only"

    <JsonProperty("intent_key")>
    Public Property IntentKey As String = ""

    <JsonProperty("domain")>
    Public Property Domain As String = "unknown"

    <JsonProperty("action")>
    Public Property Action As String = ""

    <JsonProperty("query_shape")>
    Public Property QueryShape As String = ""

    <JsonProperty("entities")>
    Public Property Entities As New List(Of SilaIntentEntity)

    <JsonProperty("filters")>
    Public Property Filters As New List(Of SilaIntentFilter)

    <JsonProperty("requested_fields")>
    Public Property RequestedFields As New List(Of String)

    ''' <summary>
    ''' Unlike the list properties, DateRange starts as Nothing, so it serializes as null until it
    ''' is assigned.
    ''' </summary>
    <JsonProperty("date_range")>
    Public Property DateRange As VelratoPlanDateRange = Nothing

    <JsonProperty("output_preference")>
    Public Property OutputPreference As String = "auto"

    ''' <summary>
    ''' A frame whose confidence is never set reads as 0D.
    ''' </summary>
    <JsonProperty("confidence")>
    Public Property Confidence As Decimal = 0D

    <JsonProperty("missing_slots")>
    Public Property MissingSlots As New List(Of SilaIntentMissingSlot)

    <JsonProperty("should_ask_user")>
    Public Property ShouldAskUser As Boolean = False

    <JsonProperty("clarification_question")>
    Public Property ClarificationQuestion As String = ""

End Class

Public Class SilaIntentEntity

    <JsonProperty("type")>
    Public Property Type As String = ""

    <JsonProperty("text")>
    Public Property Text As String = ""

    ''' <summary>
    ''' Id is nullable, so an entity without an id serializes as null instead of 0.
    ''' </summary>
    <JsonProperty("id")>
    Public Property Id As Integer? = Nothing

    <JsonProperty("name")>
    Public Property Name As String = ""

    <JsonProperty("required")>
    Public Property Required As Boolean = False

End Class

Public Class SilaIntentFilter

    <JsonProperty("field")>
    Public Property Field As String = ""

    ''' <summary>
    ''' The brackets let the VB keyword Operator serve as a property name; the JSON key is still
    ''' "operator".
    ''' </summary>
    <JsonProperty("operator")>
    Public Property [Operator] As String = "="

    <JsonProperty("value")>
    Public Property Value As String = ""

    <JsonProperty("values")>
    Public Property Values As New List(Of String)

    <JsonProperty("value_to")>
    Public Property ValueTo As String = ""

End Class

Public Class SilaIntentMissingSlot
    <JsonProperty("slot_name")>
    Public Property SlotName As String = ""

    <JsonProperty("prompt")>
    Public Property Prompt As String = ""
End Class

''' <summary>
''' This class and the build result below have no JsonProperty attributes, so Newtonsoft would use
''' their property names unchanged as JSON keys.
''' </summary>
Public Class SilaIntentClarification
    Public Property ShouldAsk As Boolean = False
    Public Property Question As String = ""
End Class

Public Class SilaIntentFrameBuildResult
    Public Property Frame As SilaIntentFrame = Nothing
    Public Property Plan As SilaQueryPlan = Nothing

    Public Property UsedAi As Boolean = False
    Public Property UsedDeterministic As Boolean = False
    Public Property ShouldUseRoute As Boolean = False
    Public Property ShouldAskUser As Boolean = False

    Public Property FailureReason As String = ""
End Class
