' Settings tab page whose icon is SVG text from resources, drawn at 18 by 18.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraTab

Public Class SilaWebTab
    Inherits XtraTabPage

    Public Sub New()
        ' Resources come from SilaWebSettingsControl, so TabWebSvg must exist there, or GetBytes
        ' receives Nothing and throws.
        Dim resources As New ComponentResourceManager(GetType(SilaWebSettingsControl))
        MyBase.Name = "SilaWebSettingsPage"
        Text = "سيلا ويب"
        ImageOptions.SvgImage = SvgImage.FromStream(New MemoryStream(Encoding.UTF8.GetBytes(resources.GetString("TabWebSvg"))))
        ImageOptions.SvgImageSize = New Size(18, 18)
    End Sub
End Class
