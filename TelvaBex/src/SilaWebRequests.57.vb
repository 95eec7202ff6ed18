' Checks the optional marble block of a desktop request body and either returns it as a JObject or
' raises a WEB_INVALID_ENVELOPE rejection naming the failing field.
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    Private Shared Function ReadDesktopMarble(ByVal body As JObject, ByVal kind As Integer) As JObject
        Dim M As JToken = body("marble")
        ' An absent or null marble is allowed and returns Nothing.
        If M Is Nothing OrElse M.Type = JTokenType.Null Then Return Nothing
        Dim MO As JObject = TryCast(M, JObject)
        ' Rejected when marble is not an object, when desktopRequestActive is False, or when kind
        ' is outside 1, 3, 5 and 17; for example, kind 2 fails here.
        If MO Is Nothing OrElse desktopRequestActive = False OrElse
                (kind <> 1 AndAlso kind <> 3 AndAlso kind <> 5 AndAlso kind <> 17) Then _
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "marble")
        Allow(MO, "marble.", MarbleBlockFields)
        If TryCast(MO("groups"), JArray) Is Nothing OrElse CType(MO("groups"), JArray).Count = 0 Then _
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "marble.groups")
        ' Unlike groups, an empty operations array passes.
        If TryCast(MO("operations"), JArray) Is Nothing Then _
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "marble.operations")
        ' The object returned is the one held inside body, not a copy.
        Return MO
    End Function

End Class
