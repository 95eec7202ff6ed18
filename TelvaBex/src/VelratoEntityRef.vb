' Defines the JSON data shapes, keyed by snake_case names through Newtonsoft.Json attributes, for
' entity references, plan filters, date ranges, sorting, ambiguities with suggested options, and a
' resolution result that pairs a plan with ambiguity and missing-entity details. String properties
' default to empty text and lists to new instances, so members that JSON omits never read as
' Nothing. The only behavior is entity-type normalization in one constructor and a check for
' user-supplied values.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports Newtonsoft.Json

Public Class VelratoEntityRef
    <JsonProperty("entity_type")>
    Public Property EntityType As String = ""

    <JsonProperty("text")>
    Public Property Text As String = ""

    <JsonProperty("id")>
    Public Property Id As Integer?

    <JsonProperty("name")>
    Public Property Name As String = ""

    <JsonProperty("code")>
    Public Property Code As String = ""

    <JsonProperty("match_mode")>
    Public Property MatchMode As String = ""

    <JsonProperty("resolved")>
    Public Property Resolved As Boolean = False

    Public Sub New()
    End Sub

    Public Sub New(entityTypeValue As String)
        ' Trims and lowercases with the invariant culture, so " Customer " becomes "customer"; a
        ' Nothing argument yields an empty type rather than throwing.
        EntityType = If(entityTypeValue, "").Trim().ToLowerInvariant()
    End Sub

    Public Function HasUserValue() As Boolean
        ' Id counts whenever HasValue is true, so an Id of 0 still returns True; EntityType,
        ' MatchMode and Resolved are ignored. Example: Text "  " with every other member empty and
        ' Id Nothing returns False.
        Return Not String.IsNullOrWhiteSpace(Text) OrElse Not String.IsNullOrWhiteSpace(Name) OrElse Not String.IsNullOrWhiteSpace(Code) OrElse Id.HasValue
    End Function
End Class

Public Class VelratoPlanFilter
    <JsonProperty("field")>
    Public Property Field As String = ""

    ''' <summary>
    ''' Defaults to "=" when the JSON omits the operator; the brackets are needed because Operator
    ''' is a VB keyword.
    ''' </summary>
    <JsonProperty("operator")>
    Public Property [Operator] As String = "="

    <JsonProperty("value")>
    Public Property Value As String = ""

    <JsonProperty("value_to")>
    Public Property ValueTo As String = ""
End Class

Public Class VelratoPlanDateRange
    ''' <summary>
    ''' Defaults to "none" when the JSON omits kind.
    ''' </summary>
    <JsonProperty("kind")>
    Public Property Kind As String = "none"

    <JsonProperty("from")>
    Public Property From As String = ""

    <JsonProperty("to")>
    Public Property [To] As String = ""
End Class

Public Class VelratoPlanSort
    <JsonProperty("field")>
    Public Property Field As String = ""

    <JsonProperty("direction")>
    Public Property Direction As String = "desc"
End Class

Public Class VelratoPlanAmbiguity
    <JsonProperty("entity_type")>
    Public Property EntityType As String = ""

    <JsonProperty("source_text")>
    Public Property SourceText As String = ""

    <JsonProperty("reason")>
    Public Property Reason As String = ""

    <JsonProperty("options")>
    Public Property Options As List(Of VelratoSuggestionOption) = New List(Of VelratoSuggestionOption)()
End Class

Public Class VelratoSuggestionOption
    <JsonProperty("entity_type")>
    Public Property EntityType As String = ""

    ''' <summary>
    ''' Non-nullable, so a missing entity_id deserializes as 0, unlike the nullable Id on the entity
    ''' reference.
    ''' </summary>
    <JsonProperty("entity_id")>
    Public Property EntityId As Integer = 0

    <JsonProperty("label")>
    Public Property Label As String = ""

    <JsonProperty("secondary_label")>
    Public Property SecondaryLabel As String = ""

    ''' <summary>
    ''' Nullable, so an absent score stays distinct from a score of zero.
    ''' </summary>
    <JsonProperty("score")>
    Public Property Score As Decimal?

    <JsonProperty("payload")>
    Public Property Payload As String = ""

    <JsonProperty("match_mode")>
    Public Property MatchMode As String = ""
End Class

Public Class VelratoResolutionResult
    Public Property Plan As SilaQueryPlan = Nothing

    ''' <summary>
    ''' Stored separately and not computed from the count of Ambiguities.
    ''' </summary>
    Public Property HasAmbiguity As Boolean = False

    Public Property MissingRequiredEntityType As String = ""

    Public Property MissingRequiredEntityMessage As String = ""

    Public Property Ambiguities As List(Of VelratoPlanAmbiguity) = New List(Of VelratoPlanAmbiguity)()
End Class
