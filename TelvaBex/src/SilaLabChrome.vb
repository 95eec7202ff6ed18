''' <summary>
''' Shared helpers that give the lab forms one consistent look by setting names, docking, sizes,
''' fonts, alignment and icons on WinForms and DevExpress controls. Forms call them in a fixed
''' pattern. ApplyFormIdentity styles the form, header, description and status labels dock around a
''' Fill body, and button rails dock at an edge. Inside the body, ConfigurePairGrid must run before
''' PlacePair, because PlacePair takes its span from the grid's ColumnCount. PairGroupHeight sizes
''' the enclosing group from the same PairRowHeight the grid uses, and AddColumn fills views that
''' ConfigureGrid stops from auto-generating columns.
''' </summary>
Friend NotInheritable Class SilaLabChrome
    ''' <summary>
    ''' Rails get Padding(4) on every side, so 49 leaves 41 pixels of inner height, exactly
    ''' CommandHeight, and buttons with no vertical margin fill it.
    ''' </summary>
    Friend Const RailHeight As Integer = 49
    Friend Const CommandHeight As Integer = 41
    ''' <summary>
    ''' Absolute width of every label column in a pair grid, whatever the number of pairs.
    ''' </summary>
    Friend Const PairLabelWidth As Integer = 110
    ''' <summary>
    ''' Shared by header label height, each fixed pair-grid row and PairGroupHeight, so changing it
    ''' resizes all three together.
    ''' </summary>
    Friend Const PairRowHeight As Integer = 34

    ''' <summary>
    ''' With this private constructor and NotInheritable, the class can never be instantiated, so
    ''' every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Icons are stored as SVG markup in string resources, encoded to UTF-8 bytes and parsed from a
    ''' memory stream. An empty or missing entry throws with the key in the message instead of
    ''' leaving a blank image. Callers configure some properties before calling this, so on failure
    ''' the control stays partly set up.
    ''' </summary>
    Friend Shared Function LoadSvg(ByVal resources As System.ComponentModel.ComponentResourceManager, ByVal key As String) As DevExpress.Utils.Svg.SvgImage
        Dim xml As String = resources.GetString(key)
        If String.IsNullOrEmpty(xml) Then Throw New System.InvalidOperationException("Lab icon is missing from the form resx: " & key)
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(xml)))
    End Function

    Friend Shared Sub ApplyFormIdentity(ByVal form As DevExpress.XtraEditors.XtraForm, ByVal name As String, ByVal title As String, ByVal clientSize As System.Drawing.Size, ByVal minimumSize As System.Drawing.Size)
        form.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        ' With Font scaling, the layout is scaled by the runtime font's measured size relative to
        ' these 7x15 design dimensions.
        form.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        form.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        form.ClientSize = clientSize
        form.MinimumSize = minimumSize
        form.IconOptions.Image = My.Resources.Resources.OS_png
        form.Name = name
        ' RightToLeft together with RightToLeftLayout mirrors the whole form, so docked children
        ' and the caption bar lay out from the right.
        form.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        form.RightToLeftLayout = True
        form.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        form.Text = title
    End Sub

    ''' <summary>
    ''' A header docks to the top at PairRowHeight (34 px) in bold 11 pt. AutoSizeMode None is what
    ''' makes the fixed Height stick, and long text wraps, then ends in an ellipsis.
    ''' </summary>
    Friend Shared Sub ConfigureHeader(ByVal label As DevExpress.XtraEditors.LabelControl, ByVal name As String, ByVal text As String)
        label.Name = name
        label.Dock = System.Windows.Forms.DockStyle.Top
        label.Height = PairRowHeight
        label.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        label.Appearance.Options.UseFont = True
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        label.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        label.Appearance.Options.UseTextOptions = True
        label.Text = text
    End Sub

    ''' <summary>
    ''' Same top-docked pattern as the header but 26 px tall with a small bottom gap. Called after
    ''' the header, it stacks beneath it in docking order.
    ''' </summary>
    Friend Shared Sub ConfigureDescription(ByVal label As DevExpress.XtraEditors.LabelControl, ByVal name As String, ByVal text As String)
        label.Name = name
        label.Dock = System.Windows.Forms.DockStyle.Top
        label.Height = 26
        label.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        label.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        label.Appearance.Options.UseTextOptions = True
        label.Text = text
    End Sub

    ''' <summary>
    ''' Status line at the bottom: NoWrap keeps it to one 32 px line and trims overflow with an
    ''' ellipsis.
    ''' </summary>
    Friend Shared Sub ConfigureStatus(ByVal label As DevExpress.XtraEditors.LabelControl, ByVal name As String, ByVal text As String)
        label.Name = name
        label.Dock = System.Windows.Forms.DockStyle.Bottom
        label.Height = 32
        label.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        label.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        label.Appearance.Options.UseTextOptions = True
        label.Text = text
    End Sub

    ''' <summary>
    ''' Fill takes whatever space is left after the Top and Bottom docked labels and rails. WinForms
    ''' resolves docking by z-order, so the body must dock after those siblings or it will be
    ''' overlapped.
    ''' </summary>
    Friend Shared Sub ConfigureBody(ByVal body As System.Windows.Forms.Control, ByVal name As String)
        body.Name = name
        body.Dock = System.Windows.Forms.DockStyle.Fill
        body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
    End Sub

    ''' <summary>
    ''' FlowDirection RightToLeft with the panel's own RightToLeft set to No: the first control
    ''' added sits at the right edge and later ones extend leftwards. WrapContents False keeps every
    ''' button on the single RailHeight row.
    ''' </summary>
    Friend Shared Sub ConfigureRail(ByVal rail As System.Windows.Forms.FlowLayoutPanel, ByVal name As String, Optional ByVal dock As System.Windows.Forms.DockStyle = System.Windows.Forms.DockStyle.Bottom)
        rail.Name = name
        rail.Dock = dock
        rail.Height = RailHeight
        rail.Padding = New System.Windows.Forms.Padding(4)
        rail.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        rail.RightToLeft = System.Windows.Forms.RightToLeft.No
        rail.WrapContents = False
    End Sub

    ''' <summary>
    ''' Builds a one-row table: an AutoSize column per leading control, one 100% spacer, then an
    ''' AutoSize column per trailing control. For 2 leading and 1 trailing, ColumnCount is 4,
    ''' leading go in columns 0 and 1, column 2 stays empty, and the trailing control sits in column
    ''' 3.
    ''' </summary>
    Friend Shared Sub ConfigureRailTable(ByVal rail As System.Windows.Forms.TableLayoutPanel, ByVal name As String, ByVal leading() As System.Windows.Forms.Control, Optional ByVal trailing() As System.Windows.Forms.Control = Nothing, Optional ByVal dock As System.Windows.Forms.DockStyle = System.Windows.Forms.DockStyle.Bottom)
        ' A zero-length array (upper bound -1) lets the count arithmetic and the trailing loop run
        ' unchanged when no trailing controls are given.
        If trailing Is Nothing Then trailing = New System.Windows.Forms.Control(-1) {}
        rail.Name = name
        rail.Dock = dock
        rail.Height = RailHeight
        rail.Padding = New System.Windows.Forms.Padding(4)
        rail.ColumnCount = leading.Length + 1 + trailing.Length
        rail.RowCount = 1
        ' Clearing first drops styles left from earlier calls, which would otherwise no longer
        ' line up with the new column count.
        rail.ColumnStyles.Clear()
        rail.RowStyles.Clear()
        ' Only the count matters here; one AutoSize style is added per leading control.
        For Each control As System.Windows.Forms.Control In leading
            rail.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Next
        ' The spacer absorbs all spare width, pushing the trailing group to the opposite edge from
        ' the leading group.
        rail.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        For Each control As System.Windows.Forms.Control In trailing
            rail.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Next
        rail.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        For index As Integer = 0 To leading.Length - 1
            rail.Controls.Add(leading(index), index, 0)
        Next
        For index As Integer = 0 To trailing.Length - 1
            ' Trailing indices skip column leading.Length, which is the empty spacer.
            rail.Controls.Add(trailing(index), leading.Length + 1 + index, 0)
        Next
    End Sub

    ''' <summary>
    ''' caption must not be Nothing, since its Length is read. Pass an empty caption for an
    ''' icon-only button, which then centers its icon and uses hint as its accessible name so screen
    ''' readers still announce it.
    ''' </summary>
    Friend Shared Sub ConfigureCommand(ByVal button As DevExpress.XtraEditors.SimpleButton, ByVal name As String, ByVal caption As String, ByVal hint As String, ByVal iconKey As String, ByVal resources As System.ComponentModel.ComponentResourceManager, ByVal width As Integer)
        button.Name = name
        button.AccessibleName = If(caption.Length > 0, caption, hint)
        button.Text = caption
        button.ToolTip = hint
        ' Height is CommandHeight so the button exactly fills a rail's 41 px inner height.
        button.Size = New System.Drawing.Size(width, CommandHeight)
        ' Zero top and bottom margin keeps the button from overflowing the rail vertically.
        button.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        button.ImageOptions.Location = If(caption.Length > 0, DevExpress.XtraEditors.ImageLocation.MiddleLeft, DevExpress.XtraEditors.ImageLocation.MiddleCenter)
    End Sub

    ''' <summary>
    ''' Groups get no outer margin and a thin inner padding so nested pair grids sit close to the
    ''' border.
    ''' </summary>
    Friend Shared Sub ConfigureGroup(ByVal group As DevExpress.XtraEditors.GroupControl, ByVal name As String, ByVal caption As String)
        group.Name = name
        group.Text = caption
        group.Margin = System.Windows.Forms.Padding.Empty
        group.Padding = New System.Windows.Forms.Padding(2)
        group.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    ''' <summary>
    ''' Tab icons go through LoadSvg like buttons, so a wrong key throws after Name and Text are
    ''' already set.
    ''' </summary>
    Friend Shared Sub ConfigurePage(ByVal page As DevExpress.XtraTab.XtraTabPage, ByVal name As String, ByVal caption As String, ByVal iconKey As String, ByVal resources As System.ComponentModel.ComponentResourceManager)
        page.Name = name
        page.Text = caption
        page.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        page.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
    End Sub

    ''' <summary>
    ''' Labels used in the label column of a pair grid fill their cell with a 4 px margin and stay
    ''' vertically centered beside their editor.
    ''' </summary>
    Friend Shared Sub ConfigureLabel(ByVal label As DevExpress.XtraEditors.LabelControl, ByVal name As String, ByVal text As String)
        label.Name = name
        label.Text = text
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.Margin = New System.Windows.Forms.Padding(4)
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.Options.UseTextOptions = True
    End Sub

    ''' <summary>
    ''' Only TextEdit-based editors, which include the combo, lookup and date editors below, get the
    ''' extra settings. AutoHeight False lets a docked editor take the full row height. An empty
    ''' prompt leaves NullValuePrompt untouched, while an explicit Nothing would fail on Length.
    ''' </summary>
    Friend Shared Sub ConfigureEditor(ByVal editor As DevExpress.XtraEditors.BaseEdit, ByVal name As String, Optional ByVal prompt As String = "")
        editor.Name = name
        editor.Dock = System.Windows.Forms.DockStyle.Fill
        editor.Margin = New System.Windows.Forms.Padding(4)
        Dim textEditor As DevExpress.XtraEditors.TextEdit = TryCast(editor, DevExpress.XtraEditors.TextEdit)
        If textEditor IsNot Nothing Then
            textEditor.Properties.AutoHeight = False
            textEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            textEditor.Properties.Appearance.Options.UseTextOptions = True
            If prompt.Length > 0 Then textEditor.Properties.NullValuePrompt = prompt
        End If
    End Sub

    ''' <summary>
    ''' Replaces any buttons with a single drop-down arrow. HideTextEditor means the value can only
    ''' be picked from the list, not typed.
    ''' </summary>
    Friend Shared Sub ConfigureCombo(ByVal editor As DevExpress.XtraEditors.ComboBoxEdit, ByVal name As String, Optional ByVal prompt As String = "")
        ConfigureEditor(editor, name, prompt)
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        editor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
    End Sub

    ''' <summary>
    ''' display and value name the data-source fields shown and stored. NullText shows hint while
    ''' nothing is selected, and no prompt is passed, so NullValuePrompt stays untouched.
    ''' </summary>
    Friend Shared Sub ConfigureLookup(ByVal editor As DevExpress.XtraEditors.LookUpEdit, ByVal name As String, ByVal hint As String, ByVal display As String, ByVal value As String)
        ConfigureEditor(editor, name)
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        editor.Properties.NullText = hint
        editor.Properties.DisplayMember = display
        editor.Properties.ValueMember = value
        editor.Properties.ShowHeader = False
        editor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
    End Sub

    ''' <summary>
    ''' The editor starts empty and may be cleared back to null. Mask, display and edit formats all
    ''' use yyyy-MM-dd, so a typed, shown and edited date always read the same.
    ''' </summary>
    Friend Shared Sub ConfigureDate(ByVal editor As DevExpress.XtraEditors.DateEdit, ByVal name As String, ByVal prompt As String)
        ConfigureEditor(editor, name, prompt)
        editor.EditValue = Nothing
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        editor.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        editor.Properties.Mask.EditMask = "yyyy-MM-dd"
        editor.Properties.Mask.UseMaskAsDisplayFormat = True
        editor.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        editor.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        editor.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        editor.Properties.EditFormat.FormatString = "yyyy-MM-dd"
    End Sub

    ''' <summary>
    ''' Read-only text with vertical scrolling only; wrapping removes the need for a horizontal bar.
    ''' </summary>
    Friend Shared Sub ConfigureReadOnlyMemo(ByVal memo As DevExpress.XtraEditors.MemoEdit, ByVal name As String, Optional ByVal fontSize As Single = 9.5!)
        memo.Name = name
        memo.Dock = System.Windows.Forms.DockStyle.Fill
        memo.Properties.ReadOnly = True
        memo.Properties.WordWrap = True
        memo.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        memo.Properties.Appearance.Font = New System.Drawing.Font("Segoe UI", fontSize)
        memo.Properties.Appearance.Options.UseFont = True
    End Sub

    ''' <summary>
    ''' The view is wired both ways (grid MainView and ViewCollection, view GridControl). viewName
    ''' defaults only when Nothing: name "gridOrders" gives "gridOrdersView", while an empty string
    ''' is kept as is. AutoPopulateColumns False means only columns added with AddColumn appear.
    ''' </summary>
    Friend Shared Sub ConfigureGrid(ByVal grid As DevExpress.XtraGrid.GridControl, ByVal view As DevExpress.XtraGrid.Views.Grid.GridView, ByVal name As String, Optional ByVal viewName As String = Nothing, Optional ByVal columnAutoWidth As Boolean = True)
        grid.Name = name
        grid.Dock = System.Windows.Forms.DockStyle.Fill
        grid.MainView = view
        grid.ViewCollection.Add(view)
        view.GridControl = grid
        view.Name = If(viewName, name & "View")
        view.OptionsBehavior.Editable = False
        view.OptionsBehavior.AutoPopulateColumns = False
        view.OptionsView.ShowGroupPanel = False
        view.OptionsView.ShowIndicator = False
        view.OptionsView.ColumnAutoWidth = columnAutoWidth
        view.OptionsCustomization.AllowGroup = False
        view.OptionsSelection.EnableAppearanceFocusedCell = False
        view.OptionsSelection.EnableAppearanceHideSelection = False
        view.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
        view.RowHeight = 28
        ' Header and data rows are both centered so captions line up over their values.
        For Each appearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {view.Appearance.HeaderPanel, view.Appearance.Row}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
    End Sub

    ''' <summary>
    ''' columns is handed straight to FindFilterColumns, so it must name fields in the form that
    ''' property expects. The find panel stays open and matches on substring containment.
    ''' </summary>
    Friend Shared Sub ConfigureFind(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView, ByVal prompt As String, ByVal columns As String)
        view.OptionsFind.AlwaysVisible = True
        view.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
        view.OptionsFind.FindNullPrompt = prompt
        view.OptionsFind.ShowClearButton = True
        view.OptionsFind.ShowFindButton = False
        view.OptionsFind.ShowSearchNavButtons = True
        view.OptionsFind.FindFilterColumns = columns
    End Sub

    ''' <summary>
    ''' Column names are "Col" plus the field name, so one view must not receive the same field
    ''' twice. With no minWidth, MinWidth is the smaller of width and 70: width 120 gives 70, width
    ''' 50 gives 50. The column joins the view before SilaGridAlignment.CenterColumn runs, and
    ''' visibility is applied last, so a hidden column still stays in view.Columns.
    ''' </summary>
    Friend Shared Function AddColumn(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView, ByVal fieldName As String, ByVal caption As String, ByVal width As Integer, Optional ByVal minWidth As Integer = -1, Optional ByVal visible As Boolean = True) As DevExpress.XtraGrid.Columns.GridColumn
        Dim column As New DevExpress.XtraGrid.Columns.GridColumn() With {.Name = "Col" & fieldName, .FieldName = fieldName, .Caption = caption, .Width = width, .MinWidth = If(minWidth < 0, System.Math.Min(width, 70), minWidth)}
        For Each appearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {column.AppearanceHeader, column.AppearanceCell}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
        view.Columns.Add(column)
        SilaGridAlignment.CenterColumn(column)
        column.Visible = visible
        Return column
    End Function

    ''' <summary>
    ''' A missing or disposed label makes this return without changes, so updates arriving after the
    ''' form has closed do nothing. Normal and any other unlisted kind pass Color.Empty as the tone.
    ''' </summary>
    Friend Shared Sub SetGuidance(ByVal label As DevExpress.XtraEditors.LabelControl, ByVal text As String, Optional ByVal kind As LabGuidanceKind = LabGuidanceKind.Normal)
        If label Is Nothing OrElse label.IsDisposed Then Return
        label.Text = text
        Dim tone As System.Drawing.Color
        Select Case kind
            Case LabGuidanceKind.Success : tone = VelratoWorkspaceThemeHelper.SuccessColor
            Case LabGuidanceKind.Warning : tone = VelratoWorkspaceThemeHelper.WarningColor
            Case LabGuidanceKind.Danger : tone = VelratoWorkspaceThemeHelper.DangerColor
            Case Else : tone = System.Drawing.Color.Empty
        End Select
        VelratoWorkspaceThemeHelper.ApplySemanticForeground(label, tone)
    End Sub

    ''' <summary>
    ''' Intended for a RowStyle handler. Focused and selected rows are skipped so their highlight
    ''' still shows, and an empty tint keeps the default look. HighPriority lets this back color
    ''' take precedence over the view's other row appearances.
    ''' </summary>
    Friend Shared Sub ApplyStateRowStyle(ByVal view As DevExpress.XtraGrid.Views.Grid.GridView, ByVal e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs, ByVal stateTint As System.Drawing.Color)
        If view Is Nothing OrElse e Is Nothing Then Return
        If e.RowHandle = view.FocusedRowHandle OrElse view.IsRowSelected(e.RowHandle) Then Return
        If stateTint.IsEmpty Then Return
        e.Appearance.BackColor = stateTint
        e.Appearance.Options.UseBackColor = True
        e.HighPriority = True
    End Sub

    ''' <summary>
    ''' Cells whose text LabResultTemplates.ContainsArabic accepts are aligned Far; all other text
    ''' stays centered.
    ''' </summary>
    Friend Shared Sub ApplyMixedTextCell(ByVal appearance As DevExpress.Utils.AppearanceObject, ByVal text As String)
        appearance.Options.UseTextOptions = True
        If LabResultTemplates.ContainsArabic(text) Then
            appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
            Return
        End If
        appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
    End Sub

    ''' <summary>
    ''' Editor counterpart of ApplyMixedTextCell; editors that are not TextEdit-based are left
    ''' unchanged.
    ''' </summary>
    Friend Shared Sub ApplyMixedTextEditor(ByVal editor As DevExpress.XtraEditors.BaseEdit, ByVal text As String)
        Dim textEditor As DevExpress.XtraEditors.TextEdit = TryCast(editor, DevExpress.XtraEditors.TextEdit)
        If textEditor Is Nothing Then Return
        textEditor.Properties.Appearance.Options.UseTextOptions = True
        textEditor.Properties.Appearance.TextOptions.HAlignment = If(LabResultTemplates.ContainsArabic(text), DevExpress.Utils.HorzAlignment.Far, DevExpress.Utils.HorzAlignment.Center)
    End Sub

    ''' <summary>
    ''' Adds a fixed 38 px to one PairRowHeight per row: 3 rows gives 38 + 3 * 34 = 140.
    ''' </summary>
    Friend Shared Function PairGroupHeight(ByVal rows As Integer) As Integer
        Return 38 + rows * PairRowHeight
    End Function

    ''' <summary>
    ''' Columns alternate a 110 px label and an editor sharing 100 / pairs percent: 2 pairs give
    ''' 110, 50%, 110, 50%. A final 100% row after the fixed 34 px rows soaks up leftover height, so
    ''' rows = 3 gives RowCount 4.
    ''' </summary>
    Friend Shared Sub ConfigurePairGrid(ByVal grid As System.Windows.Forms.TableLayoutPanel, ByVal name As String, ByVal pairs As Integer, ByVal rows As Integer)
        grid.Name = name
        grid.Dock = System.Windows.Forms.DockStyle.Fill
        grid.Padding = New System.Windows.Forms.Padding(4, 2, 4, 2)
        grid.Margin = System.Windows.Forms.Padding.Empty
        grid.ColumnCount = pairs * 2
        grid.ColumnStyles.Clear()
        For pair As Integer = 1 To pairs
            grid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, PairLabelWidth))
            grid.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0! / pairs))
        Next
        grid.RowCount = rows + 1
        grid.RowStyles.Clear()
        For row As Integer = 1 To rows
            grid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, PairRowHeight))
        Next
        grid.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    End Sub

    ''' <summary>
    ''' pair and row are zero-based. The label goes in column pair * 2 and the editor beside it, and
    ''' row must stay below the rows count, since the last row is the filler. With spanAll on a
    ''' 4-column grid, pair 0 puts the editor in column 1 spanning 3 columns to the end.
    ''' </summary>
    Friend Shared Sub PlacePair(ByVal grid As System.Windows.Forms.TableLayoutPanel, ByVal label As DevExpress.XtraEditors.LabelControl, ByVal labelName As String, ByVal caption As String, ByVal editor As System.Windows.Forms.Control, ByVal pair As Integer, ByVal row As Integer, Optional ByVal spanAll As Boolean = False)
        ConfigureLabel(label, labelName, caption)
        grid.Controls.Add(label, pair * 2, row)
        grid.Controls.Add(editor, pair * 2 + 1, row)
        If spanAll Then grid.SetColumnSpan(editor, grid.ColumnCount - (pair * 2 + 1))
    End Sub

    ''' <summary>
    ''' Centered both ways with only a small horizontal margin, for captions placed above columns of
    ''' editors.
    ''' </summary>
    Friend Shared Sub ConfigureTopCaption(ByVal label As DevExpress.XtraEditors.LabelControl, ByVal name As String, ByVal text As String)
        label.Name = name
        label.Text = text
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        label.Appearance.Options.UseTextOptions = True
    End Sub
End Class
