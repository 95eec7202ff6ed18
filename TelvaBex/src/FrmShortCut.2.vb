' Gives the form a helper that builds an SVG image from SVG markup stored as a resource string.
Partial Class FrmShortCut
    Inherits DevExpress.XtraEditors.XtraForm

    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As DevExpress.Utils.Svg.SvgImage
        ' The resource text is encoded as UTF-8 bytes and parsed from an in-memory stream.
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

End Class
