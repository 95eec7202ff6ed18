' Gives the form a helper that turns SVG markup stored as resource strings into DevExpress SVG
' images.
Partial Class FrmItem
    Inherits DevExpress.XtraEditors.XtraForm

    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As DevExpress.Utils.Svg.SvgImage
        ' The resource text is UTF-8 encoded into a memory stream because FromStream parses bytes.
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

End Class
