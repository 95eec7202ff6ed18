' Plain data holder describing one workspace ribbon command: its source item and document type,
' how it is captioned and drawn, and flags for its state and use, each with a default.
Imports System.Drawing
Imports DevExpress.Utils.Svg

Public Class SilaWorkspaceRibbonCommand
    Public Property SourceBarItemName As String = ""
    Public Property DocumentType As Integer = 0

    Public Property Caption As String = ""
    Public Property SvgImage As SvgImage = Nothing
    Public Property RasterImage As Image = Nothing
    Public Property Enabled As Boolean = True
    Public Property Visible As Boolean = True
    Public Property CanUseAsStandaloneCommand As Boolean = True
    Public Property AllowMultiple As Boolean = False
End Class
