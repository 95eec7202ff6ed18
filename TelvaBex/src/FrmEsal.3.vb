' Turns SVG markup stored as a string resource into a DevExpress SvgImage.
Partial Class FrmEsal
    Inherits DevExpress.XtraEditors.XtraForm

    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As DevExpress.Utils.Svg.SvgImage
        ' Encodes the resource text as UTF-8 bytes so FromStream can read it.
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function
End Class
