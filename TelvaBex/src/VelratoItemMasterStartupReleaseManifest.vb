' Data contracts for a release manifest: a package version plus a list of files, each with a
' relative path and a SHA-256 string. Serialized member names come from the DataMember attributes.
Imports System.Security.Cryptography
Imports System.Runtime.Serialization
Imports System.Web.Script.Serialization

<DataContract>
Friend NotInheritable Class VelratoItemMasterReleaseManifest
    <DataMember(Name:="packageVersion")>
    Public Property PackageVersion As String
    <DataMember(Name:="files")>
    Public Property Files As List(Of VelratoItemMasterReleaseManifestFile)
End Class

<DataContract>
Friend NotInheritable Class VelratoItemMasterReleaseManifestFile
    <DataMember(Name:="relativePath")>
    Public Property RelativePath As String
    <DataMember(Name:="sha256")>
    Public Property Sha256 As String
End Class
