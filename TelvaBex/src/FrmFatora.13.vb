' Adds to the form a shared helper that rebuilds an SVG image from markup kept as text in the
' form's resources.
Imports System.ComponentModel
Imports DevExpress.LookAndFeel
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.XtraDataLayout
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraWaitForm
Imports ZaldaTor
Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Data
Imports System.Text

Partial Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The resource must be stored as a string; its text is encoded as UTF-8 bytes and wrapped in a
    ''' memory stream that FromStream parses into the image.
    ''' </summary>
    Private Shared Function LoadSvg(ByVal resources As System.ComponentModel.ComponentResourceManager, ByVal key As String) As DevExpress.Utils.Svg.SvgImage
        ' An absent key makes GetString return Nothing, and GetBytes then throws instead of
        ' yielding an empty image.
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function
End Class
