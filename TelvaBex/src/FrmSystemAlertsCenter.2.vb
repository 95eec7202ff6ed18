' Turns a string resource, looked up by key, into a DevExpress SVG image by parsing its UTF-8
' bytes.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid

Partial Class FrmSystemAlertsCenter
    Inherits DevExpress.XtraEditors.XtraForm

    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As DevExpress.Utils.Svg.SvgImage
        ' An absent key yields Nothing from GetString, and GetBytes then throws, so the key must
        ' exist.
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

End Class
