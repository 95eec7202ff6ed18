' Holds the state of a pending plan for a chat, serialized by Newtonsoft.Json under snake_case
' keys. Its timestamps default to the moment the object is constructed.
Imports Newtonsoft.Json

Public Class SilaPendingPlanSession
    <JsonProperty("session_id")>
    Public Property SessionId As String = ""

    <JsonProperty("chat_id")>
    Public Property ChatId As Long = 0

    <JsonProperty("user_text")>
    Public Property UserText As String = ""

    <JsonProperty("original_user_text")>
    Public Property OriginalUserText As String = ""

    <JsonProperty("route_type")>
    Public Property RouteType As String = ""

    <JsonProperty("expected_entity_type")>
    Public Property ExpectedEntityType As String = ""

    <JsonProperty("last_prompt_type")>
    Public Property LastPromptType As String = ""

    <JsonProperty("semantic_signature")>
    Public Property SemanticSignature As String = ""

    ''' <summary>
    ''' This is a plain string, so the serializer writes it as a quoted JSON string value, not as a
    ''' nested object.
    ''' </summary>
    <JsonProperty("pending_plan_json")>
    Public Property PendingPlanJson As String = ""

    <JsonProperty("pending_entity_type")>
    Public Property PendingEntityType As String = ""

    <JsonProperty("created_at")>
    Public Property CreatedAt As DateTime = DateTime.Now

    ''' <summary>
    ''' This is computed from its own DateTime.Now call, so it can be a tick later than CreatedAt
    ''' plus 15 minutes. For example, a session created at 10:00 expires at 10:15, local time.
    ''' </summary>
    <JsonProperty("expires_at")>
    Public Property ExpiresAt As DateTime = DateTime.Now.AddMinutes(15)

    ''' <summary>
    ''' Starts as an empty list, so a new session never has null options.
    ''' </summary>
    <JsonProperty("options")>
    Public Property Options As List(Of VelratoSuggestionOption) = New List(Of VelratoSuggestionOption)
End Class
