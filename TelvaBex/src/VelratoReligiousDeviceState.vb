' Holds one device's notification switches, manifest caching values and the record of already
' delivered events as a JSON-serializable object, with each property's JSON name fixed by its
' JsonProperty attribute so renaming a property does not change the stored form.
Imports Newtonsoft.Json

Public NotInheritable Class VelratoReligiousDeviceState
    <JsonProperty("cityOverrideCode")>
    Public Property CityOverrideCode As String

    <JsonProperty("mutePrayerNotifications")>
    Public Property MutePrayerNotifications As Boolean

    <JsonProperty("muteDailyContentNotifications")>
    Public Property MuteDailyContentNotifications As Boolean

    <JsonProperty("muteOccasionNotifications")>
    Public Property MuteOccasionNotifications As Boolean

    <JsonProperty("soundEnabled")>
    Public Property SoundEnabled As Boolean

    <JsonProperty("manifestETag")>
    Public Property ManifestETag As String

    <JsonProperty("lastManifestCheckUtc")>
    Public Property LastManifestCheckUtc As DateTimeOffset?

    <JsonProperty("lastTrustedUtc")>
    Public Property LastTrustedUtc As DateTimeOffset?

    <JsonProperty("emergencyReligiousNotificationsDisabled")>
    Public Property EmergencyReligiousNotificationsDisabled As Boolean

    <JsonProperty("lastAcceptedReligiousManifestSequence")>
    Public Property LastAcceptedReligiousManifestSequence As Long

    <JsonProperty("lastAcceptedReligiousManifestSha256")>
    Public Property LastAcceptedReligiousManifestSha256 As String

    <JsonProperty("deliveredEvents")>
    Public Property DeliveredEvents As New Dictionary(Of String, DateTimeOffset)(StringComparer.OrdinalIgnoreCase)
End Class
