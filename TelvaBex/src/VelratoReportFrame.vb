' Decorates DevExpress grid print links for paper output. Apply keeps one FrameState per link,
' holding the info, the resolved company block, and prebuilt printed-at and brand texts. It also
' sets up an A4 page and hooks the link's area events, so that the report header, the totals
' footer and the marginal bands are drawn as bricks. ApplyNeutralLook keeps a separate state for
' plain list exports. Around each document build, ApplyLook snapshots and overrides each grid
' view's print appearances, captions and row options, and RestoreLook puts them back afterwards.
' After pagination, the marginal header is pruned from the first page through reflection.
Imports System.IO
Imports System.Text.RegularExpressions
Imports DevExpress.Drawing
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrintingLinks

''' <summary>
''' The neutral print decoration for every list and report in the system.
''' A report export stamps its company block, title, filters, totals,
''' printing stamp and footer from the declarative <see cref="VelratoReportFrameInfo"/>;
''' a list export gets a neutral print look without the frame.
''' </summary>
Public NotInheritable Class VelratoReportFrame
    ''' <summary>
    ''' Brick tag of the marginal header band, so the first page
    ''' can suppress it without removing the fixed page margin.
    ''' </summary>
    Public Const MarginalHeaderTag As String = "VelratoReportFrame.MarginalHeader"

    ''' <summary>
    ''' Page margins, written onto the link by ConfigurePage on every Apply call, so the marginal
    ''' bands keep fixed room on each page.
    ''' </summary>
    Private Const MarginSide As Integer = 30
    Private Const MarginTop As Integer = 50
    Private Const MarginBottom As Integer = 45

    ''' <summary>
    ''' Per-link state for plain list exports, kept apart from States so one link can carry both.
    ''' The weak table lets an entry go away with its link instead of keeping the link alive.
    ''' </summary>
    Private Shared ReadOnly PlainStates _
        As New System.Runtime.CompilerServices.ConditionalWeakTable(Of PrintableComponentLink, FrameState)

    Private Shared ReadOnly RuleColor As Color = VelratoPrintPalette.Rule
    Private Shared ReadOnly SoftRuleColor As Color = VelratoPrintPalette.SoftRule
    Private Shared ReadOnly BoxBack As Color = VelratoPrintPalette.Box
    Private Shared ReadOnly HeaderBack As Color = VelratoPrintPalette.Header
    Private Shared ReadOnly FooterBack As Color = VelratoPrintPalette.Footer
    Private Shared ReadOnly ZebraBack As Color = VelratoPrintPalette.Zebra
    Private Shared ReadOnly GreyText As Color = VelratoPrintPalette.GreyText

    ''' <summary>
    ''' The Arabic tatweel (elongation) character. Clean removes it from every drawn string, and
    ''' ApplyLook removes it from column captions while printing.
    ''' </summary>
    Private Shared ReadOnly TatweelChar As String = ChrW(&H640).ToString

    ''' <summary>
    ''' Per-link frame state created by Apply. Its presence at event time tells the neutral-look
    ''' handler to leave the styling to the frame.
    ''' </summary>
    Private Shared ReadOnly States _
        As New System.Runtime.CompilerServices.ConditionalWeakTable(Of PrintableComponentLink, FrameState)

    ''' <summary>
    ''' Snapshot of one grid view taken by ApplyLook. It holds the three print option flags, each
    ''' print appearance paired with a clone of its pre-print values, and each altered column paired
    ''' with its original caption. RestoreLook replays these in place.
    ''' </summary>
    Private NotInheritable Class ViewLook
        Public View As DevExpress.XtraGrid.Views.Grid.GridView
        Public UsePrintStyles As Boolean
        Public EvenRow As Boolean
        Public OddRow As Boolean
        Public ReadOnly Saved As New List(Of KeyValuePair(Of DevExpress.Utils.AppearanceObject, _
                                                            DevExpress.Utils.AppearanceObject))()
        Public ReadOnly Captions As New List(Of KeyValuePair(Of DevExpress.XtraGrid.Columns.GridColumn, String))()
    End Class

    ''' <summary>
    ''' Shared by all event lambdas of one link. Hooked stops link handlers from being attached
    ''' twice. Watched records which printing system already has handlers. Printing gates the row
    ''' style handlers. HookedViews gives each view its style handlers once, since those handlers
    ''' stay attached after printing.
    ''' </summary>
    Private NotInheritable Class FrameState
        Public Info As VelratoReportFrameInfo
        Public Company As VelratoReportFrameCompany
        Public PrintedText As String = ""
        Public BrandText As String = ""
        Public Hooked As Boolean
        Public Watched As PrintingSystemBase
        Public ReadOnly Looks As New List(Of ViewLook)()
        Public Printing As Boolean
        Public ReadOnly HookedViews As New HashSet(Of DevExpress.XtraGrid.Views.Grid.GridView)()
    End Class

    ''' <summary>
    ''' All members are shared, so the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Dresses a list export with the neutral print style: the grid's own
    ''' interface colours are replaced with the paper palette while printing.
    ''' A link that also carries the full frame is left to the frame.
    ''' Call before CreateDocument/ShowPreview.
    ''' </summary>
    Friend Shared Sub ApplyNeutralLook(link As PrintableComponentLink)
        ' A null link is ignored here, whereas Apply throws for one.
        If link Is Nothing Then Return

        Dim existing As FrameState = Nothing
        ' A second call for the same link returns early, so its handlers are attached once.
        If PlainStates.TryGetValue(link, existing) Then Return

        Dim plain As New FrameState()
        PlainStates.Add(link, plain)
        ' States is checked when the event fires, not now. The neutral look therefore yields to
        ' the frame even if Apply is called after this method.
        AddHandler link.BeforeCreateAreas, Sub(sender As Object, e As EventArgs)
                                               Dim framed As FrameState = Nothing
                                               If Not States.TryGetValue(link, framed) Then
                                                   ApplyLook(plain, link)
                                               End If
                                           End Sub
        ' Restoring after area creation, and on a failed build, returns the grid to its on-screen
        ' colours.
        AddHandler link.AfterCreateAreas, Sub(sender As Object, e As EventArgs) RestoreLook(plain)
        ' The exception handler binds to the printing system the link holds at this moment.
        Dim system = link.PrintingSystemBase
        If system IsNot Nothing Then
            AddHandler system.CreateDocumentException, Sub(sender As Object, e As ExceptionEventArgs) RestoreLook(plain)
        End If
    End Sub

    ''' <summary>
    ''' Installs the frame on a print link. Safe against double hooking.
    ''' </summary>
    Public Shared Sub Apply(link As PrintableComponentLink, info As VelratoReportFrameInfo)
        If link Is Nothing Then Throw New ArgumentNullException("link")
        If info Is Nothing Then Throw New ArgumentNullException("info")

        ' GetValue creates the state on first use and returns the same object on later calls, so
        ' repeated Apply calls update one shared state.
        Dim state = States.GetValue(link, Function(key) New FrameState())
        state.Info = info
        state.Company = ResolveCompany(info)
        Dim stamp As DateTime
        ' A default (unset) PrintedAt falls back to the current local time.
        If info.PrintedAt = Nothing Then stamp = DateTime.Now Else stamp = info.PrintedAt
        ' The printed-by caption is built from the trimmed user name, a dash and the stamp.
        ' Invariant culture keeps the yyyy/MM/dd HH:mm form independent of the thread culture.
        state.PrintedText = Clean("طُبع بواسطة " & (If(info.PrintedBy, "")).Trim() & " — " &
            stamp.ToString("yyyy/MM/dd HH:mm", Globalization.CultureInfo.InvariantCulture))
        ' Without a user name, the caption is replaced by the shorter form that carries only the
        ' stamp.
        If String.IsNullOrWhiteSpace(info.PrintedBy) Then
            state.PrintedText = Clean("طُبع في " & stamp.ToString("yyyy/MM/dd HH:mm", Globalization.CultureInfo.InvariantCulture))
        End If
        state.BrandText = Clean(FooterBrand(info.BrandText))

        ' Page setup runs on every call, so a later call reapplies A4 and the margins.
        ConfigurePage(link)

        ' Repeated calls still refresh the info, company, stamp and page setup above, but the
        ' link's event handlers are only attached once.
        If Not state.Hooked Then
        state.Hooked = True

        ' ApplyLook and RestoreLook bracket area creation. The four area handlers read the shared
        ' state at draw time, so a later Apply call changes what the next build draws.
        AddHandler link.BeforeCreateAreas, Sub(sender As Object, e As EventArgs) ApplyLook(state, link)
        AddHandler link.AfterCreateAreas, Sub(sender As Object, e As EventArgs) RestoreLook(state)
        AddHandler link.CreateReportHeaderArea, Sub(sender As Object, e As CreateAreaEventArgs) DrawReportHeader(e.Graph, link, state)
        AddHandler link.CreateReportFooterArea, Sub(sender As Object, e As CreateAreaEventArgs) DrawReportFooter(e.Graph, link, state)
        AddHandler link.CreateMarginalHeaderArea, Sub(sender As Object, e As CreateAreaEventArgs) DrawMarginalHeader(e.Graph, link, state)
        AddHandler link.CreateMarginalFooterArea, Sub(sender As Object, e As CreateAreaEventArgs) DrawMarginalFooter(e.Graph, link, state)
        End If

        Dim system = link.PrintingSystemBase
        ' Handlers are added only when the printing system differs from the last one seen, so one
        ' system gets them once.
        If system IsNot Nothing AndAlso system IsNot state.Watched Then
            state.Watched = system
            ' Runs after pagination, when page 0 exists and its bricks can be pruned.
            AddHandler system.AfterBuildPages, Sub(sender As Object, e As EventArgs) HideMarginalHeaderOnFirstPage(system)
            AddHandler system.CreateDocumentException, Sub(sender As Object, e As ExceptionEventArgs) RestoreLook(state)
        End If
    End Sub

    ''' <summary>
    ''' An explicit Company wins. Otherwise branch data is read by BranchId, through the captured
    ''' connection string when one is given, and converted together with the logo directory. Any
    ''' exception yields an empty company, so the report prints without the company block rather
    ''' than failing.
    ''' </summary>
    Private Shared Function ResolveCompany(info As VelratoReportFrameInfo) As VelratoReportFrameCompany
        If info.Company IsNot Nothing Then Return info.Company
        Try
            Dim table As DataTable
            If Not String.IsNullOrWhiteSpace(info.ConnectionString) Then
                table = VelratoBranchInfoProvider.ReadInfoCaptured(info.BranchId, info.ConnectionString)
            Else
                table = VelratoBranchInfoProvider.ReadInfo(info.BranchId)
            End If
            Return VelratoReportFrameCompany.FromTable(table, info.LogoDirectory)
        Catch
            Return New VelratoReportFrameCompany()
        End Try
    End Function

    ''' <summary>
    ''' A4 is set both on the link and, when present, on the printing system's page settings.
    ''' Existing page header and footer content is cleared so it does not print next to the frame's
    ''' own marginal bands.
    ''' </summary>
    Private Shared Sub ConfigurePage(link As PrintableComponentLink)
        link.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        link.Margins.Left = MarginSide
        link.Margins.Right = MarginSide
        link.Margins.Top = MarginTop
        link.Margins.Bottom = MarginBottom

        Dim pageSettings = link.PrintingSystemBase?.PageSettings
        If pageSettings IsNot Nothing Then pageSettings.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4

        Dim hf = TryCast(link.PageHeaderFooter, PageHeaderFooter)
        If hf IsNot Nothing Then
            hf.Header.Content.Clear()
            hf.Footer.Content.Clear()
        End If
    End Sub

    Private Shared Sub ApplyLook(state As FrameState, link As PrintableComponentLink)
        ' Leftover styling is restored first. Otherwise a second build without an AfterCreateAreas
        ' in between would snapshot already-styled appearances as the originals.
        RestoreLook(state)
        ' Printing switches on the row style handlers attached by HookPaperColors.
        state.Printing = True

        Dim grid = TryCast(link.Component, DevExpress.XtraGrid.GridControl)
        ' A component other than a GridControl keeps its own look.
        If grid Is Nothing Then Return

        ' Every GridView in the control, detail views included, gets its own snapshot and styling.
        For Each view As DevExpress.XtraGrid.Views.Grid.GridView In grid.ViewCollection.OfType(Of DevExpress.XtraGrid.Views.Grid.GridView)()
            Dim look As New ViewLook With {
                .View = view,
                .UsePrintStyles = view.OptionsPrint.UsePrintStyles,
                .EvenRow = view.OptionsPrint.EnableAppearanceEvenRow,
                .OddRow = view.OptionsPrint.EnableAppearanceOddRow
            }
            state.Looks.Add(look)

            HookPaperColors(state, view)

            Dim appear = view.AppearancePrint
            ' The eight print appearances changed below. Each is cloned before it is modified so
            ' that RestoreLook can Assign the original back.
            Dim appearances As DevExpress.Utils.AppearanceObject() = {appear.HeaderPanel, appear.Row, appear.EvenRow, appear.OddRow,
                appear.FooterPanel, appear.GroupFooter, appear.GroupRow, appear.Lines}
            For Each appearance In appearances
                look.Saved.Add(New KeyValuePair(Of DevExpress.Utils.AppearanceObject, _
                    DevExpress.Utils.AppearanceObject)(appearance, CType(appearance.Clone(), DevExpress.Utils.AppearanceObject)))
            Next

            ' Print styles must be on for AppearancePrint to be used instead of the screen
            ' appearance.
            view.OptionsPrint.UsePrintStyles = True

            For Each column As DevExpress.XtraGrid.Columns.GridColumn In view.Columns
                Dim caption = column.Caption
                ' Only captions that contain a tatweel are recorded and cleaned, so RestoreLook
                ' reverts just those columns.
                If Not String.IsNullOrEmpty(caption) AndAlso caption.Contains(TatweelChar) Then
                    look.Captions.Add(New KeyValuePair(Of DevExpress.XtraGrid.Columns.GridColumn, String)(column, caption))
                    column.Caption = Clean(caption)
                End If
            Next

            ' Header, footers and group rows are bold. Data rows use the softer rule colour for
            ' their borders.
            Style(appear.HeaderPanel, HeaderBack, True, RuleColor)
            Style(appear.Row, Color.White, False, SoftRuleColor)
            Style(appear.EvenRow, ZebraBack, False, SoftRuleColor)
            Style(appear.OddRow, Color.White, False, SoftRuleColor)
            Style(appear.FooterPanel, FooterBack, True, GreyText)
            Style(appear.GroupFooter, FooterBack, True, RuleColor)
            Style(appear.GroupRow, VelratoPrintPalette.GroupRow, True, RuleColor)
            appear.Lines.BackColor = SoftRuleColor
            appear.Lines.Options.UseBackColor = True

            ' Zebra striping appears only for Report-kind frames. The plain list state has no
            ' Info, so list exports print unstriped. The odd-row appearance stays off, and the
            ' stripes come from PaperBack.
            view.OptionsPrint.EnableAppearanceEvenRow = state.Info IsNot Nothing AndAlso
                state.Info.Kind = VelratoReportFrameKind.Report
            view.OptionsPrint.EnableAppearanceOddRow = False
        Next
    End Sub

    ' While printing is in effect, each row and row cell gets the paper
    ' background, so the interface's own row tints do not reach the sheet.
    Private Shared Sub HookPaperColors(state As FrameState, view As DevExpress.XtraGrid.Views.Grid.GridView)
        ' HashSet.Add returns False for a view already hooked, so repeated builds never stack
        ' handlers. The handlers are never removed; the Printing flag silences them between
        ' builds.
        If state.HookedViews.Add(view) Then
            AddHandler view.RowCellStyle, Sub(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs)
                ' Negative row handles denote group and other non-data rows, which keep their
                ' print appearance.
                If state.Printing AndAlso e.RowHandle >= 0 Then
                    e.Appearance.BackColor = PaperBack(view, e.RowHandle)
                End If
            End Sub
            AddHandler view.RowStyle, Sub(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs)
                If state.Printing AndAlso e.RowHandle >= 0 Then
                    e.Appearance.BackColor = PaperBack(view, e.RowHandle)
                    ' Both gradient colours are set so that a gradient row style also prints flat.
                    e.Appearance.BackColor2 = PaperBack(view, e.RowHandle)
                End If
            End Sub
        End If
    End Sub

    ''' <summary>
    ''' Visible indexes 0, 1, 2, 3 give white, zebra, white, zebra. The first visible row is
    ''' therefore always white, and without even-row appearance every row is white.
    ''' </summary>
    Private Shared Function PaperBack(view As DevExpress.XtraGrid.Views.Grid.GridView, rowHandle As Integer) As Color
        If view.OptionsPrint.EnableAppearanceEvenRow AndAlso (view.GetVisibleIndex(rowHandle) And 1) = 1 Then
            Return ZebraBack
        End If
        Return Color.White
    End Function

    ''' <summary>
    ''' Each value is paired with its Use option, because an appearance ignores values whose option
    ''' is off. Bold replaces the font with a bold copy of the current one.
    ''' </summary>
    Private Shared Sub Style(appearance As DevExpress.Utils.AppearanceObject, back As Color, bold As Boolean, border As Color)
        appearance.BackColor = back
        appearance.Options.UseBackColor = True
        appearance.ForeColor = Color.Black
        appearance.Options.UseForeColor = True
        appearance.BorderColor = border
        appearance.Options.UseBorderColor = True
        If bold Then
            appearance.Font = New Font(appearance.Font, FontStyle.Bold)
            appearance.Options.UseFont = True
        End If
    End Sub

    ''' <summary>
    ''' Printing is cleared first so the row handlers stop tinting. Then saved clones, captions and
    ''' option flags are put back. Looks is emptied, so a repeated call does nothing. This runs from
    ''' AfterCreateAreas, from the exception handlers and at the start of ApplyLook.
    ''' </summary>
    Private Shared Sub RestoreLook(state As FrameState)
        state.Printing = False
        For Each look In state.Looks
            For Each pair In look.Saved
                pair.Key.Assign(pair.Value)
            Next
            For Each pair In look.Captions
                pair.Key.Caption = pair.Value
            Next
            look.View.OptionsPrint.UsePrintStyles = look.UsePrintStyles
            look.View.OptionsPrint.EnableAppearanceEvenRow = look.EvenRow
            look.View.OptionsPrint.EnableAppearanceOddRow = look.OddRow
        Next
        state.Looks.Clear()
    End Sub

    ''' <summary>
    ''' Content stacks downward from y = 0: company block, a thick rule, the title, then the filter
    ''' grid. An empty 8-high brick closes the band, leaving a gap before the grid. Rectangles are
    ''' computed left to right and mirrored by Place under an RTL link.
    ''' </summary>
    Private Shared Sub DrawReportHeader(g As BrickGraphics, link As PrintableComponentLink, state As FrameState)
        Dim rtl = link.RightToLeftLayout
        Dim width = g.ClientPageSize.Width
        Dim y As Single = 0

        Dim company = state.Company
        ' With a 64-high company block, y becomes 64, the rule is drawn at 68, and the next
        ' content starts at 76.
        If company IsNot Nothing AndAlso Not company.IsEmpty Then
            y = DrawCompany(g, rtl, width, company, y)
            y += 4
            Rule(g, rtl, y, width, RuleColor, 1.5F)
            y += 8
        End If

        Dim title = Clean(state.Info.Title)
        If title.Length > 0 Then
            Dim font = Face(16, True)
            ' The height is measured at full width so a long title that wraps still fits; 6 is
            ' added as padding.
            Dim height = Measure(g, title, font, width, True) + 6
            DrawText(g, rtl, title, New RectangleF(0, y, width, height), font, Color.Black, Side.Center, True,
                     Color.Transparent, DevExpress.XtraPrinting.BorderSide.None, Color.Black, 0)
            y += height + 4
        End If

        y = DrawFilters(g, rtl, width, state.Info.FilterLines, y)

        Dim probe As New RectangleF(0, y, 1, 8)
        g.DrawEmptyBrick(Place(g, rtl, probe))
    End Sub

    ''' <summary>
    ''' Lays the logo, the Arabic block and the Latin block on one band and returns the y just below
    ''' the tallest of the three.
    ''' </summary>
    Private Shared Function DrawCompany(g As BrickGraphics, rtl As Boolean, width As Single,
                                        company As VelratoReportFrameCompany, top As Single) As Single
        Dim logoWidth As Single = 0
        Dim logoHeight As Single = 0
        If company.HasLogo Then
            Try
                Using stream As New MemoryStream(company.LogoBytes)
                    Using image = System.Drawing.Image.FromStream(stream)
                        ' The logo fits a 64-high box at most 130 wide, keeping its aspect ratio.
                        ' A 400x200 image gives 128x64. A 600x200 image is capped to 130 wide, so
                        ' its height drops to 130*200/600, about 43.3. An unreadable image removes
                        ' the logo from the layout.
                        logoHeight = 64
                        logoWidth = CSng(Math.Min(130, image.Width * logoHeight / Math.Max(1, image.Height)))
                        If logoWidth < image.Width * logoHeight / Math.Max(1, image.Height) Then
                            logoHeight = CSng(logoWidth * Math.Max(1, image.Height) / Math.Max(1, image.Width))
                        End If
                    End Using
                End Using
            Catch
                logoWidth = 0
                logoHeight = 0
            End Try
        End If

        Dim margin As Single = 10
        ' Each text block takes half the width left after the logo and two margins, but never less
        ' than 120. With width 535 and a 128-wide logo, that is (535-128-20)/2 = 193.5.
        Dim blockWidth = Math.Max(120, (width - logoWidth - margin * 2) / 2)
        Dim logoX As Single
        Dim arabicX As Single
        Dim latinX As Single
        ' Setting 1 puts the logo at the right, the Arabic block beside it and the Latin block at
        ' the left edge. Setting 2 puts the logo at the left, the Latin block after it and the
        ' Arabic block at the right edge. Any other value centres the logo between the two edge
        ' blocks.
        Select Case company.LogoSetting
            Case 1
                logoX = width - logoWidth
                arabicX = width - logoWidth - margin - blockWidth
                latinX = 0
            Case 2
                logoX = 0
                latinX = logoWidth + margin
                arabicX = width - blockWidth
            Case Else
                logoX = (width - logoWidth) / 2
                arabicX = width - blockWidth
                latinX = 0
        End Select

        Dim arabicHeight = DrawLines(g, rtl, arabicX, top, blockWidth, True,
            Tuple.Create(company.Title, 13.0F, True, Color.Black),
            Tuple.Create(company.SubTitle, 10.0F, False, Color.Black),
            Tuple.Create(company.Address, 9.0F, False, GreyText))
        Dim latinHeight = DrawLines(g, rtl, latinX, top, blockWidth, False,
            Tuple.Create(company.TitleLatin, 12.0F, True, Color.Black),
            Tuple.Create(company.SubTitleLatin, 9.5F, False, Color.Black),
            Tuple.Create(company.AddressLatin, 8.5F, False, GreyText))

        If logoWidth > 0 Then
            ' The bytes are read again into a DXImage for the brick. ZoomImage scales the image
            ' inside the computed box.
            Dim dxImage = DevExpress.Drawing.DXImage.FromStream(New MemoryStream(company.LogoBytes))
            Dim placed = Place(g, rtl, New RectangleF(logoX, top, logoWidth, logoHeight))
            Dim brick = g.DrawImage(dxImage, placed)
            brick.SizeMode = ImageSizeMode.ZoomImage
        End If

        Return top + Math.Max(logoHeight, Math.Max(arabicHeight, latinHeight))
    End Function

    ''' <summary>
    ''' Draws the non-empty lines top-down, each with its own size, weight and colour. Lines that
    ''' are empty after Clean are skipped, leaving no gap. Returns the height used.
    ''' </summary>
    Private Shared Function DrawLines(g As BrickGraphics, rtl As Boolean, x As Single, top As Single, width As Single,
                                      arabic As Boolean, ParamArray lines() As Tuple(Of String, Single, Boolean, Color)) As Single
        Dim y = top
        For Each line In lines
            Dim text = Clean(line.Item1)
            If text.Length = 0 Then Continue For
            Dim font = Face(line.Item2, line.Item3)
            Dim rowHeight = Measure(g, text, font, width, arabic) + 2
            DrawText(g, rtl, text, New RectangleF(x, y, width, rowHeight), font, line.Item4,
                     If(arabic, Side.Right, Side.Left), arabic, Color.Transparent, DevExpress.XtraPrinting.BorderSide.None, Color.Black, 0)
            y += rowHeight
        Next
        Return y - top
    End Function

    Private Shared Function DrawFilters(g As BrickGraphics, rtl As Boolean, width As Single, lines As IList(Of String), top As Single) As Single
        ' Dates are wrapped in direction marks, and lines left empty after cleaning are dropped.
        Dim cleaned As List(Of String) = lines.Select(Function(line) DirectionalDates(Clean(line))).Where(Function(line) line.Length > 0).ToList()
        If cleaned.Count = 0 Then Return top

        ' One filter gives one column, two to six filters give two, and more give three. Seven
        ' filters therefore make three rows of three; the last row has one filled cell and two
        ' empty bordered cells.
        Dim columns As Integer = If(cleaned.Count = 1, 1, If(cleaned.Count <= 6, 2, 3))

        Dim cellWidth = width / columns
        Dim font = Face(9, False)
        Dim y = top
        For row = 0 To cleaned.Count - 1 Step columns
            Dim rowHeight As Single = 0
            For column = 0 To columns - 1
                If row + column < cleaned.Count Then
                    ' The row height is the tallest text in the row, measured 10 narrower to allow
                    ' for the cell padding; 8 is added below.
                    rowHeight = Math.Max(rowHeight, Measure(g, cleaned(row + column), font, cellWidth - 10, True))
                End If
            Next
            rowHeight += 8
            For column = 0 To columns - 1
                Dim text = If(row + column < cleaned.Count, cleaned(row + column), "")
                ' Cell positions are counted from the right edge, so the first filter takes the
                ' rightmost logical cell before Place is applied.
                Dim rtlColumn = width - cellWidth * (column + 1)
                DrawText(g, rtl, text, New RectangleF(rtlColumn, y, cellWidth, rowHeight), font, Color.Black, Side.Right, True,
                         BoxBack, DevExpress.XtraPrinting.BorderSide.All,
                         RuleColor, 1)
            Next
            y += rowHeight
        Next
        Return y
    End Function

    ''' <summary>
    ''' Drawing starts at y = 12 with the totals table, followed by the footer note and the
    ''' signature. The closing empty brick is drawn only when y has moved past 12, that is, when
    ''' something was drawn.
    ''' </summary>
    Private Shared Sub DrawReportFooter(g As BrickGraphics, link As PrintableComponentLink, state As FrameState)
        Dim rtl = link.RightToLeftLayout
        Dim width = g.ClientPageSize.Width
        Dim y As Single = 12

        ' Totals that the grid's own footer summaries already print are left out.
        Dim totals = RemainingTotals(link, state.Info)
        If totals.Count > 0 Then
            ' Rows are the distinct line names. Columns are the captions in their declared
            ' Info.Totals order, kept only when a remaining total uses them.
            Dim lines = totals.Select(Function(t) Clean(t.Line)).Distinct().ToList()
            Dim captions As New HashSet(Of String)(totals.Select(Function(t) Clean(t.Caption)))
            Dim columns = state.Info.Totals.Select(Function(t) Clean(t.Caption)).Where(Function(c) c.Length > 0 AndAlso captions.Contains(c)).Distinct().ToList()

            Dim titleFont = Face(10, True)
            Dim titleHeight = Measure(g, "الإجماليات", titleFont, width, True) + 6
            DrawText(g, rtl, "الإجماليات", New RectangleF(0, y, width, titleHeight), titleFont, Color.Black, Side.Right, True,
                     Color.Transparent, DevExpress.XtraPrinting.BorderSide.None, Color.Black, 0)
            y += titleHeight

            Dim smallFont = Face(9, False)
            Dim boldFont = Face(9, True)
            ' The label column is 26% of the width, capped at 150. Value columns share the rest,
            ' each capped at 150, and the table is right-aligned. With width 535 and two captions:
            ' label 139.1, each value 150, total 439.1, left edge 95.9.
            Dim labelWidth = Math.Min(width * 0.26F, 150.0F)
            Dim valueWidth = Math.Min(150.0F, (width - labelWidth) / Math.Max(1, columns.Count))
            Dim totalValueWidth = labelWidth + valueWidth * columns.Count
            Dim sectionLeft = width - totalValueWidth

            Dim minHeight As Single = 22
            Dim headerHeight = minHeight
            For c = 0 To columns.Count - 1
                headerHeight = Math.Max(headerHeight, Measure(g, columns(c), boldFont, valueWidth - 10, True) + 8)
            Next

            ' The label cell sits at the table's right edge; value column c is placed c+1 widths
            ' to its left.
            DrawText(g, rtl, "البند", New RectangleF(sectionLeft + totalValueWidth - labelWidth, y, labelWidth, headerHeight), boldFont, Color.Black, Side.Right, True,
                     HeaderBack, DevExpress.XtraPrinting.BorderSide.All,
                     RuleColor, 1)
            For c = 0 To columns.Count - 1
                DrawText(g, rtl, columns(c), New RectangleF(sectionLeft + totalValueWidth - labelWidth - valueWidth * (c + 1), y, valueWidth, headerHeight), boldFont, Color.Black, Side.Center, True,
                         HeaderBack, DevExpress.XtraPrinting.BorderSide.All,
                         RuleColor, 1)
            Next
            y = y + headerHeight

            For Each lineName In lines
                Dim rowHeight = Math.Max(minHeight, Measure(g, lineName, boldFont, labelWidth - 10, True) + 8)
                DrawText(g, rtl, lineName, New RectangleF(sectionLeft + totalValueWidth - labelWidth, y, labelWidth, rowHeight), boldFont, Color.Black, Side.Right, True,
                         BoxBack, DevExpress.XtraPrinting.BorderSide.All,
                         RuleColor, 1)
                For c = 0 To columns.Count - 1
                    Dim caption = columns(c)
                    ' A line and caption pair with no total prints a dash.
                    Dim foundValue = totals.FirstOrDefault(Function(t) Clean(t.Line) = lineName AndAlso Clean(t.Caption) = caption)
                    DrawText(g, rtl, If(foundValue Is Nothing, "—", foundValue.Value), New RectangleF(sectionLeft + totalValueWidth - labelWidth - valueWidth * (c + 1), y, valueWidth, rowHeight), smallFont, Color.Black, Side.Center, False,
                             Color.White, DevExpress.XtraPrinting.BorderSide.All,
                             RuleColor, 1)
                Next
                y = y + rowHeight
            Next
        End If

        Dim note = Clean(state.Info.FooterNote)
        If note.Length > 0 Then
            Dim font = Face(8.5F, False)
            Dim noteHeight = Measure(g, note, font, width, True) + 6
            DrawText(g, rtl, note, New RectangleF(0, y + 8, width, noteHeight), font, GreyText, Side.Right, True,
                     Color.Transparent, DevExpress.XtraPrinting.BorderSide.None, Color.Black, 0)
            y += noteHeight + 8
        End If

        Dim signature = Clean(state.Info.SignatureText)
        If signature.Length > 0 Then
            Dim font = Face(11, True)
            Dim signatureHeight = Measure(g, signature, font, width, True) + 8
            DrawText(g, rtl, signature, New RectangleF(0, y + 20, width, signatureHeight), font, Color.Black, Side.Center, True,
                     Color.Transparent, DevExpress.XtraPrinting.BorderSide.None, Color.Black, 0)
            y += signatureHeight + 20
        End If

        If y > 12 Then g.DrawEmptyBrick(Place(g, rtl, New RectangleF(0, y, 1, 4)))
    End Sub

    ''' <summary>
    ''' A total is dropped only when its GridField names a main-view column that is visible and has
    ''' a summary, and the view both shows and prints its footer. Totals without a GridField, and
    ''' all totals when the main view is not a GridView, are kept.
    ''' </summary>
    Friend Shared Function RemainingTotals(link As PrintableComponentLink, info As VelratoReportFrameInfo) As List(Of VelratoReportFrameTotal)
        Dim grid = TryCast(link.Component, DevExpress.XtraGrid.GridControl)
        Dim view = If(grid Is Nothing, Nothing, TryCast(grid.MainView, DevExpress.XtraGrid.Views.Grid.GridView))
        Dim kept As New List(Of VelratoReportFrameTotal)()
        For Each total In info.Totals
            If total.GridField IsNot Nothing AndAlso view IsNot Nothing Then
                Dim column = view.Columns.ColumnByFieldName(total.GridField)
                If column IsNot Nothing AndAlso column.Visible AndAlso column.Summary.Count > 0 AndAlso
                   view.OptionsView.ShowFooter AndAlso view.OptionsPrint.PrintFooter Then
                    Continue For
                End If
            End If
            kept.Add(total)
        Next
        Return kept
    End Function

    Private Shared Sub DrawMarginalHeader(g As BrickGraphics, link As PrintableComponentLink, state As FrameState)
        Dim rtl = link.RightToLeftLayout
        Dim width = g.ClientPageSize.Width
        Dim company = If(state.Company Is Nothing, "", Clean(state.Company.Title))
        Dim title = Clean(state.Info.Title)
        ' Company and title are joined with a bar when both exist, otherwise whichever one is
        ' non-empty is used. Nothing is drawn when both are empty.
        Dim text As String = If(company.Length > 0 AndAlso title.Length > 0, company & " | " & title, company & title)
        If text.Length = 0 Then Return
        Dim band = DrawText(g, rtl, text, New RectangleF(0, 0, width, 16), Face(8, False), GreyText, Side.Right, True,
                            Color.Transparent, DevExpress.XtraPrinting.BorderSide.None, Color.Black, 0)
        ' Both the text and its rule carry the tag, so the first-page pruning finds them.
        band.Tag = MarginalHeaderTag
        Dim ruleBrick = Rule(g, rtl, 17, width, SoftRuleColor, 1)
        ruleBrick.Tag = MarginalHeaderTag
    End Sub

    ''' <summary>
    ''' Only page 0 is touched. Its brick list is read through Member and walked from the end, so
    ''' removals do not shift the indexes still to visit. Any exception is swallowed, and the header
    ''' then simply stays on page 1.
    ''' </summary>
    Private Shared Sub HideMarginalHeaderOnFirstPage(printing As PrintingSystemBase)
        Try
            If printing Is Nothing OrElse printing.Pages.Count = 0 Then Return
            Dim page = printing.Pages(0)
            Dim bricks = TryCast(Member(page, "InnerBricks"), System.Collections.IList)
            If bricks Is Nothing Then Return
            For index = bricks.Count - 1 To 0 Step -1
                ' A top-level brick is removed when it or any descendant carries the tag.
                If ContainsMarker(bricks(index), 0) Then bricks.RemoveAt(index)
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Recursion stops below depth 8. Each node is searched under three possible child collection
    ''' names.
    ''' </summary>
    Private Shared Function ContainsMarker(node As Object, depth As Integer) As Boolean
        If node Is Nothing OrElse depth > 8 Then Return False
        Dim visual = TryCast(node, DevExpress.XtraPrinting.VisualBrick)
        If visual IsNot Nothing AndAlso Object.Equals(visual.Tag, MarginalHeaderTag) Then Return True
        For Each container In {"InnerBrickList", "InnerBricks", "Bricks"}
            Dim children = TryCast(Member(node, container), System.Collections.IEnumerable)
            If children IsNot Nothing Then
                For Each child In children
                    If ContainsMarker(child, depth + 1) Then Return True
                Next
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Reads an instance property of any visibility by name. A missing, indexed or throwing
    ''' property gives Nothing, which callers treat as absent.
    ''' </summary>
    Private Shared Function Member(target As Object, name As String) As Object
        Dim descriptor = target.GetType().GetProperty(name, Reflection.BindingFlags.Public Or
            Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        If descriptor Is Nothing OrElse descriptor.GetIndexParameters().Length > 0 Then Return Nothing
        Try
            Return descriptor.GetValue(target, Nothing)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The brand text of a report's footer. Prefers the explicitly
    ''' declared brand; otherwise derives it from the system type's brand
    ''' entry, falling back to a fixed company name.
    ''' </summary>
    Friend Shared Function FooterBrand(explicitText As String) As String
        ' For a system-type entry such as "A - B", the name after the last " - " is used, giving
        ' "B". An entry without that separator is used whole, and a blank entry falls through to
        ' the fixed name.
        If Not String.IsNullOrWhiteSpace(explicitText) Then Return explicitText.Trim()
        Dim brand = Convert.ToString(SystemTypeText2)
        If Not String.IsNullOrWhiteSpace(brand) Then
            Dim cut = brand.LastIndexOf(" - ", StringComparison.Ordinal)
            Dim name = If(cut >= 0, brand.Substring(cut + 3), brand).Trim()
            If name.Length > 0 Then Return name
        End If
        Return "مؤسسة الأفق للبرمجيات"
    End Function

    ''' <summary>
    ''' The width is split 40/30 after flooring, with the page field taking the rest: printed text
    ''' at the right, brand in the centre, page numbers at the left, all under a thin rule. A width
    ''' of 535 gives 214, 160 and 161.
    ''' </summary>
    Private Shared Sub DrawMarginalFooter(g As BrickGraphics, link As PrintableComponentLink, state As FrameState)
        Dim rtl = link.RightToLeftLayout
        Dim width = g.ClientPageSize.Width
        Dim font = Face(8, False)
        Dim printedWidth As Single = CSng(Math.Floor(width * 0.4))
        Dim brandWidth As Single = CSng(Math.Floor(width * 0.3))
        Dim pageWidth = width - printedWidth - brandWidth
        Rule(g, rtl, 0, width, SoftRuleColor, 1)
        DrawText(g, rtl, state.PrintedText, New RectangleF(pageWidth + brandWidth, 4, printedWidth, 16), font, GreyText, Side.Right, True, Color.Transparent, DevExpress.XtraPrinting.BorderSide.None, Color.Black, 0)
        DrawText(g, rtl, state.BrandText, New RectangleF(pageWidth, 4, brandWidth, 16), font, GreyText, Side.Center, True, Color.Transparent, DevExpress.XtraPrinting.BorderSide.None, Color.Black, 0)
        ' The page-info brick fills {0} and {1} with the current and total page numbers when the
        ' pages are built.
        Dim pageBrick = g.DrawPageInfo(PageInfo.NumberOfTotal, "صفحة {0} من {1}", GreyText,
                                       New RectangleF(0, 4, pageWidth, 16), DevExpress.XtraPrinting.BorderSide.None)
        pageBrick.Font = CType(font, DevExpress.Drawing.DXFont)
        ' Alignment follows rtl so that the page number sits toward the page edge in both layouts.
        pageBrick.Alignment = If(rtl, BrickAlignment.Far, BrickAlignment.Near)
        pageBrick.BackColor = Color.Transparent
        pageBrick.StringFormat = New BrickStringFormat(MakeFormat(True, Side.Left))
    End Sub

    ''' <summary>
    ''' Under RTL, a rectangle is mirrored across the client width. With width 535, a rect at x=0
    ''' and 100 wide moves to x=435.
    ''' </summary>
    Private Shared Function Place(g As BrickGraphics, rtl As Boolean, rect As RectangleF) As RectangleF
        If Not rtl Then Return rect
        Return New RectangleF(g.ClientPageSize.Width - rect.X - rect.Width, rect.Y, rect.Width, rect.Height)
    End Function

    ''' <summary>
    ''' A thin filled rectangle whose fill and border share the colour, used as a horizontal rule.
    ''' </summary>
    Private Shared Function Rule(g As BrickGraphics, rtl As Boolean, y As Single, width As Single, color As Color, thickness As Single) As DevExpress.XtraPrinting.VisualBrick
        Return g.DrawRect(Place(g, rtl, New RectangleF(0, y, width, thickness)), DevExpress.XtraPrinting.BorderSide.None, color, color)
    End Function

    Private Enum Side
        Left
        Center
        Right
    End Enum

    ''' <summary>
    ''' With DirectionRightToLeft, Near means the right edge, so Right maps to Near and Left to Far.
    ''' Latin text maps directly. Text is always centred vertically.
    ''' </summary>
    Private Shared Function MakeFormat(arabic As Boolean, align As Side) As StringFormat
        Dim format As New StringFormat() With {.LineAlignment = StringAlignment.Center}
        If arabic Then
            format.FormatFlags = StringFormatFlags.DirectionRightToLeft
            format.Alignment = If(align = Side.Right, StringAlignment.Near, If(align = Side.Left, StringAlignment.Far, StringAlignment.Center))
        Else
            format.Alignment = If(align = Side.Right, StringAlignment.Far, If(align = Side.Left, StringAlignment.Near, StringAlignment.Center))
        End If
        Return format
    End Function

    Private Shared Function DrawText(g As BrickGraphics, rtl As Boolean, text As String, rect As RectangleF, font As Font, color As Color,
                                     align As Side, arabic As Boolean, back As Color, sides As DevExpress.XtraPrinting.BorderSide,
                                     borderColor As Color, borderWidth As Single) As DevExpress.XtraPrinting.TextBrick
        ' All text drawing goes through here, so every brick is positioned by Place.
        Dim brick = g.DrawString(text, color, Place(g, rtl, rect), sides)
        brick.Font = CType(font, DevExpress.Drawing.DXFont)
        brick.ForeColor = color
        brick.BackColor = back
        brick.BorderColor = borderColor
        brick.BorderWidth = borderWidth
        brick.StringFormat = New BrickStringFormat(MakeFormat(arabic, align))
        ' Padding is added only to bordered cells, keeping the text off the borders.
        If sides <> DevExpress.XtraPrinting.BorderSide.None Then brick.Padding = New PaddingInfo(4, 4, 2, 2, 96)
        Return brick
    End Function

    Private Shared Function Measure(g As BrickGraphics, text As String, font As Font, width As Single, arabic As Boolean) As Single
        ' The wrap width is clamped to at least 10 and the height is rounded up, so the callers'
        ' row heights never come out short by a fraction.
        Return CSng(Math.Ceiling(g.MeasureString(text, font, CInt(Math.Max(10.0F, width)), MakeFormat(arabic, Side.Right)).Height))
    End Function

    Private Shared Function Face(size As Single, bold As Boolean) As Font
        ' A new Font is built on each call, at the given point size.
        Return New Font("Segoe UI", size, If(bold, FontStyle.Bold, FontStyle.Regular), GraphicsUnit.Point)
    End Function

    ' Inside the RTL sheet each date (with an optional time) gets an LTR mark
    ' before and after, so the bidi algorithm reads it as one embedded run.
    Private Shared Function DirectionalDates(text As String) As String
        If String.IsNullOrEmpty(text) Then Return ""
        Dim mark = ChrW(&H200E).ToString()
        ' "x 5/6/7 9:30" becomes "x " followed by a mark, then "5/6/7 9:30", then a mark.
        Return Regex.Replace(text, "\d{1,4}[-/.]\d{1,2}[-/.]\d{1,4}(?: \d{1,2}:\d{2})?", Function(m) mark & m.Value & mark)
    End Function

    Private Shared Function Clean(text As String) As String
        ' Null or empty input gives "". Callers test Length on the result to skip text that was
        ' only tatweels or blanks.
        If String.IsNullOrEmpty(text) Then Return ""
        Return text.Replace(TatweelChar, "").Trim()
    End Function
End Class
