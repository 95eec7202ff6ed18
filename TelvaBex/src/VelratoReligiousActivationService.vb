' Defines the data shapes for a remote religious-content manifest, mapped to JSON key names
' through Newtonsoft attributes, and a plain result record whose flags and fields report the
' outcome of an update check.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Collections.Generic
Imports System.Net.Http
Imports System.Security.Cryptography

Public NotInheritable Class VelratoReligiousRemoteManifest
    ''' <summary>
    ''' Each JsonProperty attribute fixes the JSON key name, so renaming the VB property leaves the
    ''' key it reads unchanged.
    ''' </summary>
    <JsonProperty("schemaVersion")> Public Property SchemaVersion As Integer
    <JsonProperty("releaseSequence")> Public Property ReleaseSequence As Long
    <JsonProperty("generatedUtc")> Public Property GeneratedUtc As DateTimeOffset
    <JsonProperty("keyId")> Public Property KeyId As String
    <JsonProperty("minClientVersion")> Public Property MinClientVersion As String
    <JsonProperty("basePackage")> Public Property BasePackage As SilaReligiousRemotePackageEntry
    ''' <summary>
    ''' These lists start empty, so when the JSON omits these keys they stay non-null.
    ''' </summary>
    <JsonProperty("updates")> Public Property Updates As New List(Of SilaReligiousRemotePackageEntry)()
    <JsonProperty("revokedPackageIds")> Public Property RevokedPackageIds As New List(Of String)()
    <JsonProperty("rollback")> Public Property Rollback As SilaReligiousRemoteRollback
    <JsonProperty("disableReligiousNotifications")> Public Property DisableReligiousNotifications As Boolean
End Class

''' <summary>
''' Each flag is a separate Boolean with no cross-checks here, so its combinations depend entirely
''' on whoever fills it.
''' </summary>
Public NotInheritable Class VelratoReligiousUpdateResult
    Public Property Checked As Boolean
    Public Property NotModified As Boolean
    Public Property ManifestAccepted As Boolean
    Public Property Updated As Boolean
    Public Property PackageId As String
    Public Property ReleaseSequence As Long
    Public Property EmergencyNotificationsDisabled As Boolean
    Public Property ErrorMessage As String
End Class
