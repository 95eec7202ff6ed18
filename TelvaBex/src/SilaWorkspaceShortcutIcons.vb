''' <summary>
''' Loads the shortcut SVG icons from FrmMain's resources on first request and keeps them in a
''' shared cache. Each property passes its fixed resource key to Load, so repeated reads of a
''' property return the same cached SvgImage.
''' </summary>
Friend NotInheritable Class SilaWorkspaceShortcutIcons
    ''' <summary>
    ''' Shared by all callers and threads, so every access goes through SyncLock in Load. Keys are
    ''' compared ordinally.
    ''' </summary>
    Private Shared ReadOnly Cache As New System.Collections.Generic.Dictionary(Of String, DevExpress.Utils.Svg.SvgImage)(System.StringComparer.Ordinal)

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Star As DevExpress.Utils.Svg.SvgImage
        Get
            Return Load("WorkspaceShortcutStarSvg")
        End Get
    End Property

    Public Shared ReadOnly Property StarPinned As DevExpress.Utils.Svg.SvgImage
        Get
            Return Load("WorkspaceShortcutStarPinnedSvg")
        End Get
    End Property

    Public Shared ReadOnly Property Books As DevExpress.Utils.Svg.SvgImage
        Get
            Return Load("WorkspaceShortcutBooksSvg")
        End Get
    End Property

    Public Shared ReadOnly Property Reports As DevExpress.Utils.Svg.SvgImage
        Get
            Return Load("WorkspaceShortcutReportsSvg")
        End Get
    End Property

    Public Shared ReadOnly Property Screens As DevExpress.Utils.Svg.SvgImage
        Get
            Return Load("WorkspaceShortcutScreensSvg")
        End Get
    End Property

    Public Shared ReadOnly Property Info As DevExpress.Utils.Svg.SvgImage
        Get
            Return Load("WorkspaceShortcutInfoSvg")
        End Get
    End Property

    Public Shared ReadOnly Property Retry As DevExpress.Utils.Svg.SvgImage
        Get
            Return Load("WorkspaceShortcutRetrySvg")
        End Get
    End Property

    ''' <summary>
    ''' A resource that is missing, blank or not a string caches Nothing, so later calls return
    ''' Nothing without reading the resources again. Every caller receives the same SvgImage
    ''' instance.
    ''' </summary>
    Private Shared Function Load(key As String) As DevExpress.Utils.Svg.SvgImage
        SyncLock Cache
            Dim image As DevExpress.Utils.Svg.SvgImage = Nothing
            If Cache.TryGetValue(key, image) Then
                Return image
            End If

            ' A resource manager is created only when the cache misses, so each key pays this cost
            ' just once.
            Dim svgText = TryCast(New System.ComponentModel.ComponentResourceManager(GetType(FrmMain)).GetObject(key), String)
            If Not String.IsNullOrWhiteSpace(svgText) Then
                image = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(svgText)))
            End If

            Cache(key) = image
            Return image
        End SyncLock
    End Function
End Class
