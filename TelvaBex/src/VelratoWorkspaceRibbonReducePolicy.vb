' Sets up how ribbon groups shrink when space runs short. Apply rebuilds every page's reduce
' operations from each visible group's item links, giving the group an icon from its first imaged
' item. A per-ribbon fingerprint of DPI, pages, groups and link counts lets repeat calls skip the
' rebuild, and Clear empties that fingerprint so the next Apply rebuilds. The remaining shared
' helpers set item sizes, link styles and item icons for callers.
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.Utils.Svg
Imports System.Globalization
Imports System.Runtime.CompilerServices

Public NotInheritable Class VelratoWorkspaceRibbonReducePolicy

    ''' <summary>
    ''' Holds the fingerprint of the layout last reduced for one ribbon.
    ''' </summary>
    Private NotInheritable Class RibbonReduceState
        Public Property Fingerprint As String = String.Empty
    End Class

    ''' <summary>
    ''' Keyed weakly, so state lives only as long as its ribbon does.
    ''' </summary>
    Private Shared ReadOnly ReduceStates As ConditionalWeakTable(Of RibbonControl, RibbonReduceState) =
        New ConditionalWeakTable(Of RibbonControl, RibbonReduceState)()

    ''' <summary>
    ''' Only shared members are used, so no instance can be created.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Sub Apply(ByVal ribbon As RibbonControl)
        Apply(ribbon, False)
    End Sub

    Public Shared Sub Apply(ByVal ribbon As RibbonControl, ByVal force As Boolean)
        If ribbon Is Nothing OrElse ribbon.IsDisposed OrElse ribbon.Disposing Then Return
        Dim state = ReduceStates.GetOrCreateValue(ribbon)
        Dim fingerprint = BuildReduceFingerprint(ribbon)
        ' Force skips the fingerprint check, for changes the fingerprint does not capture.
        If Not force AndAlso String.Equals(state.Fingerprint, fingerprint, StringComparison.Ordinal) Then Return
        state.Fingerprint = fingerprint

        ' Batching the rebuild under BeginUpdate, with EndUpdate in Finally, resumes the manager's
        ' updates even if a step throws.
        If ribbon.Manager IsNot Nothing Then ribbon.Manager.BeginUpdate()
        Try
            For pageIndex = 0 To ribbon.Pages.Count - 1
                Dim page As RibbonPage = ribbon.Pages(pageIndex)
                If page Is Nothing Then Continue For
                page.ReduceOperations.Clear()
                ' Runs before the group loop, so a shortcut group moved to the end is visited
                ' first by the reverse loop.
                KeepShortcutGroupLast(page)
                ' Walking groups last to first, with chunks also built from each group's end,
                ' lists operations from the rightmost links inward.
                For groupIndex = page.Groups.Count - 1 To 0 Step -1
                    Dim group = page.Groups(groupIndex)
                    If group Is Nothing OrElse Not group.Visible OrElse group.ItemLinks.Count = 0 Then Continue For
                    ApplyGroupIcon(group)
                    For Each chunk In BuildReduceChunks(group)
                        page.ReduceOperations.Add(New ReduceOperation() With {
                            .Group = group,
                            .Operation = CType(2, ReduceOperationType),
                            .Behavior = ReduceOperationBehavior.Single,
                            .ItemLinkIndex = chunk.Key,
                            .ItemLinksCount = chunk.Value
                        })
                    Next
                Next
            Next
        Finally
            If ribbon.Manager IsNot Nothing Then ribbon.Manager.EndUpdate()
        End Try
        ribbon.Refresh()
    End Sub

    Private Shared Function BuildReduceFingerprint(ByVal ribbon As RibbonControl) As String
        Dim parts As New List(Of String)()
        ' DPI is floored at 96, so any lower reading gives the same fingerprint as 96.
        parts.Add("dpi" & Math.Max(96, DeviceDpiOf(ribbon)).ToString(CultureInfo.InvariantCulture))
        For Each page As RibbonPage In ribbon.Pages
            If page Is Nothing Then Continue For
            parts.Add("p:" & If(page.Name, String.Empty))
            For Each group As RibbonPageGroup In page.Groups
                If group Is Nothing Then Continue For
                ' Hidden groups are still recorded with an h marker, so toggling visibility
                ' changes the fingerprint and triggers a rebuild.
                parts.Add("g:" & If(group.Name, String.Empty) & ":" & group.ItemLinks.Count.ToString(CultureInfo.InvariantCulture) & If(group.Visible, ":v", ":h"))
            Next
        Next
        Return String.Join("|", parts)
    End Function

    ''' <summary>
    ''' Splits each BeginGroup section, scanned from the end, into chunks of at most three links, as
    ''' (start index, count) pairs. A remainder of four becomes two and two rather than three and
    ''' one. For a seven-link section at 0: (4,3), (2,2), (0,2).
    ''' </summary>
    Private Shared Function BuildReduceChunks(ByVal group As RibbonPageGroup) As List(Of KeyValuePair(Of Integer, Integer))
        Dim chunks As New List(Of KeyValuePair(Of Integer, Integer))()
        Dim groupEnd As Integer = group.ItemLinks.Count
        For linkIndex = group.ItemLinks.Count - 1 To 0 Step -1
            ' Index 0 always closes a section, so the first links are chunked even without a
            ' BeginGroup flag.
            If linkIndex <= 0 OrElse group.ItemLinks(linkIndex).BeginGroup Then
                Dim sectionStart = linkIndex
                Dim remaining = groupEnd - sectionStart
                Dim currentEnd = groupEnd
                While remaining > 0
                    Dim chunkSize = If(remaining = 4, 2, Math.Min(3, remaining))
                    chunks.Add(New KeyValuePair(Of Integer, Integer)(currentEnd - chunkSize, chunkSize))
                    currentEnd -= chunkSize
                    remaining -= chunkSize
                End While
                groupEnd = sectionStart
            End If
        Next
        Return chunks
    End Function

    Private Shared Sub KeepShortcutGroupLast(ByVal page As RibbonPage)
        ' Shortcut groups are collected first, so removing them doesn't shift the indexes still
        ' being scanned.
        Dim shortcutGroups As New List(Of RibbonPageGroup)()
        For groupIndex = 0 To page.Groups.Count - 1
            Dim group = page.Groups(groupIndex)
            If SilaWorkspaceRibbonVisibilityPolicy.IsShortcutGroup(group) Then shortcutGroups.Add(group)
        Next
        For Each group In shortcutGroups
            ' A group already last is left alone; several shortcut groups end up last in their
            ' original order.
            If page.Groups.Count > 0 AndAlso page.Groups(page.Groups.Count - 1) Is group Then Continue For
            page.Groups.Remove(group)
            page.Groups.Add(group)
        Next
    End Sub

    Public Shared Sub Clear(ByVal ribbon As RibbonControl)
        If ribbon Is Nothing OrElse ribbon.IsDisposed OrElse ribbon.Disposing Then Return
        ' A built fingerprint always starts with dpi, so an empty one never matches and the next
        ' Apply rebuilds.
        ReduceStates.GetOrCreateValue(ribbon).Fingerprint = String.Empty
        For pageIndex = 0 To ribbon.Pages.Count - 1
            Dim page As RibbonPage = ribbon.Pages(pageIndex)
            If page Is Nothing Then Continue For
            page.ReduceOperations.Clear()
        Next
    End Sub

    Public Shared Function AllowAllSizes(ByVal style As RibbonItemStyles) As RibbonItemStyles
        ' Only Default and SmallWithText widen to all three sizes; for example, Large is returned
        ' unchanged.
        If style = RibbonItemStyles.Default OrElse style = RibbonItemStyles.SmallWithText Then
            Return RibbonItemStyles.SmallWithText Or RibbonItemStyles.SmallWithoutText Or RibbonItemStyles.Large
        End If
        Return style
    End Function

    Public Shared Sub ApplyLinkStyle(ByVal link As BarItemLink, ByVal style As RibbonItemStyles)
        If link Is Nothing Then Return
        ' Only SmallWithoutText and Large are pinned on the link; any other style falls back to
        ' Default.
        If style = RibbonItemStyles.SmallWithoutText OrElse style = RibbonItemStyles.Large Then
            link.UserRibbonStyle = style
        Else
            link.UserRibbonStyle = RibbonItemStyles.Default
        End If
    End Sub

    ''' <summary>
    ''' Tries sources in order: SVG, raster, fallback SVG, fallback raster. If all are Nothing, the
    ''' item keeps its current image.
    ''' </summary>
    Public Shared Sub ApplyItemIcon(ByVal item As BarItem, ByVal svgImage As SvgImage, ByVal rasterImage As Image,
                                    Optional ByVal fallbackSvgImage As SvgImage = Nothing, Optional ByVal fallbackRasterImage As Image = Nothing)
        If item Is Nothing Then Return
        If svgImage IsNot Nothing Then
            item.ImageOptions.SvgImage = svgImage
        ElseIf rasterImage IsNot Nothing Then
            ' Clearing the SVG keeps an earlier one from staying beside the raster image being
            ' set.
            item.ImageOptions.SvgImage = Nothing
            item.ImageOptions.Image = rasterImage
        ElseIf fallbackSvgImage IsNot Nothing Then
            item.ImageOptions.SvgImage = fallbackSvgImage
        ElseIf fallbackRasterImage IsNot Nothing Then
            item.ImageOptions.SvgImage = Nothing
            item.ImageOptions.Image = fallbackRasterImage
        End If
    End Sub

    ''' <summary>
    ''' Takes the icon from the first item in link order that has an SVG, large image or image,
    ''' preferring the large image to the plain one. If none has one, the group icon is left as it
    ''' was.
    ''' </summary>
    Public Shared Sub ApplyGroupIcon(ByVal group As RibbonPageGroup)
        If group Is Nothing Then Return
        For linkIndex = 0 To group.ItemLinks.Count - 1
            Dim item = group.ItemLinks(linkIndex).Item
            If item Is Nothing Then Continue For
            If item.ImageOptions.SvgImage IsNot Nothing Then
                group.ImageOptions.SvgImage = item.ImageOptions.SvgImage
                Exit Sub
            End If
            Dim largeImage = If(item.ImageOptions.LargeImage, item.ImageOptions.Image)
            If largeImage IsNot Nothing Then
                group.ImageOptions.SvgImage = Nothing
                group.ImageOptions.Image = largeImage
                Exit Sub
            End If
        Next
    End Sub

End Class
