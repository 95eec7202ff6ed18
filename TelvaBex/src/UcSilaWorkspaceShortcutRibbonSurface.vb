' A DevExpress tile-grid control that shows workspace shortcuts as tiles, sizes itself to fit them
' and recolors its HTML tile template for the current skin. BindShortcuts filters and sorts the
' definitions, wraps each in a ShortcutTileModel row and rebinds the grid, and then recomputes the
' preferred height. Layout changes from ApplyLayoutProfile, ColumnCount or CopyLayoutProfileFrom
' also flow into that height calculation. Skin changes and compact-mode changes both go through
' ApplyWorkspaceTheme, which rebuilds the template styles from the designer copy captured at
' construction. A tile click raises ShortcutRequested only for an allowed, enabled shortcut.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Linq
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraGrid.Views.Tile

Public Class UcSilaWorkspaceShortcutRibbonSurface
    Inherits DevExpress.XtraEditors.XtraUserControl
    Private Const MinimumSurfaceHeight As Integer = 128

    ''' <summary>
    ''' Filtered and sorted definitions; _rows holds one model per entry, in the same order, and is
    ''' the grid's data source.
    ''' </summary>
    Private ReadOnly _shortcuts As New List(Of SilaWorkspaceShortcutDefinition)()
    Private ReadOnly _rows As New List(Of ShortcutTileModel)()
    ''' <summary>
    ''' Untouched designer styles, kept so that each theme pass replaces the original color codes
    ''' rather than ones already swapped out.
    ''' </summary>
    Private _designerTileStyles As String = String.Empty
    Private _columnCount As Integer = 7
    Private _preferredSurfaceHeight As Integer = MinimumSurfaceHeight
    Private _compactLayout As Boolean

    Public Event ShortcutRequested(shortcut As SilaWorkspaceShortcutDefinition)
    Public Event ShortcutOrderChanged(orderedTargetKeys As IEnumerable(Of String))

    Public Sub New()
        InitializeComponent()
        ' Captured before ApplyWorkspaceTheme rewrites Styles; a later skin change could not find
        ' the original color codes in the already-recolored text.
        _designerTileStyles = tileViewShortcuts.TileHtmlTemplate.Styles
        _columnCount = Math.Max(1, tileViewShortcuts.OptionsTiles.ColumnCount)
        ' Subscribes to a shared static event, so the Disposed handler below must remove this
        ' subscription again.
        AddHandler UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
        ApplyWorkspaceTheme()
    End Sub

    Public Property ColumnCount As Integer
        Get
            Return _columnCount
        End Get
        Set(value As Integer)
            ' Clamps to at least one column, so a value of 0 or below becomes 1 and the height
            ' division stays valid.
            Dim normalizedValue = Math.Max(1, value)
            If _columnCount = normalizedValue Then Return
            _columnCount = normalizedValue
            tileViewShortcuts.OptionsTiles.ColumnCount = normalizedValue
            UpdatePreferredSurfaceHeight()
        End Set
    End Property

    Public ReadOnly Property PreferredSurfaceHeight As Integer
        Get
            ' Never reports less than 128, even before any shortcuts are bound.
            Return Math.Max(MinimumSurfaceHeight, _preferredSurfaceHeight)
        End Get
    End Property

    Friend Sub ApplyLayoutProfile(itemSize As Size, itemGap As Integer, contentPadding As Padding, compactLayout As Boolean)
        ' Only a real difference triggers the reassignment and height recompute, so repeated calls
        ' with the same profile do nothing.
        Dim tileLayoutChanged = tileViewShortcuts.OptionsTiles.ItemSize <> itemSize OrElse
                                tileViewShortcuts.OptionsTiles.IndentBetweenItems <> itemGap OrElse
                                tileViewShortcuts.OptionsTiles.Padding <> contentPadding
        Dim compactLayoutChanged = _compactLayout <> compactLayout
        If tileLayoutChanged Then
            tileViewShortcuts.OptionsTiles.ItemSize = itemSize
            tileViewShortcuts.OptionsTiles.IndentBetweenItems = itemGap
            tileViewShortcuts.OptionsTiles.Padding = contentPadding
            UpdatePreferredSurfaceHeight()
        End If

        If compactLayoutChanged Then
            _compactLayout = compactLayout
            ApplyWorkspaceTheme()
        End If
    End Sub

    Public Sub BindShortcuts(shortcuts As IEnumerable(Of SilaWorkspaceShortcutDefinition), modules As IEnumerable(Of VelratoWorkspaceModuleDefinition))
        _shortcuts.Clear()
        ' Drops null entries, disallowed entries, entries with no route, module-application
        ' targets and blank captions, then orders by DisplayOrder with ties broken by caption,
        ' case-insensitively in the current culture.
        _shortcuts.AddRange(If(shortcuts, Enumerable.Empty(Of SilaWorkspaceShortcutDefinition)()).
            Where(Function(shortcut)
                      Return shortcut IsNot Nothing AndAlso shortcut.Allowed AndAlso shortcut.Route IsNot Nothing AndAlso shortcut.Route.TargetKind <> SilaWorkspaceShortcutTargetKind.ModuleApplication AndAlso Not String.IsNullOrWhiteSpace(shortcut.Caption)
                  End Function).OrderBy(Function(shortcut) shortcut.DisplayOrder).ThenBy(Function(shortcut) shortcut.Caption, StringComparer.CurrentCultureIgnoreCase))

        _rows.Clear()
        _rows.AddRange(_shortcuts.Select(Function(shortcut) New ShortcutTileModel() With {.Shortcut = shortcut}))

        gridShortcuts.BeginUpdate()
        Try
            ' The same list instance is reused, so it is assigned once and later binds only
            ' refresh it.
            If gridShortcuts.DataSource IsNot _rows Then gridShortcuts.DataSource = _rows
            gridShortcuts.RefreshDataSource()
        Finally
            ' Finally ensures EndUpdate runs even if the refresh throws, so the grid is not left
            ' locked.
            gridShortcuts.EndUpdate()
        End Try

        UpdatePreferredSurfaceHeight()
        ClearFocus()
    End Sub

    ''' <summary>
    ''' Reads the source's tile options and compact flag directly, so source must not be Nothing.
    ''' </summary>
    Friend Sub CopyLayoutProfileFrom(source As UcSilaWorkspaceShortcutRibbonSurface)
        ApplyLayoutProfile(
            source.tileViewShortcuts.OptionsTiles.ItemSize,
            source.tileViewShortcuts.OptionsTiles.IndentBetweenItems,
            source.tileViewShortcuts.OptionsTiles.Padding,
            source._compactLayout)
    End Sub

    Public Sub ApplyWorkspaceTheme()
        ' The static style event can still fire during teardown, so a disposed control is skipped.
        If IsDisposed Then Return
        Dim workspaceSurface = If(VelratoWorkspaceThemeHelper.IsDarkTheme, VelratoWorkspaceThemeHelper.ControlColor, Color.White)
        Dim tileSurface = If(VelratoWorkspaceThemeHelper.IsDarkTheme, VelratoWorkspaceThemeHelper.WindowColor, Color.White)
        Dim textColor = VelratoWorkspaceThemeHelper.GetTextColor(workspaceSurface)
        Dim mutedTextColor = VelratoWorkspaceThemeHelper.GetMutedTextColor(workspaceSurface)
        Dim borderColor = VelratoWorkspaceThemeHelper.BorderColor

        Appearance.BackColor = workspaceSurface
        Appearance.Options.UseBackColor = True
        BackColor = workspaceSurface
        gridShortcuts.BackColor = workspaceSurface
        tileViewShortcuts.Appearance.EmptySpace.BackColor = workspaceSurface
        tileViewShortcuts.Appearance.EmptySpace.Options.UseBackColor = True
        tileViewShortcuts.Appearance.ItemNormal.BackColor = Color.Transparent
        tileViewShortcuts.Appearance.ItemNormal.Options.UseBackColor = True
        tileViewShortcuts.Appearance.ItemHovered.BackColor = VelratoWorkspaceThemeHelper.HotTrackedColor
        tileViewShortcuts.Appearance.ItemHovered.Options.UseBackColor = True
        ' Pressed tiles take the surface color moved 18% toward the primary color.
        tileViewShortcuts.Appearance.ItemPressed.BackColor = VelratoWorkspaceThemeHelper.Blend(
            workspaceSurface, VelratoWorkspaceThemeHelper.PrimaryColor, 0.18F)
        tileViewShortcuts.Appearance.ItemPressed.Options.UseBackColor = True
        tileViewShortcuts.TileHtmlTemplate.Styles = ApplyTemplateColors(ApplyResponsiveIconGeometry(_designerTileStyles), tileSurface, textColor, mutedTextColor, borderColor)
        tileViewShortcuts.RefreshData()
    End Sub

    Private Function ApplyResponsiveIconGeometry(designerStyles As String) As String
        ' Returns the designer styles unchanged, or an empty string when they are Nothing.
        Return If(designerStyles, String.Empty)
    End Function

    Private Sub UpdatePreferredSurfaceHeight()
        If tileViewShortcuts Is Nothing Then Return
        If _rows.Count = 0 Then
            _preferredSurfaceHeight = MinimumSurfaceHeight
            Return
        End If

        ' For example, 10 rows with 7 columns give 2 tile rows. With a tile height of 60, a gap of
        ' 8 and padding of 10 top and bottom, the result is 20 + 120 + 8 + 5 = 153. A height below
        ' 128 would be raised to 128.
        Dim visibleRowCount = CInt(Math.Ceiling(_rows.Count / CDbl(Math.Max(1, _columnCount))))
        Dim rowHeight = tileViewShortcuts.OptionsTiles.ItemSize.Height
        Dim rowGap = tileViewShortcuts.OptionsTiles.IndentBetweenItems
        Dim tilePadding = tileViewShortcuts.OptionsTiles.Padding
        _preferredSurfaceHeight = Math.Max(
            MinimumSurfaceHeight,
            tilePadding.Top + tilePadding.Bottom +
            visibleRowCount * rowHeight +
            Math.Max(0, visibleRowCount - 1) * rowGap +
            5)
    End Sub

    Private Sub ClearFocus()
        tileViewShortcuts.ClearSelection()
        ' Integer.MinValue is a handle that no row has, so no tile shows as focused after a
        ' rebind.
        tileViewShortcuts.FocusedRowHandle = Integer.MinValue
    End Sub

    Private Sub tileViewShortcuts_ItemClick(sender As Object, e As TileViewItemClickEventArgs) Handles tileViewShortcuts.ItemClick
        If e Is Nothing OrElse e.Item Is Nothing Then Return
        Dim model = TryCast(tileViewShortcuts.GetRow(e.Item.RowHandle), ShortcutTileModel)
        Dim shortcut = model?.Shortcut
        ' Enabled is not filtered at bind time, so disabled tiles stay visible but do not raise
        ' the event on click.
        If shortcut Is Nothing OrElse Not shortcut.Allowed OrElse Not shortcut.Enabled Then Return
        RaiseEvent ShortcutRequested(shortcut)
    End Sub

    Private Shared Function ApplyTemplateColors(designerStyles As String, iconSurface As Color, textColor As Color, mutedColor As Color, borderColor As Color) As String
        ' Each literal color code in the designer styles is replaced with the HTML form of a theme
        ' color. The replacements run on the untouched designer text on every theme pass.
        Return If(designerStyles, String.Empty).
            Replace("#ffffff", ColorTranslator.ToHtml(iconSurface)).
            Replace("#dce4eb", ColorTranslator.ToHtml(borderColor)).
            Replace("#263244", ColorTranslator.ToHtml(textColor)).
            Replace("#657184", ColorTranslator.ToHtml(mutedColor))
    End Function

    Private Sub WorkspaceThemeChanged(sender As Object, e As EventArgs)
        ApplyWorkspaceTheme()
    End Sub

    Private Sub UcSilaWorkspaceShortcutRibbonSurface_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        RemoveHandler UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
    End Sub

    ''' <summary>
    ''' A binding row for the tile template; every property returns an empty value instead of
    ''' failing when no shortcut is set.
    ''' </summary>
    Private NotInheritable Class ShortcutTileModel
        Public Property Shortcut As SilaWorkspaceShortcutDefinition
        Public ReadOnly Property Key As String
            Get
                If Shortcut IsNot Nothing Then Return Shortcut.Key
                Return String.Empty
            End Get
        End Property

        Public ReadOnly Property Caption As String
            Get
                If Shortcut IsNot Nothing Then Return Shortcut.Caption
                Return String.Empty
            End Get
        End Property

        Public ReadOnly Property Description As String
            Get
                If Shortcut?.Route Is Nothing Then Return String.Empty
                ' These three target kinds show a fixed label, so any Description they carry is
                ' not displayed. Other kinds fall through to their own trimmed Description.
                Select Case Shortcut.Route.TargetKind
                    Case SilaWorkspaceShortcutTargetKind.DocumentBook
                        Return "دفتر"
                    Case SilaWorkspaceShortcutTargetKind.Report
                        Return "تقرير"
                    Case SilaWorkspaceShortcutTargetKind.RibbonCommand
                        Return "شاشة"
                End Select
                Return If(Shortcut.Description, String.Empty).Trim()
            End Get
        End Property

        Public ReadOnly Property TileImage As Image
            Get
                Return If(Shortcut?.TileImage, Nothing)
            End Get
        End Property
    End Class
End Class
