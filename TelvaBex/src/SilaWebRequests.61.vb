' Supplies shared SVG icons for document action buttons; the partial SilaWebRequests class
' declared here is empty. SilaDocumentActionVisuals loads its three icons from its resource file
' once, when the class is first used, and its methods swap them onto a given SimpleButton.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Dynamic
Imports System.IO
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text
Imports System.Text.Json
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports TelvaBex.SilaShiftService
Imports TelvaBex.SilaReportHeaderService
Imports DevExpress.XtraReports.UI
Partial Public NotInheritable Class SilaWebRequests

End Class

Public NotInheritable Class SilaDocumentActionVisuals
    Private Shared ReadOnly Resources As New System.ComponentModel.ComponentResourceManager(GetType(SilaDocumentActionVisuals))
    ''' <summary>
    ''' Shared initializers run in declaration order, so Resources must stay above these icon fields
    ''' or LoadSvg would find it unset.
    ''' </summary>
    Private Shared ReadOnly PostIcon As SvgImage = LoadSvg("PostSvg")
    Private Shared ReadOnly SuspendIcon As SvgImage = LoadSvg("SuspendSvg")
    Private Shared ReadOnly LockIcon As SvgImage = LoadSvg("LockSvg")

    Private Sub New()
    End Sub

    Private Shared Function LoadSvg(ByVal key As String) As SvgImage
        ' The resource entry holds SVG markup as text, which is encoded as UTF-8 bytes so SvgImage
        ' can read it as a stream.
        Using resourceStream As New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(Resources.GetString(key)))
            Return SvgImage.FromStream(resourceStream)
        End Using
    End Function

    Public Shared Sub ApplyIcon(ByVal button As SimpleButton, ByVal posting As Boolean, Optional ByVal size As Integer = 22)
        ' Clears any raster image so only the SVG image stays set.
        button.ImageOptions.Image = Nothing
        button.ImageOptions.SvgImage = If(posting, PostIcon, SuspendIcon)
        button.ImageOptions.SvgImageSize = New Size(size, size)
        ' The accessible name follows the same posting flag as the icon.
        button.AccessibleName = If(posting, "اعتماد المستند", "تعليق المستند")
    End Sub

    Public Shared Sub ApplyLockIcon(ByVal button As SimpleButton)
        button.ImageOptions.Image = Nothing
        button.ImageOptions.SvgImage = LockIcon
        ' Unlike ApplyIcon, the size is fixed and AccessibleName is left unchanged, so a name set
        ' earlier stays on the button.
        button.ImageOptions.SvgImageSize = New Size(32, 32)
    End Sub
End Class
