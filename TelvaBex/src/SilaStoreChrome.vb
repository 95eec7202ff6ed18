Imports System.ComponentModel
Imports System.IO
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTab
Imports System.Windows.Forms

' Shared shell vocabulary for Sila's business windows.
' Forms share one bottom command rail and common layout helpers for headers,
' groups, field tables, and grids.
Friend NotInheritable Class SilaStoreChrome

    ' 49px matches the master bottom rail, and 41px matches common command strips.
    Friend Const RailHeight As Integer = 49
    Friend Const CommandHeight As Integer = 41
    Friend Const RowHeight As Integer = 34

    ''' <summary>
    ''' There is no instance, so every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ' Loads an SVG icon stored as text in the form's resources.
    Friend Shared Function LoadSvg(resources As ComponentResourceManager, key As String) As SvgImage

        Dim xml As String = resources.GetString(key)
        ' GetString returns Nothing for a missing key. Both missing and empty text throw here, so
        ' an absent icon shows up as soon as the form is built.
        If String.IsNullOrEmpty(xml) Then
            Throw New InvalidOperationException("Store icon is missing from the form resx: " & key)
        End If
        Return SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(xml)))
    End Function

    ' Forms are right-to-left operator tools. They center on their parent without
    ' exposing a minimize button.
    Friend Shared Sub ApplyFormIdentity(form As XtraForm, name As String, title As String, clientSize As Size, minimumSize As Size)

        form.Font = New Font("Segoe UI", 9.0!)
        ' These dimensions go with the Segoe UI 9 font set above. Font scaling then resizes the
        ' layout when the system font differs.
        form.AutoScaleDimensions = New SizeF(7.0!, 15.0!)
        form.AutoScaleMode = AutoScaleMode.Font
        form.ClientSize = clientSize
        form.MinimumSize = minimumSize
        form.IconOptions.Image = My.Resources.OS_png
        form.Name = name
        ' The form sees key presses before the focused control does.
        form.KeyPreview = True
        form.MinimizeBox = False
        form.RightToLeft = RightToLeft.Yes
        ' RightToLeftLayout mirrors the form only together with RightToLeft = Yes, so both must
        ' stay set.
        form.RightToLeftLayout = True
        form.StartPosition = FormStartPosition.CenterParent
        form.Text = title
    End Sub

    ' Page/window header. Keep it one line and informative, not marketing copy.
    Friend Shared Sub ConfigureHeader(label As LabelControl, name As String, text As String)
        label.Name = name
        label.Dock = DockStyle.Top
        label.AutoSizeMode = LabelAutoSizeMode.Vertical
        label.Height = RowHeight
        label.Padding = New Padding(10, 0, 10, 0)
        label.Appearance.Font = New Font("Segoe UI", 11.0!, FontStyle.Bold)
        label.Appearance.Options.UseFont = True
        label.Appearance.TextOptions.VAlignment = VertAlignment.Center
        label.Appearance.TextOptions.Trimming = Trimming.EllipsisCharacter
        label.Appearance.TextOptions.WordWrap = WordWrap.Wrap
        label.Appearance.Options.UseTextOptions = True
        label.Text = text
    End Sub

    ' Optional one-line help directly below the header.
    Friend Shared Sub ConfigureDescription(label As LabelControl, name As String, text As String)
        label.Name = name
        label.Dock = DockStyle.Top
        label.AutoSizeMode = LabelAutoSizeMode.Vertical
        label.Height = 26
        label.Padding = New Padding(10, 0, 10, 0)
        label.Appearance.TextOptions.VAlignment = VertAlignment.Center
        label.Appearance.TextOptions.Trimming = Trimming.EllipsisCharacter
        label.Appearance.TextOptions.WordWrap = WordWrap.Wrap
        label.Appearance.Options.UseTextOptions = True
        label.Text = text
    End Sub

    ' Used for result counts, selection summaries, and short transient notes.
    Friend Shared Sub ConfigureStatus(label As LabelControl, name As String, Optional text As String = "")
        label.Name = name
        label.Dock = DockStyle.Bottom
        label.AutoSizeMode = LabelAutoSizeMode.Vertical
        label.Height = 32
        label.Padding = New Padding(10, 3, 10, 3)
        label.Appearance.TextOptions.VAlignment = VertAlignment.Center
        ' Status text stays on one line and is cut with an ellipsis instead of growing the label.
        label.Appearance.TextOptions.WordWrap = WordWrap.NoWrap
        label.Appearance.TextOptions.Trimming = Trimming.EllipsisCharacter
        label.Appearance.Options.UseTextOptions = True
        label.Text = text
    End Sub

    ' Body is the scroll/tab/content region. Spacing stays deterministic so all
    ' pages align across windows.
    Friend Shared Sub ConfigureBody(body As Control, name As String)
        body.Name = name
        body.Dock = DockStyle.Fill
        body.Padding = New Padding(6, 2, 6, 2)
    End Sub

    ' Bottom rail: leading commands, a stretching spacer column, then trailing commands.
    Friend Shared Sub ConfigureRail(
        rail As TableLayoutPanel,
        name As String,
        leading() As Control,
        Optional trailing() As Control = Nothing
    )
        ' A missing trailing list becomes an empty array so its Length can be read. The leading
        ' list has no such fallback and must not be Nothing.
        If trailing Is Nothing Then trailing = New Control() {}
        rail.Name = name
        rail.Dock = DockStyle.Bottom
        rail.Height = RailHeight
        rail.Padding = New Padding(4)
        ' The column count is the leading commands, one spacer column, then the trailing commands.
        ' For example, 2 leading and 1 trailing give 4 columns, with the spacer at index 2.
        rail.ColumnCount = leading.Length + 1 + trailing.Length
        rail.RowCount = 1
        ' Styles are cleared before they are added, so that calling this again on the same rail
        ' does not leave extra styles beyond ColumnCount.
        rail.ColumnStyles.Clear()
        rail.RowStyles.Clear()

        For i As Integer = 1 To leading.Length
            rail.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Next
        ' This single Percent column takes all leftover width, so the trailing commands are pushed
        ' to the opposite edge.
        rail.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0!))
        For i As Integer = 1 To trailing.Length
            rail.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Next

        rail.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))

        For i As Integer = 0 To leading.Length - 1
            rail.Controls.Add(leading(i), i, 0)
        Next

        For i As Integer = 0 To trailing.Length - 1
            ' Trailing commands start after the spacer column. With 2 leading commands, the first
            ' trailing command goes to column 3.
            rail.Controls.Add(trailing(i), leading.Length + 1 + i, 0)
        Next
    End Sub

    ' Rail/toolstrip button with icon, caption, and tooltip.
    Friend Shared Sub ConfigureCommand(button As SimpleButton, name As String,
                                       caption As String, hint As String,
                                       iconKey As String, resources As ComponentResourceManager,
                                       width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New Size(width, CommandHeight)
        button.Margin = New Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light

        button.Appearance.Font = New Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True

        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New Size(20, 20)
        button.ImageOptions.Location = ImageLocation.MiddleCenter
    End Sub

    ' Details/Sources/Bank Accounts/Journal style pages share one icon treatment.
    Friend Shared Sub ConfigurePage(page As XtraTabPage, name As String,
                                    caption As String, iconKey As String,
                                    resources As ComponentResourceManager)
        page.Name = name
        page.Text = caption
        page.Padding = New Padding(4)
        page.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        page.ImageOptions.SvgImageSize = New Size(18, 18)
    End Sub

    Friend Shared Function GroupHeight(rows() As Integer) As Integer
        Dim total As Integer = 0
        For Each item As Integer In rows
            total += item
        Next
        ' GroupControl caption + margins + internal bottom padding.
        Return 38 + total
    End Function

    ' Group = persistent data section. Without row heights the group fills the
    ' body (Dock = Fill); with them it stays compact (Dock = Top with
    ' Height = GroupHeight(rows)).
    Friend Shared Sub ConfigureGroup(group As GroupControl, name As String,
                                     caption As String, Optional rows() As Integer = Nothing)
        group.Name = name
        group.Text = caption
        group.Padding = New Padding(2)
        group.Margin = New Padding(0, 0, 0, 4)
        group.AppearanceCaption.Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True

        If rows Is Nothing Then
            group.Dock = DockStyle.Fill
        Else
            group.Dock = DockStyle.Top
            group.Height = GroupHeight(rows)
        End If
    End Sub

    ' Good for label/value forms with short fields.
    ' The last row absorbs remaining space so field rows keep uniform height.
    Friend Shared Sub ConfigurePairs(table As TableLayoutPanel, name As String, pairs As Integer,
                                     labelWidth As Integer, rows() As Integer)
        table.Name = name
        table.Dock = DockStyle.Fill
        table.Padding = New Padding(8, 2, 8, 2)
        table.Margin = New Padding(0)
        ' Each pair is a label column and a value column. For example, pairs = 2 gives 4 columns:
        ' two label columns of labelWidth and two value columns at 50% each.
        table.ColumnCount = pairs * 2
        table.ColumnStyles.Clear()
        For pair As Integer = 1 To pairs
            table.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, labelWidth))
            table.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100.0! / pairs))
        Next
        ' One extra Percent row follows the fixed rows. For example, rows {34, 34} give RowCount
        ' 3: fields go in rows 0 and 1, and row 2 takes the rest.
        table.RowCount = rows.Length + 1
        table.RowStyles.Clear()
        For Each item As Integer In rows
            table.RowStyles.Add(New RowStyle(SizeType.Absolute, item))
        Next
        table.RowStyles.Add(New RowStyle(SizeType.Percent, 100.0!))
    End Sub

    Friend Shared Function NewLabel(name As String, caption As String) As LabelControl
        Dim label As New LabelControl() With {
            .Name = name,
            .Text = caption,
            .Dock = DockStyle.Fill,
            .Margin = New Padding(3, 4, 3, 4),
            .AutoSizeMode = LabelAutoSizeMode.Vertical
        }
        label.Appearance.TextOptions.HAlignment = HorzAlignment.Far
        label.Appearance.TextOptions.VAlignment = VertAlignment.Center
        label.Appearance.TextOptions.WordWrap = WordWrap.Wrap
        label.Appearance.Options.UseTextOptions = True
        Return label
    End Function

    ' Places a caption label followed by an editor in one cell-pair.
    Friend Shared Sub PlaceField(table As TableLayoutPanel, caption As String, editor As Control,
                                 pair As Integer, row As Integer,
                                 Optional spanPairs As Integer = 1)
        ' The label sits in column pair * 2 and the editor in pair * 2 + 1, so pair 1 uses columns
        ' 2 and 3. The label name comes from editor.Name, so set the editor's name before placing
        ' it.
        table.Controls.Add(NewLabel(editor.Name & "Label", caption), pair * 2, row)
        editor.Dock = DockStyle.Fill
        editor.Margin = New Padding(3, 4, 3, 4)
        Dim textEditor As TextEdit = TryCast(editor, TextEdit)
        ' MemoEdit derives from TextEdit and is excluded here, so only one-line editors lose
        ' AutoHeight and can stretch to the fixed row height.
        If textEditor IsNot Nothing AndAlso TypeOf editor IsNot MemoEdit Then
            textEditor.Properties.AutoHeight = False
        End If
        table.Controls.Add(editor, pair * 2 + 1, row)
        ' The editor already starts in the value column, so the span is one cell less than the
        ' full pairs. For example, spanPairs 2 at pair 0 covers columns 1 to 3.
        If spanPairs > 1 Then table.SetColumnSpan(editor, spanPairs * 2 - 1)
    End Sub

    ' Places a ToggleSwitch which is already captioned internally; spans both
    ' cells of the pair so the switch has room.
    Friend Shared Sub PlaceToggle(table As TableLayoutPanel, toggle As ToggleSwitch,
                                  name As String, caption As String, pair As Integer, row As Integer)
        toggle.Name = name
        ' The on and off text are the same, so the caption does not change when the switch flips.
        toggle.Properties.OnText = caption
        toggle.Properties.OffText = caption
        toggle.Properties.AutoWidth = False
        toggle.Dock = DockStyle.Fill
        toggle.Margin = New Padding(4, 4, 4, 4)
        table.Controls.Add(toggle, pair * 2, row)
        table.SetColumnSpan(toggle, 2)
    End Sub

    ' Places a CheckEdit; spans both cells of the pair by default.
    Friend Shared Sub PlaceCheck(table As TableLayoutPanel, check As CheckEdit,
                                 name As String, caption As String,
                                 pair As Integer, row As Integer,
                                 Optional spanPairs As Integer = 1)
        check.Name = name
        check.Properties.Caption = caption
        check.Dock = DockStyle.Fill
        check.Margin = New Padding(4, 4, 4, 4)
        table.Controls.Add(check, pair * 2, row)
        ' A check starts in the label column, so it spans both cells of every pair. For example,
        ' spanPairs 2 covers 4 columns.
        table.SetColumnSpan(check, spanPairs * 2)
    End Sub

    ' Small top-aligned note label for read-only text inside a group.
    Friend Shared Sub ConfigureNote(label As LabelControl, name As String, text As String)
        label.Name = name
        label.Text = text
        label.Dock = DockStyle.Fill
        label.Margin = New Padding(3, 2, 3, 2)
        label.Padding = New Padding(3, 2, 3, 2)
        label.AutoSizeMode = LabelAutoSizeMode.Vertical
        label.Appearance.TextOptions.WordWrap = WordWrap.NoWrap
        label.Appearance.TextOptions.VAlignment = VertAlignment.Top
        label.Appearance.Options.UseTextOptions = True
    End Sub

    ' Places a control that spans the full width of the pairs table.
    Friend Shared Sub PlaceWide(table As TableLayoutPanel,
                                control As Control, row As Integer)
        table.Controls.Add(control, 0, row)
        ' The span reads table.ColumnCount, so ConfigurePairs must run on this table first.
        table.SetColumnSpan(control, table.ColumnCount)
    End Sub

    ' Text input, LTR option, prompt, and optional read-only styling. Use only for
    ' short values.
    Friend Shared Sub ConfigureText(editor As TextEdit, name As String, Optional prompt As String = "", Optional latin As Boolean = False, Optional readOnlyValue As Boolean = False)
        editor.Name = name
        ' Without latin, RightToLeft is left as it is, so the editor keeps the form's
        ' right-to-left setting.
        If latin Then editor.RightToLeft = RightToLeft.No
        editor.Properties.ReadOnly = readOnlyValue
        ' Read-only editors are skipped by Tab, so keyboard focus moves only through fields that
        ' can change.
        If readOnlyValue Then editor.TabStop = False
        ' Center the value so one-line edits keep a consistent visual rhythm.
        editor.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Center
        editor.Properties.Appearance.TextOptions.VAlignment = VertAlignment.Center
        editor.Properties.Appearance.Options.UseTextOptions = True
        ' An empty prompt leaves any existing NullValuePrompt untouched.
        If prompt <> "" Then
            editor.Properties.NullValuePrompt = prompt
            editor.Properties.NullValuePromptShowForEmptyValue = True
        End If
    End Sub

    ' ConfigureValue is for a small label that displays one value, aligned to
    ' the near edge and vertically centered.
    Friend Shared Sub ConfigureValue(label As LabelControl, name As String)
        label.Name = name
        label.AutoSizeMode = LabelAutoSizeMode.Vertical
        label.Appearance.TextOptions.HAlignment = HorzAlignment.Near
        label.Appearance.TextOptions.VAlignment = VertAlignment.Center
        label.Appearance.TextOptions.WordWrap = WordWrap.NoWrap
        label.Appearance.Options.UseTextOptions = True
    End Sub

    ' Standard GridControl/GridView hookup. Read-only by default so forms remain
    ' safe to click search rows without accidental edits.
    Friend Shared Sub ConfigureGrid(grid As GridControl, view As GridView,
                                    name As String, viewName As String,
                                    Optional findPrompt As String = "")
        grid.Name = name
        grid.Dock = DockStyle.Fill
        grid.MainView = view
        grid.ViewCollection.Add(view)
        view.Name = viewName
        view.GridControl = grid
        ' Editable False and ReadOnly True together stop in-place edits. Clicking a row then only
        ' focuses it.
        view.OptionsBehavior.Editable = False
        view.OptionsBehavior.ReadOnly = True
        ' Columns are added deliberately by each form.
        view.OptionsBehavior.AutoPopulateColumns = False
        view.OptionsView.ShowGroupPanel = False
        view.OptionsView.ShowIndicator = False
        view.OptionsView.ColumnAutoWidth = True
        view.OptionsView.EnableAppearanceEvenRow = True
        view.OptionsCustomization.AllowGroup = False
        view.OptionsSelection.EnableAppearanceFocusedCell = False
        view.FocusRectStyle = DrawFocusRectStyle.CellFocus
        view.RowHeight = 28
        ' DevExpress applies TextOptions only when Options.UseTextOptions is True. Both the header
        ' and the row appearance need the flag.
        For Each appearance As AppearanceObject In {view.Appearance.HeaderPanel, view.Appearance.Row}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = HorzAlignment.Center
            appearance.TextOptions.VAlignment = VertAlignment.Center
        Next
        ' The find panel appears only when a prompt is given. Contains matches any part of a
        ' cell's text.
        If findPrompt <> "" Then
            view.OptionsFind.AlwaysVisible = True
            view.OptionsFind.Condition = DevExpress.Data.Filtering.FilterCondition.Contains
            view.OptionsFind.FindNullPrompt = findPrompt
            view.OptionsFind.ShowClearButton = True
            view.OptionsFind.ShowFindButton = False
        End If
    End Sub

    ' Adds a centered column to the view with the given field, caption, and width.
    Friend Shared Function AddColumn(view As GridView, column As GridColumn,
                                     name As String, fieldName As String, caption As String,
                                     width As Integer,
                                     Optional visible As Boolean = True) As GridColumn
        column.Name = name
        column.FieldName = fieldName
        column.Caption = caption
        column.Width = width
        ' The minimum never exceeds the set width. For example, width 50 gives MinWidth 50, and
        ' width 120 gives 70.
        column.MinWidth = Math.Min(width, 70)
        For Each appearance As AppearanceObject In {column.AppearanceHeader, column.AppearanceCell}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = HorzAlignment.Center
            appearance.TextOptions.VAlignment = VertAlignment.Center
        Next
        view.Columns.Add(column)
        SilaGridAlignment.CenterColumn(column)
        column.Visible = visible
        Return column
    End Function
End Class
