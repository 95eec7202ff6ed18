' Builds a DevExpress SVG image from SVG markup stored as a string in the form's resources.
Imports System.IO
Imports System.Text

Partial Class FrmTreeHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As DevExpress.Utils.Svg.SvgImage
        ' The resource string is encoded as UTF-8 bytes and parsed through an in-memory stream.
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New MemoryStream(Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function
End Class
