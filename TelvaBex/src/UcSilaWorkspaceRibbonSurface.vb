' Builds a ribbon page of command buttons from a workspace module definition and raises
' CommandRequested when one of the generated items is clicked. BindModule stores the module and
' sets the page image, and FilterCommands stores a trimmed search text. Both then call
' RebuildSurface, which tears down the previously generated groups and items and rebuilds them
' from the module's groups. The three generated lists are refilled on each rebuild;
' ActivateWorkspaceView and GetFirstEnabledCommand read the visible commands without rebuilding.
' Theme changes on the default look-and-feel reapply colors and layout, and the handler is
' detached when the control is disposed.
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon

Public Class UcSilaWorkspaceRibbonSurface
    Inherits DevExpress.XtraEditors.XtraUserControl

    ''' <summary>
    ''' Raised only from GeneratedItem_ItemClick, and only for a command that is Allowed and Enabled
    ''' at click time.
    ''' </summary>
    Public Event CommandRequested(command As VelratoWorkspaceCommandDefinition)

    Private _moduleDefinition As VelratoWorkspaceModuleDefinition
    ''' <summary>
    ''' Empty means no filtering; FilterCommands compares it case-insensitively, so a change only in
    ''' case or surrounding spaces skips the rebuild.
    ''' </summary>
    Private _filterText As String = String.Empty
    ''' <summary>
    ''' Commands placed on the ribbon by the last rebuild, in group order and then item order; empty
    ''' when nothing is shown.
    ''' </summary>
    Private ReadOnly _visibleCommands As New List(Of VelratoWorkspaceCommandDefinition)()
    ''' <summary>
    ''' Only items created by RebuildSurface are tracked here, so designer items such as the command
    ''' template survive every rebuild.
    ''' </summary>
    Private ReadOnly _generatedItems As New List(Of BarItem)()
    Private ReadOnly _generatedGroups As New List(Of RibbonPageGroup)()
    ''' <summary>
    ''' Captured before any module is bound so that BindModule can restore it when the next module
    ''' has no image.
    ''' </summary>
    Private ReadOnly _defaultPageImage As SvgImage

    Public Sub New()
        InitializeComponent()
        _defaultPageImage = pageCommands.ImageOptions.SvgImage
        ' This is a shared static event, so the Disposed handler removes the subscription again.
        AddHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
        ApplyWorkspaceTheme()
    End Sub

    Private Sub WorkspaceThemeChanged(ByVal sender As Object, ByVal e As EventArgs)
        ApplyWorkspaceTheme()
        ApplyRibbonLayout()
    End Sub

    Private Sub ApplyWorkspaceTheme()
        Dim borderColor = VelratoWorkspaceThemeHelper.ControlColor

        ' The background uses the theme's control color, whatever the local variable's name
        ' suggests.
        Me.Appearance.BackColor = borderColor
        Me.Appearance.Options.UseBackColor = True
        Me.BackColor = borderColor

        lblEmpty.Appearance.ForeColor = VelratoWorkspaceThemeHelper.DisabledTextColor
        lblEmpty.Appearance.Options.UseForeColor = True

        pnlRibbonSeparator.BackColor = VelratoWorkspaceThemeHelper.BorderColor

        ribbonCommands.Refresh()
    End Sub

    Public Sub BindModule(moduleDefinition As VelratoWorkspaceModuleDefinition)
        _moduleDefinition = moduleDefinition

        ' The image is reset first so an image from a previously bound module never carries over;
        ' binding Nothing leaves the default image and an empty surface.
        pageCommands.ImageOptions.Image = Nothing
        pageCommands.ImageOptions.SvgImage = _defaultPageImage
        If moduleDefinition IsNot Nothing Then
            If moduleDefinition.SvgImage IsNot Nothing Then
                pageCommands.ImageOptions.SvgImage = moduleDefinition.SvgImage
            ElseIf moduleDefinition.RasterImage IsNot Nothing Then
                ' The default SVG is cleared so that the module's raster image is the one shown.
                pageCommands.ImageOptions.SvgImage = Nothing
                pageCommands.ImageOptions.Image = moduleDefinition.RasterImage
            End If
        End If

        RebuildSurface()
    End Sub

    Friend ReadOnly Property WorkspaceRibbonControl As RibbonControl
        Get
            Return ribbonCommands
        End Get
    End Property

    Public Sub FilterCommands(searchText As String)
        ' Nothing becomes empty; for example "  inv " after "INV" compares equal and returns
        ' without rebuilding.
        Dim normalizedText = (If(searchText, String.Empty)).Trim()
        If String.Equals(_filterText, normalizedText, StringComparison.CurrentCultureIgnoreCase) Then Exit Sub
        _filterText = normalizedText
        RebuildSurface()
    End Sub

    Public Sub ActivateWorkspaceView()
        If IsDisposed OrElse Disposing Then Exit Sub

        Visible = True

        ' Uses the result of the last rebuild rather than rebuilding.
        Dim hasCommands = _visibleCommands.Count > 0
        ribbonCommands.Visible = hasCommands
        lblEmpty.Visible = Not hasCommands

        If hasCommands Then
            ' Same policy order as in RebuildSurface.
            SilaWorkspaceRibbonVisibilityPolicy.ReconcileRibbon(ribbonCommands, True)
            VelratoWorkspaceRibbonReducePolicy.Apply(ribbonCommands)
        Else
            pageCommands.Visible = False
            lblEmpty.BringToFront()
        End If
    End Sub

    Public Function GetFirstEnabledCommand() As VelratoWorkspaceCommandDefinition
        ' Returns Nothing when no visible command is both allowed and enabled.
        Return _visibleCommands.FirstOrDefault(Function(command) command IsNot Nothing AndAlso command.Allowed AndAlso command.Enabled)
    End Function

    Private Sub RebuildSurface()
        ' The Finally block guarantees that layout resumes even if a policy or item creation
        ' throws.
        ribbonCommands.SuspendLayout()

        Try
            ClearGeneratedContent()
            _visibleCommands.Clear()

            If _moduleDefinition IsNot Nothing AndAlso _moduleDefinition.Groups IsNot Nothing Then
                ' Groups are ordered by DisplayOrder and then by caption. A group whose commands
                ' are all filtered out, for example all not Allowed, gets no ribbon group at all.
                Dim groups = _moduleDefinition.Groups _
                    .Where(Function(group) group IsNot Nothing AndAlso group.Commands IsNot Nothing) _
                    .OrderBy(Function(group) group.DisplayOrder) _
                    .ThenBy(Function(group) group.Caption, StringComparer.CurrentCultureIgnoreCase) _
                    .Select(Function(group) New With {.Definition = group, .Commands = FilterGroupCommands(group)}) _
                    .Where(Function(group) group.Commands.Count > 0) _
                    .ToList()

                For Each groupEntry In groups
                    Dim groupDefinition = groupEntry.Definition
                    Dim commands = groupEntry.Commands
                    ' A blank group caption falls back to the module caption.
                    Dim ribbonGroup As New RibbonPageGroup() With {
                        .Name = "workspaceGroup_" & SafeControlName(groupDefinition.Key),
                        .Text = If(String.IsNullOrWhiteSpace(groupDefinition.Caption), _moduleDefinition.Caption, groupDefinition.Caption.Trim()),
                        .ShowCaptionButton = False
                    }

                    pageCommands.Groups.Add(ribbonGroup)
                    _generatedGroups.Add(ribbonGroup)

                    For Each command As VelratoWorkspaceCommandDefinition In commands
                        Dim item As BarItem = CreateRibbonItem(command)
                        ' Each item goes both into the ribbon's item collection and into a link in
                        ' its group; _generatedItems records it for later removal.
                        ribbonCommands.Items.Add(item)
                        _generatedItems.Add(item)
                        Dim itemLink = ribbonGroup.ItemLinks.Add(item)
                        ' BeginGroup draws a separator before this link inside the group.
                        itemLink.BeginGroup = command.BeginGroup
                        VelratoWorkspaceRibbonReducePolicy.ApplyLinkStyle(itemLink, command.RibbonStyle)
                        _visibleCommands.Add(command)
                    Next

                    VelratoWorkspaceRibbonReducePolicy.ApplyGroupIcon(ribbonGroup)
                Next
            End If

            Dim hasCommands = _visibleCommands.Count > 0
            ' The policies run even when no commands are shown.
            SilaWorkspaceRibbonVisibilityPolicy.ReconcileRibbon(ribbonCommands, True)
            VelratoWorkspaceRibbonReducePolicy.Apply(ribbonCommands)
            ribbonCommands.Visible = hasCommands
            lblEmpty.Visible = Not hasCommands

            ' Brought to front so that the label is drawn over the area of the hidden ribbon.
            If lblEmpty.Visible Then lblEmpty.BringToFront()

            ApplyRibbonLayout()
        Finally
            ribbonCommands.ResumeLayout(True)
        End Try
    End Sub

    Private Sub ApplyRibbonLayout()
        VelratoWorkspaceRibbonLayoutPolicy.Apply(ribbonCommands, Me, VelratoWorkspaceRibbonPresentationMode.SingleSurface)
    End Sub

    Private Function CreateRibbonItem(command As VelratoWorkspaceCommandDefinition) As BarItem
        ' A check-item source produces a check item that copies Checked once, at creation; any
        ' other source produces a button.
        Dim checkCommand = TryCast(command.SourceItem, BarCheckItem)
        Dim item As BarItem
        If checkCommand IsNot Nothing Then
            item = New BarCheckItem() With {.Checked = checkCommand.Checked}
        Else
            Dim button = New BarButtonItem()
            Dim sourceButton = TryCast(command.SourceItem, BarButtonItem)
            ' Example: a source LargeWidth of 0, or no source button, gives 100; a source width of
            ' 140 gives 140.
            button.LargeWidth = If(sourceButton Is Nothing OrElse sourceButton.LargeWidth <= 0, 100, sourceButton.LargeWidth)
            item = button
        End If

        ' With MaxItemId 17 and key "Open", the Id is 17, the name is "workspaceCommand_Open_17"
        ' and MaxItemId becomes 18. The Id suffix keeps names distinct when two keys reduce to the
        ' same safe name.
        item.Id = ribbonCommands.MaxItemId
        ribbonCommands.MaxItemId += 1
        item.Name = "workspaceCommand_" & SafeControlName(command.Key) & "_" & item.Id.ToString()
        item.Caption = If(String.IsNullOrWhiteSpace(command.Caption), command.DisplayCaption, command.Caption).Trim()
        ' Only allowed commands reach here, so Enabled alone decides whether the item appears
        ' greyed.
        item.Enabled = command.Allowed AndAlso command.Enabled
        item.RibbonStyle = VelratoWorkspaceRibbonReducePolicy.AllowAllSizes(command.RibbonStyle)
        item.Tag = command
        item.Hint = command.Description

        ' The module image fills in only when the command has none. A command's own raster image
        ' wins over a module SVG.
        Dim commandSvgImage = If(command.SvgImage, If(_moduleDefinition Is Nothing OrElse command.RasterImage IsNot Nothing, Nothing, _moduleDefinition.SvgImage))
        Dim commandRasterImage = If(command.RasterImage, If(_moduleDefinition Is Nothing, Nothing, _moduleDefinition.RasterImage))

        ' SVG is checked first, so a raster image is used only when no SVG resolved; it then
        ' serves as both the small and the large image.
        If commandSvgImage IsNot Nothing Then
            item.ImageOptions.SvgImage = commandSvgImage
        ElseIf commandRasterImage IsNot Nothing Then
            item.ImageOptions.Image = commandRasterImage
            item.ImageOptions.LargeImage = commandRasterImage
        End If

        ' ClearGeneratedContent removes this handler before it disposes the item.
        AddHandler item.ItemClick, AddressOf GeneratedItem_ItemClick
        Return item
    End Function

    Private Function FilterGroupCommands(commandGroup As VelratoWorkspaceCommandGroupDefinition) As List(Of VelratoWorkspaceCommandDefinition)
        ' Null and not-Allowed commands are dropped before text filtering; the rest are ordered by
        ' ItemOrder and then by caption.
        Dim commands = commandGroup.Commands.
            Where(Function(command) command IsNot Nothing AndAlso command.Allowed).
            OrderBy(Function(command) command.ItemOrder).
            ThenBy(Function(command) command.Caption, StringComparer.CurrentCultureIgnoreCase).
            ToList()

        If _filterText.Length = 0 Then Return commands
        ' A match on the group caption keeps the whole group; for example, "inv" keeps every
        ' command in "Invoices".
        If ContainsSearchText(commandGroup.Caption, _filterText) Then Return commands

        Return commands.Where(Function(command) ContainsSearchText(command.Caption, _filterText) OrElse
                                                 ContainsSearchText(command.DisplayCaption, _filterText) OrElse
                                                 ContainsSearchText(command.Description, _filterText)).ToList()
    End Function

    Private Sub GeneratedItem_ItemClick(sender As Object, e As ItemClickEventArgs)
        ' The flags are rechecked on the command object itself rather than on the item's Enabled
        ' state.
        Dim command = TryCast(e.Item.Tag, VelratoWorkspaceCommandDefinition)
        If command Is Nothing OrElse Not command.Allowed OrElse Not command.Enabled Then Exit Sub
        RaiseEvent CommandRequested(command)
    End Sub

    Private Sub ClearGeneratedContent()
        VelratoWorkspaceRibbonReducePolicy.Clear(ribbonCommands)

        ' Iterates over a snapshot. Groups are removed from the page only if the page still holds
        ' them, but all of them are disposed below.
        For Each ribbonGroup In _generatedGroups.ToArray()
            If SilaWorkspaceDynamicRibbonManager.ContainsGroup(pageCommands, ribbonGroup) Then pageCommands.Groups.Remove(ribbonGroup)
        Next

        ' Each item is unhooked, removed from the ribbon and disposed before the list is cleared.
        For Each item In _generatedItems
            RemoveHandler item.ItemClick, AddressOf GeneratedItem_ItemClick
            ribbonCommands.Items.Remove(item)
            item.Dispose()
        Next
        _generatedItems.Clear()

        For Each ribbonGroup In _generatedGroups
            ribbonGroup.Dispose()
        Next
        _generatedGroups.Clear()

        ' The designer templates are never removed, only kept hidden.
        groupCommandTemplate.Visible = False
        barCommandTemplate.Visibility = BarItemVisibility.Never
    End Sub

    Private Shared Function ContainsSearchText(value As String, searchText As String) As Boolean
        ' A Nothing value is searched as empty text; matching is case-insensitive under the
        ' current culture.
        Return (If(value, String.Empty)).IndexOf(searchText, StringComparison.CurrentCultureIgnoreCase) >= 0
    End Function

    Private Shared Function SafeControlName(value As String) As String
        ' Keeps letters, digits and underscores, so "Order-Entry 2" becomes "OrderEntry2". When
        ' nothing is left, a new 32-digit GUID is used, so the name differs on every rebuild.
        Dim safeChars = (If(value, String.Empty)).Where(Function(character) Char.IsLetterOrDigit(character) OrElse character = "_"c).ToArray()
        If safeChars.Length = 0 Then Return Guid.NewGuid().ToString("N")
        Return New String(safeChars)
    End Function

    Private Sub UcSilaWorkspaceRibbonSurface_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed
        ' Detaches the static look-and-feel handler added in the constructor.
        RemoveHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
    End Sub
End Class
