' Turns SVG markup held as a string resource of the form into a DevExpress SvgImage.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Partial Class FrmMarbleCatalog
    Inherits DevExpress.XtraEditors.XtraForm

    Private Shared Function LoadSvg(resources As ComponentResourceManager, key As String) As SvgImage
        ' SvgImage reads from a stream, so the resource text is encoded as UTF-8 bytes and wrapped
        ' in a MemoryStream.
        Return SvgImage.FromStream(New MemoryStream(Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

End Class
