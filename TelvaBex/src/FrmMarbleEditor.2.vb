' Supplies a shared helper for the editor form that turns SVG markup, stored as a string resource,
' into a DevExpress SVG image.
Imports System.ComponentModel
Imports System.IO
Imports System.Text

Partial Class FrmMarbleEditor
    Inherits DevExpress.XtraEditors.XtraForm

    ' ── Header icons ────────────────────────────────────────────────────────────

    Private Shared Function LoadSvg(resources As ComponentResourceManager, key As String) As DevExpress.Utils.Svg.SvgImage
        ' The markup is encoded as UTF-8 bytes and wrapped in a memory stream because the image is
        ' read from a stream; a missing key makes GetString return Nothing, and GetBytes then
        ' throws.
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New MemoryStream(Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    ' ── Control declarations ────────────────────────────────────────────────────

    ' ── Lines ──────────────────────────────────────────────────────────────────

    ' ── Edges ──────────────────────────────────────────────────────────────────

    ' ── Operations ─────────────────────────────────────────────────────────────

End Class
