' Builds one shared Json.NET settings object for the package models: invariant culture, ISO dates
' that keep their DateTimeKind, nulls omitted when writing, and unknown JSON members ignored when
' reading. Settings returns the same instance every time, so changing it affects every caller.
Imports System.Globalization
Imports Newtonsoft.Json

Public NotInheritable Class SilaReligiousJson
    Private Shared ReadOnly SharedSettings As JsonSerializerSettings = CreateSettings()

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Settings As JsonSerializerSettings
        Get
            Return SharedSettings
        End Get
    End Property

    Private Shared Function CreateSettings() As JsonSerializerSettings
        Return New JsonSerializerSettings With {
            .Culture = CultureInfo.InvariantCulture,
            .DateFormatHandling = DateFormatHandling.IsoDateFormat,
            .DateTimeZoneHandling = DateTimeZoneHandling.RoundtripKind,
            .NullValueHandling = NullValueHandling.Ignore,
            .MissingMemberHandling = MissingMemberHandling.Ignore
        }
    End Function
End Class
