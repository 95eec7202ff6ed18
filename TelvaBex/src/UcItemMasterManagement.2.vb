' Builds DevExpress SVG images from SVG markup kept as string resources.
Partial Class UcItemMasterManagement
    Inherits DevExpress.XtraEditors.XtraUserControl

    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As DevExpress.Utils.Svg.SvgImage
        ' The resource text is UTF-8 encoded into an in-memory stream, since FromStream reads
        ' bytes.
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

End Class
