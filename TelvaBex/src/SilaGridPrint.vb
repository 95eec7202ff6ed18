' Prints and previews DevExpress grids that lay out right to left, and builds framed report links
' for grids or for a custom Detail drawing. PrepareRightToLeft gives each link one LinkState and
' hooks its build: BeforeCreateAreas runs ReverseColumns, which records and changes grid settings
' in that state. AfterCreateAreas, AfterBuildPages, CreateDocumentException and a queued UI-thread
' call all feed that state back to RestoreColumns. RestoreColumns empties what it restores, so
' repeated triggers undo the changes only once. When columns were reversed by hand, the built
' pages are walked by reflection to clear nested panel layout.
Imports System.Drawing.Printing
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports DevExpress.Utils
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting
''' <summary>
''' طباعة الـ Grid ومعاينتها مع دعم التخطيط العربي RTL.
''' 1) عكس ترتيب الأعمدة الظاهرة مؤقتاً (VisibleIndex / ترتيب البانات في
'''    الحزم الشريطية) عندما لا يكون الرابط بتخطيط RTL.
''' 2) تفعيل التفاف النص وحساب عرض الأعمدة، والتحويل إلى الوضع الأفقي عند
'''    زيادة العرض عن مساحة الطباعة.
''' 3) عند اكتمال التقرير (حدث AfterBuildPages) تُستعاد الأعمدة ويُلغى
'''    تخطيط RTL للألواح الداخلية للخلايا.
''' 4) استعادة ترتيب الأعمدة وإعداداتها الأصلية.
''' </summary>
Friend NotInheritable Class SilaGridPrint
#Region "عكس الأعمدة واستعادتها"
    ''' <summary>
    ''' Holds one LinkState per link so that PrepareRightToLeft prepares each link once; the table
    ''' does not keep a link alive, so its state goes when the link is collected.
    ''' </summary>
    Private Shared ReadOnly PreparedLinks As New ConditionalWeakTable(Of PrintableComponentLink, LinkState)

    ''' <summary>
    ''' Private constructor: the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>أعمدة ظاهرة في الـ Grid، تُعكس مع كل عرض بلا إهدار للأعمدة غير الظاهرة.</summary>
    Private Shared Sub ReverseColumns(link As PrintableComponentLink, state As LinkState)
        ' Undoes anything left from an earlier build of the same link before taking fresh
        ' snapshots, so a rebuilt document starts from the grid's own settings.
        Call RestoreColumns(state)
        state.Mirrored = False
        Dim grid = TryCast(link.Component, GridControl)
        ' Non-grid components and grids that are not right to left are left unchanged; the restore
        ' above has still run.
        If grid Is Nothing OrElse grid.RightToLeft <> RightToLeft.Yes Then Return
        Dim desiredRightToLeft = link.RightToLeftLayout
        Dim viewWidth As Integer = 0

        For Each view As GridView In grid.ViewCollection.OfType(Of GridView)
            viewWidth = Math.Max(viewWidth, PrepareReadableColumns(view, state))
            ' When the link itself lays out right to left, column order is left alone and only the
            ' width and wrap settings from PrepareReadableColumns apply.
            If desiredRightToLeft Then Continue For
            If TypeOf view Is BandedGridView Then
                ReverseBands(DirectCast(view, BandedGridView), state)
            Else
                Dim list = view.VisibleColumns.Cast(Of GridColumn).ToList()
                ' A single column needs no reversing; BeginUpdate is taken only when the view is
                ' also recorded in Views, which is where its EndUpdate is called from.
                If list.Count >= 2 Then
                    view.BeginUpdate()
                    state.Views.Add(New KeyValuePair(Of GridView, List(Of GridColumn))(view, list))
                    For Each column In list
                        ' Fixed columns swap sides so that a column pinned left prints pinned
                        ' right after the order flips; the original side is kept in Fixed.
                        If column.Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Left OrElse column.Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right Then
                            state.Fixed.Add(New KeyValuePair(Of GridColumn, FixedStyle)(column, column.Fixed))
                            column.Fixed = If(column.Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Left, DevExpress.XtraGrid.Columns.FixedStyle.Right, DevExpress.XtraGrid.Columns.FixedStyle.Left)
                        End If
                    Next
                    ' Walking from the last column with rising targets builds the reversed order:
                    ' for A,B,C, C gets 0, B gets 1 and A gets 2, giving C,B,A.
                    For i = list.Count - 1 To 0 Step -1
                        list(i).VisibleIndex = list.Count - 1 - i
                    Next
                End If
            End If
        Next

        ' viewWidth is the widest view's total; if it does not fit the current orientation, both
        ' the link and its page settings switch to landscape.
        If viewWidth > PrintableWidth(link, link.Landscape) Then
            Dim pageSettings = If(link.PrintingSystemBase Is Nothing, Nothing, link.PrintingSystemBase.PageSettings)
            If Not link.Landscape Then
                link.Landscape = True
                If pageSettings IsNot Nothing Then pageSettings.Landscape = True
            End If
            Dim landscapeWidth = PrintableWidth(link, True)
            ' Still too wide: the space left after the non-text columns is split evenly among the
            ' text columns, with a floor of 70. With a landscape width of 983, viewWidth 1400 and
            ' text columns summing 900 over 3, (983 - 500) / 3 gives 161, so each text column
            ' wider than that gets MinWidth 161.
            If viewWidth > landscapeWidth AndAlso state.TextColumns.Count > 0 Then
                Dim currentWidth = state.TextColumns.Sum(Function(item) item.Item2)
                Dim reducedWidth = Math.Max(70, CInt((landscapeWidth - (viewWidth - currentWidth)) / state.TextColumns.Count))
                For Each item In state.TextColumns
                    If item.Item2 > reducedWidth Then item.Item1.MinWidth = reducedWidth
                Next
            End If
        End If
        If state.Views.Count <> 0 OrElse state.BandedViews.Count <> 0 Then
            state.Mirrored = True
            ' Also queues a restore on the UI thread, so the grid is put back even if no build
            ' event reaches RestoreColumns.
            If grid.IsHandleCreated Then grid.BeginInvoke(New Action(Sub() RestoreColumns(state)))
            Dim printing = link.PrintingSystemBase
            ' Handlers are added once per printing system; Watched stops rebuilds of the same link
            ' from stacking duplicate handlers.
            If printing IsNot Nothing AndAlso printing IsNot state.Watched Then
                state.Watched = printing
                AddHandler printing.AfterBuildPages, Sub(sender As Object, e As EventArgs)
                                                         RestoreColumns(state)
                                                         ' Mirrored is read when pages finish, after
                                                         ' AfterCreateAreas has already restored the columns;
                                                         ' RestoreColumns does not reset it, and only the
                                                         ' next ReverseColumns does.
                                                         If state.Mirrored Then UnmirrorGridPanels(printing)
                                                     End Sub
                ' A failed build still restores the grid.
                AddHandler printing.CreateDocumentException, Sub(sender As Object, e As ExceptionEventArgs) RestoreColumns(state)
            End If
        End If
    End Sub

    ''' <returns>العرض الكلي للأعمدة بالبكسل، لاختيار اتجاه الورقة قبل إنشاء الوثيقة.</returns>
    Private Shared Function PrepareReadableColumns(view As GridView, state As LinkState) As Integer
        ' Every setting changed here is recorded in state first, so RestoreColumns can put it
        ' back.
        Dim totalWidth As Integer = 0
        Dim headerAppearance = view.AppearancePrint.HeaderPanel
        state.HeaderWraps.Add(Tuple.Create(view, headerAppearance.Options.UseTextOptions, headerAppearance.TextOptions.WordWrap))
        headerAppearance.Options.UseTextOptions = True
        headerAppearance.TextOptions.WordWrap = WordWrap.Wrap
        Dim rowAppearance = view.AppearancePrint.Row
        state.RowWraps.Add(Tuple.Create(view, rowAppearance.Options.UseTextOptions, rowAppearance.TextOptions.WordWrap))
        rowAppearance.Options.UseTextOptions = True
        rowAppearance.TextOptions.WordWrap = WordWrap.Wrap
        state.RowHeights.Add(New KeyValuePair(Of GridView, Boolean)(view, view.OptionsView.RowAutoHeight))
        view.OptionsView.RowAutoHeight = True

        ' MinWidth and Width are saved for all columns before any MinWidth is raised, so the saved
        ' values are the originals.
        Dim columns = view.VisibleColumns.Cast(Of GridColumn).ToList()
        For Each column In columns
            state.MinWidths.Add(Tuple.Create(column, column.MinWidth, column.Width))
        Next
        For Each column In columns
            ' Each column counts at least 40, or more if its best width is larger.
            Dim columnWidth = Math.Max(column.Width, 40)
            state.CellWraps.Add(Tuple.Create(column, column.AppearanceCell.Options.UseTextOptions, column.AppearanceCell.TextOptions.WordWrap))
            column.AppearanceCell.Options.UseTextOptions = True
            If Not IsNumericColumn(column) Then
                column.AppearanceCell.TextOptions.WordWrap = WordWrap.Wrap
                Dim bestWidth = 0
                Try
                    ' GetBestWidth may throw; the current width is then used as the best width.
                    bestWidth = column.GetBestWidth()
                Catch
                    bestWidth = column.Width
                End Try
                ' Text columns get 6 of padding and are held between 60 and 240, so a best width
                ' of 300 becomes 240 and one of 20 becomes 60. Only these columns go into
                ' TextColumns for later shrinking.
                bestWidth = Math.Min(Math.Max(bestWidth + 6, 60), 240)
                If column.MinWidth < bestWidth Then column.MinWidth = bestWidth
                state.TextColumns.Add(Tuple.Create(column, bestWidth))
                columnWidth = Math.Max(columnWidth, bestWidth)
            Else
                Dim bestWidth = 0
                Try
                    bestWidth = column.GetBestWidth()
                Catch
                    bestWidth = column.Width
                End Try
                ' Numeric columns get no padding, stay on one line and are held between 50 and
                ' 260; they are never shrunk by the landscape step.
                bestWidth = Math.Min(Math.Max(bestWidth, 50), 260)
                If column.MinWidth < bestWidth Then column.MinWidth = bestWidth
                column.AppearanceCell.TextOptions.WordWrap = WordWrap.NoWrap
                columnWidth = Math.Max(columnWidth, bestWidth)
            End If
            totalWidth += columnWidth
        Next
        Return totalWidth
    End Function

    Private Shared Function IsNumericColumn(column As GridColumn) As Boolean
        ' A numeric display format is enough; otherwise the data type, unwrapped from Nullable,
        ' must be one of the listed types. A column with no type, or any other type such as text
        ' or dates, counts as text.
        If column.DisplayFormat IsNot Nothing AndAlso column.DisplayFormat.FormatType = FormatType.Numeric Then Return True
        Dim columnType As Type = column.ColumnType
        If columnType Is Nothing Then Return False
        columnType = If(Nullable.GetUnderlyingType(columnType), columnType)
        Return columnType Is GetType(Decimal) OrElse columnType Is GetType(Double) OrElse columnType Is GetType(Single) OrElse columnType Is GetType(Integer) OrElse columnType Is GetType(Long) OrElse columnType Is GetType(Short) OrElse columnType Is GetType(Byte)
    End Function

    Private Shared Function PrintableWidth(link As PrintableComponentLink, landscape As Boolean) As Integer
        ' Paper widths are A4 sizes in hundredths of an inch, switched to Letter sizes when the
        ' link's paper is Letter; if reading PaperKind throws, A4 is kept.
        Dim paperWidth As Integer = If(landscape, 1169, 827)
        Try
            If link.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.Letter Then
                paperWidth = If(landscape, 1100, 850)
            End If
        Catch
        End Try
        ' Margins default to 50 on each side when the link has none.
        Dim leftMargin As Integer = 50
        Dim rightMargin As Integer = 50
        If link.Margins IsNot Nothing Then
            leftMargin = CInt(link.Margins.Left)
            rightMargin = CInt(link.Margins.Right)
        End If
        ' Keeps 92% of the width between the margins: A4 portrait gives (827 - 100) * 0.92,
        ' rounded to 669, and A4 landscape gives 983.
        Return CInt((paperWidth - leftMargin - rightMargin) * 0.92)
    End Function

    Private Shared Sub ReverseBands(view As BandedGridView, state As LinkState)
        ' A view with no bands is neither locked nor recorded, so RestoreColumns has nothing to
        ' end for it.
        If view.Bands.Count = 0 Then Return
        view.BeginUpdate()
        state.BandedViews.Add(view)
        ReverseBandLevel(view.Bands, state)
    End Sub

    Private Shared Sub ReverseBandLevel(collection As GridBandCollection, state As LinkState)
        ' The original band order is copied before moving, since MoveTo changes the collection
        ' being walked.
        Dim bands = collection.Cast(Of GridBand).ToList()
        state.Bands.Add(Tuple.Create(collection, bands))
        ' Placing the band from the far end at each position reverses the level: X,Y,Z becomes
        ' Z,X,Y after the first move and Z,Y,X after the second.
        For i = 0 To bands.Count - 1
            collection.MoveTo(i, bands(bands.Count - 1 - i))
        Next
        For Each band In bands
            If band.Children.Count > 0 Then
                ' Child levels are reversed recursively and recorded after their parent, which
                ' RestoreColumns relies on when it walks Bands backwards.
                ReverseBandLevel(band.Children, state)
            End If
            ' Only the visible columns of one band are reversed, ordered by ColVIndex, after each
            ' original ColVIndex is saved.
            Dim columns = band.Columns.Cast(Of BandedGridColumn).Where(Function(c) c.Visible).OrderBy(Function(c) c.ColVIndex).ToList()
            For Each column In columns
                state.BandColumns.Add(New KeyValuePair(Of BandedGridColumn, Integer)(column, column.ColVIndex))
            Next
            For i = columns.Count - 1 To 0 Step -1
                columns(i).ColVIndex = columns.Count - 1 - i
            Next
        Next
    End Sub

    Private Shared Sub RestoreColumns(state As LinkState)
        ' Plain views get their saved column list back in its original order.
        For Each viewEntry As KeyValuePair(Of GridView, List(Of GridColumn)) In state.Views
            For i = 0 To viewEntry.Value.Count - 1
                viewEntry.Value(i).VisibleIndex = i
            Next
        Next
        ' Band levels are restored last-recorded first, so child levels are put back before the
        ' parent level that holds them.
        For i = state.Bands.Count - 1 To 0 Step -1
            Dim entry = state.Bands(i)
            For j = 0 To entry.Item2.Count - 1
                entry.Item1.MoveTo(j, entry.Item2(j))
            Next
        Next
        For Each item In state.RowHeights
            item.Key.OptionsView.RowAutoHeight = item.Value
        Next
        For Each item In state.RowWraps
            item.Item1.AppearancePrint.Row.Options.UseTextOptions = item.Item2
            item.Item1.AppearancePrint.Row.TextOptions.WordWrap = item.Item3
        Next
        For Each item In state.BandColumns
            item.Key.ColVIndex = item.Value
        Next
        For Each item In state.MinWidths
            item.Item1.MinWidth = item.Item2
        Next
        ' Widths are set again in a second pass; because of the inequality check, that pass only
        ' touches columns whose width changed again after the first.
        For pass = 1 To 2
            For Each item In state.MinWidths
                If item.Item1.Width <> item.Item3 Then item.Item1.Width = item.Item3
            Next
        Next
        For Each item In state.CellWraps
            item.Item1.AppearanceCell.Options.UseTextOptions = item.Item2
            item.Item1.AppearanceCell.TextOptions.WordWrap = item.Item3
        Next
        For Each item In state.HeaderWraps
            item.Item1.AppearancePrint.HeaderPanel.Options.UseTextOptions = item.Item2
            item.Item1.AppearancePrint.HeaderPanel.TextOptions.WordWrap = item.Item3
        Next
        ' Banded views are unlocked here, once their bands and columns are back.
        For Each view As GridView In state.BandedViews
            view.EndUpdate()
        Next
        ' Clearing every list makes a later call do nothing, so the several restore triggers
        ' together undo the changes once and end each update once.
        state.Bands.Clear()
        state.TextColumns.Clear()
        state.RowHeights.Clear()
        state.RowWraps.Clear()
        state.BandColumns.Clear()
        state.MinWidths.Clear()
        state.CellWraps.Clear()
        state.HeaderWraps.Clear()
        state.BandedViews.Clear()
        ' Fixed sides come back before the plain views are unlocked.
        For Each fixedItem In state.Fixed
            fixedItem.Key.Fixed = fixedItem.Value
        Next
        For Each viewItem In state.Views
            viewItem.Key.EndUpdate()
        Next
        state.Views.Clear()
        state.Fixed.Clear()
    End Sub
#End Region

#Region "عكس الألواح الداخلية (الخلايا) بعد بناء الصفحات"
    Friend Shared Function UnmirrorGridPanels(printing As PrintingSystemBase) As Integer
        ' Returns how many panels were changed; with no printing system the result is zero.
        If printing Is Nothing Then Return 0
        Dim reversedPanels = 0
        For Each page As Page In printing.Pages
            ' Pages expose their bricks through an InnerBricks property read by reflection; a page
            ' without it is skipped.
            Dim pageBricks = TryCast(GetMember(page, "InnerBricks"), System.Collections.IEnumerable)
            If pageBricks IsNot Nothing Then
                For Each pageBrick In pageBricks
                    reversedPanels += Unmirror(pageBrick, False)
                Next
            End If
        Next
        Return reversedPanels
    End Function

    Private Shared Function Unmirror(brick As Object, insideGrid As Boolean) As Integer
        If brick Is Nothing Then Return 0
        Dim reversedPanels = 0
        Dim panel = TryCast(brick, PanelBrick)
        ' Only panels below a CompositeBrick are changed; panels at page level keep their layout.
        If panel IsNot Nothing AndAlso insideGrid Then
            If panel.RightToLeftLayout Then
                panel.RightToLeftLayout = False
                reversedPanels += 1
            End If
        End If
        ' Children come from InnerBricks, or from Bricks when InnerBricks is missing or null.
        Dim children = TryCast(If(GetMember(brick, "InnerBricks"), GetMember(brick, "Bricks")), System.Collections.IEnumerable)
        If children IsNot Nothing Then
            ' Once inside a composite brick, every deeper brick counts as inside the grid.
            Dim childInsideGrid = insideGrid OrElse TypeOf brick Is CompositeBrick
            For Each child In children
                reversedPanels += Unmirror(child, childInsideGrid)
            Next
        End If
        Return reversedPanels
    End Function
#End Region

#Region "نقطة الدخول ومشاركة الأنظمة"
    ''' <summary>
    ''' Caches property lookups per type and name, including misses stored as Nothing, so repeated
    ''' brick walks do not repeat the reflection.
    ''' </summary>
    Private Shared ReadOnly MemberPropertyCache As New Dictionary(Of Type, Dictionary(Of String, PropertyInfo))()
    Private Shared ReadOnly MemberPropertyCacheLock As New Object()
    Private Shared Function GetCachedProperty(type As Type, name As String) As PropertyInfo
        ' One lock guards both cache levels, because these shared dictionaries are not safe for
        ' concurrent writes.
        SyncLock MemberPropertyCacheLock
            Dim map As Dictionary(Of String, PropertyInfo) = Nothing
            If Not MemberPropertyCache.TryGetValue(type, map) Then
                map = New Dictionary(Of String, PropertyInfo)(StringComparer.Ordinal)
                MemberPropertyCache(type) = map
            End If
            Dim cached As PropertyInfo = Nothing
            If map.TryGetValue(name, cached) Then
                Return cached
            End If
            Dim found As PropertyInfo = type.GetProperty(name, BindingFlags.Public Or BindingFlags.Instance)
            ' Indexed properties count as absent, since GetMember reads them without arguments.
            If found IsNot Nothing AndAlso found.GetIndexParameters().Length > 0 Then
                found = Nothing
            End If
            map(name) = found
            Return found
        End SyncLock
    End Function

    ''' <summary>
    ''' Returns Nothing when the public instance property does not exist or its getter throws;
    ''' target must not be Nothing.
    ''' </summary>
    Private Shared Function GetMember(target As Object, name As String) As Object
        Dim prop As PropertyInfo = GetCachedProperty(target.GetType(), name)
        If prop Is Nothing Then Return Nothing
        Try
            Return prop.GetValue(target, Nothing)
        Catch
            Return Nothing
        End Try
    End Function

    Public Shared Sub PrepareRightToLeft(link As PrintableComponentLink)
        If link Is Nothing Then Return
        Dim state As LinkState = Nothing
        ' A link that is already prepared keeps its first state and handlers.
        If PreparedLinks.TryGetValue(link, state) Then Return
        state = New LinkState()
        PreparedLinks.Add(link, state)
        VelratoReportFrame.ApplyNeutralLook(link)
        ' Before each area build, the document state mark is applied for the grid's form and then
        ' the columns are reversed; after the areas are built the grid is restored, with
        ' AfterBuildPages as a later second restore.
        AddHandler link.BeforeCreateAreas, Sub(sender As Object, e As EventArgs)
                                               Dim grid = TryCast(link.Component, GridControl)
                                               If grid IsNot Nothing Then VelratoDocumentStateMark.ApplyToPrintingSystem(link.PrintingSystem, grid.FindForm())
                                               ReverseColumns(link, state)
                                           End Sub
        AddHandler link.AfterCreateAreas, Sub(sender As Object, e As EventArgs) Call RestoreColumns(state)
    End Sub

    ''' <summary>
    ''' Builds the document first, then shows the standard preview in the grid's look and feel.
    ''' </summary>
    Public Shared Sub ShowPreview(grid As GridControl)
        Dim link = CreatePreparedLink(grid)
        link.ShowPreview(grid.LookAndFeel)
    End Sub

    Public Shared Sub ShowRibbonPreview(grid As GridControl)
        Dim link = CreatePreparedLink(grid)
        link.ShowRibbonPreview(grid.LookAndFeel)
    End Sub

    ''' <summary>
    ''' Both arguments are required; the framed link is shown in the modal report form.
    ''' </summary>
    Public Shared Sub ShowPreview(grid As GridControl, info As VelratoReportFrameInfo)
        If grid Is Nothing Then Throw New ArgumentNullException(NameOf(grid))
        If info Is Nothing Then Throw New ArgumentNullException(NameOf(info))
        ShowInReportViewer(CreateFramedLink(grid, info), info.Title)
    End Sub

    ''' <summary>
    ''' Snapshots of each changed setting, kept so that RestoreColumns can reverse them; all lists
    ''' except Watched and Mirrored are emptied by each restore.
    ''' </summary>
    Private NotInheritable Class LinkState
        Public ReadOnly Views As New List(Of KeyValuePair(Of GridView, List(Of GridColumn)))()
        Public ReadOnly Fixed As New List(Of KeyValuePair(Of GridColumn, FixedStyle))()
        ''' <summary>
        ''' Printing system whose events are already hooked for this link.
        ''' </summary>
        Public Watched As PrintingSystemBase
        ''' <summary>
        ''' True when a build reversed columns by hand; read after the pages are built.
        ''' </summary>
        Public Mirrored As Boolean
        ''' <summary>
        ''' Text columns with their clamped best width, used only by the landscape shrinking step.
        ''' </summary>
        Public ReadOnly TextColumns As New List(Of Tuple(Of GridColumn, Integer))()
        ''' <summary>
        ''' Column, original MinWidth and original Width.
        ''' </summary>
        Public ReadOnly MinWidths As New List(Of Tuple(Of GridColumn, Integer, Integer))()
        Public ReadOnly CellWraps As New List(Of Tuple(Of GridColumn, Boolean, DevExpress.Utils.WordWrap))()
        Public ReadOnly HeaderWraps As New List(Of Tuple(Of GridView, Boolean, DevExpress.Utils.WordWrap))()
        Public ReadOnly Bands As New List(Of Tuple(Of GridBandCollection, List(Of GridBand)))()
        Public ReadOnly RowHeights As New List(Of KeyValuePair(Of GridView, Boolean))()
        Public ReadOnly RowWraps As New List(Of Tuple(Of GridView, Boolean, DevExpress.Utils.WordWrap))()
        Public ReadOnly BandColumns As New List(Of KeyValuePair(Of BandedGridColumn, Integer))()
        Public ReadOnly BandedViews As New List(Of GridView)()
    End Class

    ''' <summary>
    ''' Printable component that draws only the Detail area through a supplied callback; all other
    ''' areas stay empty.
    ''' </summary>
    Private NotInheritable Class OptInDetailPrintable
        Implements IBasePrintable

        Private ReadOnly _draw As Action(Of BrickGraphics)

        Public Sub New(draw As Action(Of BrickGraphics))
            ' A callback is required, so a null one fails when the link is created.
            If draw Is Nothing Then Throw New ArgumentNullException(NameOf(draw))
            _draw = draw
        End Sub

        Public ReadOnly Property CreatesIntersectedBricks As Boolean Implements IBasePrintable.CreatesIntersectedBricks
            Get
                Return False
            End Get
        End Property

        Public Sub Initialize(printingSystem As PrintingSystemBase, link As LinkBase) Implements IBasePrintable.Initialize
        End Sub

        Public Overloads Sub Finalize(printingSystem As PrintingSystemBase, link As LinkBase) Implements IBasePrintable.Finalize
        End Sub

        Public Sub CreateArea(areaName As String, graph As BrickGraphics) Implements IBasePrintable.CreateArea
            ' The area name is matched ignoring case.
            If String.Equals(areaName, "Detail", StringComparison.OrdinalIgnoreCase) Then
                _draw.Invoke(graph)
            End If
        End Sub
    End Class

    Private Shared Function CreatePreparedLink(grid As GridControl) As PrintableComponentLink
        If grid Is Nothing Then Throw New ArgumentNullException(NameOf(grid))
        ' Each call uses a new printing system, so nothing is shared between previews.
        Dim ps As New PrintingSystem()
        Dim link As New PrintableComponentLink(ps)
        ps.Links.Add(link)
        link.Component = grid
        ' Preparing before CreateDocument lets the first build fire the hooked events.
        PrepareRightToLeft(link)
        link.CreateDocument()
        Return link
    End Function
#End Region

#Region "إطار التقارير"
    Friend Shared Function CreateOptInDetailLink(draw As Action(Of BrickGraphics), info As VelratoReportFrameInfo) As PrintableComponentLink
        If info Is Nothing Then Throw New ArgumentNullException(NameOf(info))
        Dim ps As New PrintingSystem()
        Dim link As New PrintableComponentLink(ps)
        ps.Links.Add(link)
        link.Component = New OptInDetailPrintable(draw)
        ' Landscape is forced on both the link and its page settings, along with right-to-left
        ' layout. Because the component is not a GridControl, the build hooks only restore state
        ' and skip reversing. The document is not built here.
        link.Landscape = True
        ps.PageSettings.Landscape = True
        link.RightToLeftLayout = True
        PrepareRightToLeft(link)
        VelratoReportFrame.Apply(link, info)
        ps.ExportOptions.PrintPreview.DefaultFileName = info.Title
        Return link
    End Function

    Friend Shared Function CreateFramedLink(grid As GridControl, info As VelratoReportFrameInfo) As PrintableComponentLink
        If grid Is Nothing Then Throw New ArgumentNullException(NameOf(grid))
        If info Is Nothing Then Throw New ArgumentNullException(NameOf(info))
        ' A blank PrintedBy is filled from UserCaption.
        If String.IsNullOrWhiteSpace(info.PrintedBy) Then info.PrintedBy = Convert.ToString(UserCaption)
        Dim ps As New PrintingSystem()
        Dim link As New PrintableComponentLink(ps)
        ps.Links.Add(link)
        link.Component = grid
        PrepareRightToLeft(link)
        ' This is set after preparing but read at build time, so a right-to-left grid gets
        ' link-level layout and its columns are only resized, not reversed by hand.
        link.RightToLeftLayout = (grid.RightToLeft = RightToLeft.Yes)
        VelratoReportFrame.Apply(link, info)
        ' The default export name drops the tatweel character, and falls back to a fixed Arabic
        ' name when the title is blank.
        ps.ExportOptions.PrintPreview.DefaultFileName = If(String.IsNullOrWhiteSpace(info.Title), "تقرير", info.Title.Replace("ـ", "").Trim())
        link.CreateDocument()
        Return link
    End Function

    Friend Shared Function TitleFromCaption(caption As String) As String
        ' For example, "Sales | Daily report:" loses the text before the last bar and its trailing
        ' colons, giving "Daily report"; a bar at the very end keeps the whole text.
        Dim value = (If(caption, "")).Replace("ـ", "").Trim()
        Dim separatorIndex = value.LastIndexOf("|"c)
        If separatorIndex >= 0 AndAlso separatorIndex < value.Length - 1 Then value = value.Substring(separatorIndex + 1).Trim()
        Return value.TrimEnd(":"c).Trim()
    End Function

    Friend Shared Function DateFilterLine(label As String, value As Object) As String
        ' Null and database null give an empty line, as does text that does not parse with the
        ' invariant culture.
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Dim parsed As Date
        If TypeOf value Is Date Then
            parsed = CDate(value)
        ElseIf Not Date.TryParse(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, parsed) Then
            Return ""
        End If
        ' Formats the result as the label, a colon, then the date as year-month-day with invariant
        ' digits.
        Return label & ": " & parsed.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
    End Function

    Friend Shared Sub ShowInReportViewer(link As PrintableComponentLink, title As String)
        If link Is Nothing Then Throw New ArgumentNullException(NameOf(link))
        ' The report form is modal and is disposed once ShowDialog returns. The document is built
        ' after the viewer gets its source and the viewer is then refreshed again; a link built
        ' earlier is rebuilt here, which ReverseColumns handles by restoring first.
        Using reportForm As New FrmReport
            reportForm.docViewer.DocumentSource = link
            reportForm.docViewer.Refresh()
            link.CreateDocument()
            reportForm.docViewer.Refresh()
            reportForm.DocumentTitel = (If(title, "")).Replace("ـ", "").Trim()
            ' Fields unrelated to a grid report are left blank.
            reportForm.DocumentNo = ""
            reportForm.HesabNum = ""
            reportForm.reciver_number = ""
            reportForm.ShowDialog()
        End Using
    End Sub
#End Region

End Class
