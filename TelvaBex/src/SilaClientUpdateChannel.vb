' Plain data classes describe a client update: an offer, and a manifest of files with sizes and
' SHA-256 values plus lists of removed, protected and no-body paths. The manifest's two path
' checks share one helper, SilaClientUpdateChannel.IsProtectedPath, and pass it different lists.
' The offer's IsOffer property tests three of its fields.
Imports System.Collections.Generic
Imports System.IO

Public NotInheritable Class SilaClientUpdateManifestEntry
    Public Property Path As String = ""
    Public Property Size As Long
    Public Property Sha256 As String = ""
End Class

Public NotInheritable Class SilaClientUpdateManifest
    Public Property Schema As String = ""
    Public Property Product As String = ""
    Public Property Version As String = ""
    Public Property FilesBase As String = ""
    ''' <summary>
    ''' Every list starts empty rather than Nothing, so callers can enumerate it without a null
    ''' check unless something assigns Nothing.
    ''' </summary>
    Public Property Files As List(Of SilaClientUpdateManifestEntry) = New List(Of SilaClientUpdateManifestEntry)()
    Public Property Removed As List(Of String) = New List(Of String)()
    Public Property Protect As List(Of String) = New List(Of String)()
    Public Property NoBody As List(Of String) = New List(Of String)()
    Public Property RequiresFullSetup As Boolean
    Public Property MinimumClientVersion As String = ""

    Public Function IsProtected(relativePath As String) As Boolean
        Return SilaClientUpdateChannel.IsProtectedPath(relativePath, Protect)
    End Function

    Public Function HasNoBody(relativePath As String) As Boolean
        ' This runs the same matching as IsProtected, but against NoBody instead of Protect.
        Return SilaClientUpdateChannel.IsProtectedPath(relativePath, NoBody)
    End Function
End Class

Public NotInheritable Class SilaClientUpdateOffer
    Public Property ResultCode As String = ""
    Public Property Version As String = ""
    Public Property ManifestUrl As String = ""
    Public Property WebServerManifestUrl As String = ""
    Public Property SetupUrl As String = ""
    Public Property SetupSha256 As String = ""
    Public Property SetupBytes As Long
    Public Property FilesUrl As String = ""
    Public Property FilesSha256 As String = ""
    Public Property RequiresFullSetup As Boolean
    Public Property MinimumClientVersion As String = ""
    Public Property NotesAr As String = ""
    Public Property WhatsNewJson As String = ""

    Public ReadOnly Property IsOffer As Boolean
        Get
            ' The ResultCode match ignores case, so "ok" counts. With ResultCode "OK", Version
            ' "2.1" and a blank SetupUrl, the result is False. ManifestUrl and FilesUrl are not
            ' checked.
            Return String.Equals(ResultCode, "OK", StringComparison.OrdinalIgnoreCase) AndAlso
                   Not String.IsNullOrWhiteSpace(Version) AndAlso
                   Not String.IsNullOrWhiteSpace(SetupUrl)
        End Get
    End Property
End Class
