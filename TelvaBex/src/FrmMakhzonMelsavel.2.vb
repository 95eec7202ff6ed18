' Adds a helper that builds a DevExpress SVG image from a string resource stored for this form.
Partial Class FrmMakhzonMelsavel
    Inherits DevExpress.XtraEditors.XtraForm

    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As DevExpress.Utils.Svg.SvgImage
        ' Reads the text for the key, encodes it as UTF-8 bytes, and parses those bytes as SVG.
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function
End Class
