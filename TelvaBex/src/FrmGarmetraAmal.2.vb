' Turns an SVG resource string into an image by encoding the text as UTF-8 and reading it through
' a memory stream.
Partial Class FrmGarmetraAmal
    Inherits DevExpress.XtraEditors.XtraForm

    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As DevExpress.Utils.Svg.SvgImage
        ' A missing key makes GetString return Nothing, so GetBytes throws.
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function
End Class
