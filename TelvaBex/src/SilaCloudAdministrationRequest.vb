' Parameter set for administration calls, serialized with Newtonsoft.Json; the two password
' properties are left out of the JSON when they are Nothing.
Imports Newtonsoft.Json


''' <summary>
''' Struktur der verwendeten Parameter bei Administrationsaufrufen.
''' </summary>
Public Class SilaCloudAdministrationRequest

#Region "public properties"
    Public Property RequestId As Guid

    Public Property Action As String

    ''' <summary>
    ''' Nullable, and still written as null when unset, since only the passwords ignore Nothing.
    ''' </summary>
    Public Property CompanyId As Guid?

    Public Property CustomerName As String

    Public Property Contact As String

    Public Property CompanyName As String

    ''' <summary>
    ''' A new request carries 15 trial days, so the JSON holds 15 unless a caller overrides it.
    ''' </summary>
    Public Property TrialDays As Integer = 15

    Public Property Confirmation As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property InitialPassword As String

    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    Public Property AdministrationPassword As String

#End Region


End Class
