' Adds a shared helper to the form that turns SVG markup, stored as a string in the form's
' resources, into a DevExpress SvgImage.
#Region "Imports"

Imports System.ComponentModel
Imports System.Data.Common
Imports System.IO
Imports System.Resources
Imports System.Text
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraTab

Imports Microsoft

#End Region

Partial Public Class FrmBranchServerSetup
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Controls"

#End Region

#Region "Svg Loading"

    ''' <summary>
    ''' The key must name a string resource. Its text is encoded as UTF-8 bytes and wrapped in a
    ''' memory stream for SvgImage to parse. If the key is missing, GetString returns Nothing and
    ''' the encoding step throws.
    ''' </summary>
    Private Shared Function LoadSvg(ByVal resources As ComponentResourceManager,
                             ByVal key As String) As SvgImage
        ' Resources.resx ma`lumotlarini olish
        Dim svgContent As String = resources.GetString(key)

        ' Byte massiviga aylantiring va SvgImage ni yuklang
        Return SvgImage.FromStream(New MemoryStream(Encoding.UTF8.GetBytes(svgContent)))
    End Function

#End Region

#Region "Variables"

#End Region

End Class
