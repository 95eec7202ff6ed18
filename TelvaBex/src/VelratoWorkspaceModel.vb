' Describes workspace modules, their command groups and their commands as plain data objects: each
' module holds groups, and each group holds commands. Modules and commands both expose a tile
' image. It prefers a freshly rendered SVG (64 px for modules, 52 px for commands) and otherwise
' falls back to a raster image cached in a private field until RefreshTileImage clears it.
' HasCommands walks the chain from module to group to command to decide whether any permitted
' command exists.
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraBars.Ribbon

Partial Public NotInheritable Class VelratoWorkspaceModuleDefinition
    ''' <summary>
    ''' Cache behind TileImage; it holds the last rendered SVG or the raster fallback.
    ''' </summary>
    Private _tileImage As Image
    ''' <summary>
    ''' Clearing the cache lets the next TileImage read pick up a changed RasterImage; an SVG is
    ''' re-rendered on every read regardless.
    ''' </summary>
    Public Sub RefreshTileImage()
        _tileImage = Nothing
    End Sub

    Public Property [Key] As String = String.Empty
    Public Property Category As String = String.Empty
    Public Property Caption As String = String.Empty
    Public Property Description As String = String.Empty
    Public Property DisplayOrder As Integer = 1000
    Public Property IconKey As String = String.Empty
    Public Property DashboardProviderKey As String = String.Empty
    Public Property LandingKind As VelratoWorkspaceLandingKind = VelratoWorkspaceLandingKind.CommandHub
    Public Property SourcePageName As String = String.Empty
    Public Property SourcePageOrder As Integer = 1000
    Public Property SourcePage As RibbonPage
    Public Property SvgImage As SvgImage
    Public Property RasterImage As Image
    Public Property Groups As New List(Of VelratoWorkspaceCommandGroupDefinition)()
    Public Property Authorization As SilaWorkspaceAuthorizationSnapshot
    Public Property Route As SilaWorkspaceRouteDescriptor

    Public ReadOnly Property HasCommands As Boolean
        Get
            ' Null Groups, null groups, null command lists and null commands are skipped. Enabled
            ' is not checked, so a module whose only allowed command is disabled still reports
            ' True.
            Return Groups IsNot Nothing AndAlso Groups.Any(Function(group) group IsNot Nothing AndAlso group.Commands IsNot Nothing AndAlso group.Commands.Any(Function(command) command IsNot Nothing AndAlso command.Allowed))
        End Get
    End Property

    Public ReadOnly Property TileImage As Image
        Get
            ' With both images set, each read renders the SVG at 64x64 and replaces the cache, so
            ' RasterImage is not returned.
            If SvgImage IsNot Nothing Then _tileImage = VelratoWorkspaceThemeHelper.RenderSvgIcon(SvgImage, New Size(64, 64))
            ' The raster fallback is stored only when the cache is empty, so an earlier SVG render
            ' stays cached after SvgImage is cleared, until RefreshTileImage runs.
            If _tileImage Is Nothing AndAlso RasterImage IsNot Nothing Then _tileImage = RasterImage
            Return _tileImage
        End Get
    End Property
End Class

Public NotInheritable Class VelratoWorkspaceCommandGroupDefinition
    Public Property [Key] As String = String.Empty
    Public Property Caption As String = String.Empty
    Public Property SourceGroupName As String = String.Empty
    Public Property DisplayOrder As Integer = 1000
    Public Property SourceGroup As RibbonPageGroup
    Public Property Commands As New List(Of VelratoWorkspaceCommandDefinition)()
End Class

Partial Public NotInheritable Class VelratoWorkspaceCommandDefinition
    Private _tileImage As Image
    Public Sub RefreshTileImage()
        _tileImage = Nothing
    End Sub

    Public Property [Key] As String = String.Empty
    Public Property Caption As String = String.Empty
    Public Property DisplayCaption As String = String.Empty
    Public Property Description As String = String.Empty
    Public Property SvgImage As SvgImage
    Public Property RasterImage As Image
    Public Property SourceItem As DevExpress.XtraBars.BarItem
    Public Property ItemOrder As Integer = 1000
    Public Property RibbonStyle As RibbonItemStyles = RibbonItemStyles.Default
    Public Property BeginGroup As Boolean
    ''' <summary>
    ''' HasCommands checks this flag; Enabled plays no part there.
    ''' </summary>
    Public Property Allowed As Boolean = True
    Public Property Enabled As Boolean = True
    Public Property DocumentInfo As VelratoWorkspaceDocumentCommandInfo
    Public Property SheetID As Integer
    Public Property BaseDocumentType As Integer
    Public Property Route As SilaWorkspaceRouteDescriptor

    Public ReadOnly Property TileImage As Image
        Get
            ' Same rule as the module tile, at the smaller 52x52 size.
            If SvgImage IsNot Nothing Then _tileImage = VelratoWorkspaceThemeHelper.RenderSvgIcon(SvgImage, New Size(52, 52))
            If _tileImage Is Nothing AndAlso RasterImage IsNot Nothing Then _tileImage = RasterImage
            Return _tileImage
        End Get
    End Property
End Class

Public NotInheritable Class VelratoWorkspaceDocumentCommandInfo
    Public Property DocumentType As Integer
    Public Property AllowMultiple As Boolean
End Class
