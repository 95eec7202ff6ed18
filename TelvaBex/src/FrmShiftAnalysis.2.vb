' Gives the form a helper that turns SVG markup stored as resource strings into DevExpress
' SvgImage objects.
Partial Class FrmShiftAnalysis
    Inherits DevExpress.XtraEditors.XtraForm

    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As DevExpress.Utils.Svg.SvgImage
        ' Encodes the resource text as UTF-8 bytes so SvgImage.FromStream can parse it from
        ' memory.
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

End Class
