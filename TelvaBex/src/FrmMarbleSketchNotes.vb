' A DevExpress dialog that holds a sketch canvas for a marble piece of a given length and width,
' where the user draws shapes, dimensions, corners and text notes, with side editors for the
' selected shape. Configure must run first, because every handler and RefreshPanels do nothing
' until it sets _Configured. Canvas events (tool, content, selection, status, shape added) flow
' into the buttons, RefreshPanels and the status label, and editor change events flow back into
' the canvas setters. The shared _Syncing flag stops these two directions from echoing into each
' other. If the markup was written in a newer format, the dialog becomes a preview and hands the
' original JSON back untouched.
Option Explicit On
Option Infer On
Option Strict On

Imports System.IO
Imports System.Text
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors

''' <summary>
''' ملاحظات الرسم — شاشة الرخام: رسم وقياسات وملاحظات نصية على الرسم الهندسي.
''' </summary>
Public Class FrmMarbleSketchNotes

    ' تهيئة آمنة: الحسّاسات لا تسمع أثناء البناء، ولا نحفظ إلا بعد Configure.
    Private _Configured As Boolean
    ''' <summary>
    ''' Set by Configure from the parsed markup. When True it makes the canvas read-only, disables
    ''' saving and editing, freezes the status text and skips the discard prompt.
    ''' </summary>
    Private _NewerVersion As Boolean
    ''' <summary>
    ''' Holds the incoming JSON only when it is from a newer version, so ResultMarkup can return it
    ''' verbatim instead of re-serialising the canvas.
    ''' </summary>
    Private _RawNewer As String
    ''' <summary>
    ''' True while code is writing to controls. The change handlers return early on it so
    ''' programmatic updates are not pushed back into the canvas, and a nested RefreshPanels call is
    ''' skipped.
    ''' </summary>
    Private _Syncing As Boolean
    ''' <summary>
    ''' Maps each tool button to its canvas tool. It is read in both directions: button to tool in
    ''' ToolCheckedChanged, and tool to button check state in CanvasToolChanged.
    ''' </summary>
    Private _ToolButtons As Dictionary(Of CheckButton, SilaMarbleSketchTool)
    ''' <summary>عند True لا تظهر رسالة تأكيد تجاهل التعديلات عند الإغلاق.</summary>
    Public Property SkipDiscardConfirm As Boolean

    Public Sub New()
        InitializeComponent()
        ' Built after InitializeComponent because the buttons exist only from then on. Until it is
        ' set, ToolCheckedChanged and CanvasToolChanged return immediately.
        _ToolButtons = New Dictionary(Of CheckButton, SilaMarbleSketchTool) From {
            {BtnToolSelect, SilaMarbleSketchTool.SelectShape},
            {BtnToolLine, SilaMarbleSketchTool.Line},
            {BtnToolFree, SilaMarbleSketchTool.FreeDraw},
            {BtnToolDimension, SilaMarbleSketchTool.Dimension},
            {BtnToolText, SilaMarbleSketchTool.Text},
            {BtnToolRectangle, SilaMarbleSketchTool.Rectangle},
            {BtnToolEllipse, SilaMarbleSketchTool.Ellipse},
            {BtnToolCorner, SilaMarbleSketchTool.Corner}
        }
        SketchCanvas.InkColor = VelratoWorkspaceThemeHelper.WarningColor
        StatusLabel.Text = ""
    End Sub

    ''' <summary>
    ''' Keys prefixed "custom:" are built from inline SVG, and all others come from the DevExpress
    ''' image cache. For example, "custom:free" becomes Substring(7) = "free".
    ''' </summary>
    Friend Shared Function LoadIcon(key As String) As SvgImage
        Return If(key.StartsWith("custom:", StringComparison.Ordinal),
                  CustomIcon(key.Substring(7)),
                  DevExpress.Images.ImageResourceCache.Default.GetSvgImage(key))
    End Function

    Private Shared Function CustomIcon(name As String) As SvgImage
        Dim paths As String
        ' Any name not matched falls to Case Else, so an unrecognised custom key gets the
        ' rounded-corner glyph rather than an error.
        Select Case name
            Case "dimension"
                paths = "<path d=""M5 16H27"" fill=""none"" stroke=""#1177D7"" stroke-width=""2.4""/><path d=""M3 16L10 11V21Z M29 16L22 11V21Z"" fill=""#1177D7""/>"
            Case "free"
                paths = "<path d=""M4 22C7 8 11 8 13 17S19 27 22 15S26 8 28 10"" fill=""none"" stroke=""#1177D7"" stroke-width=""2.4"" stroke-linecap=""round""/><path d=""M24 4L28 8L19 12Z"" fill=""#1177D7""/>"
            Case "ellipse"
                paths = "<ellipse cx=""16"" cy=""16"" rx=""12"" ry=""9"" fill=""none"" stroke=""#1177D7"" stroke-width=""2.4""/>"
            Case Else
                paths = "<path d=""M6 27V17A11 11 0 0 1 17 6H27"" fill=""none"" stroke=""#1177D7"" stroke-width=""2.4""/><path d=""M6 27H27V6"" fill=""none"" stroke=""#727272"" stroke-width=""1.6"" stroke-dasharray=""3 2""/>"
        End Select
        ' Wraps the chosen fragments in a 32x32 viewBox so every custom icon scales the same way
        ' when buttons render it at 18x18.
        Dim svg As String = "<svg x=""0px"" y=""0px"" viewBox=""0 0 32 32"" xmlns=""http://www.w3.org/2000/svg"">" & paths & "</svg>"
        Using stream As New MemoryStream(Encoding.UTF8.GetBytes(svg))
            Return SvgImage.FromStream(stream)
        End Using
    End Function

    ''' <summary>
    ''' تحميل الرسم السابق وضبط أبعاد الرسم الهندسي. يرفع ArgumentException عند الأبعاد غير الصالحة.
    ''' </summary>
    Public Sub Configure(title As String, lengthCm As Decimal, widthCm As Decimal, pieceCount As Decimal,
                         edges As SilaMarbleEdges, markupJson As String)
        ' Validates before touching any control, so a rejected call leaves the form as it was.
        If lengthCm <= 0D OrElse widthCm <= 0D Then
            Throw New ArgumentException("اكتب الطول والعرض أولًا.")
        End If
        Dim markup As VelratoMarbleSketchMarkup = Nothing
        ' Only IsNewerVersion is taken from this parse. The canvas receives the raw markupJson and
        ' parses it itself in its own Configure.
        VelratoMarbleSketchMarkup.TryParse(markupJson, markup)
        _NewerVersion = markup.IsNewerVersion
        _RawNewer = If(_NewerVersion, markupJson, Nothing)

        ' A null or blank title gives the plain header with no dash separator.
        Dim cleanTitle As String = If(String.IsNullOrWhiteSpace(title), "", title.Trim())
        HeaderLabel.Text = "ملاحظات الرسم" & If(cleanTitle.Length > 0, " — " & cleanTitle, "")

        SketchCanvas.Configure(lengthCm, widthCm, pieceCount, edges, markupJson)
        ' حماية الملاحظات الأحدث: معاينة فقط، بلا رسم أو تعديل أو حفظ.
        SketchCanvas.ReadOnlyMode = _NewerVersion
        ' Disables every tool, including Select. The next line re-enables Select, so the order of
        ' these two steps matters.
        For Each button In _ToolButtons.Keys
            button.Enabled = Not _NewerVersion
        Next
        BtnToolSelect.Enabled = True   ' التحديد متاح دائمًا لاستعراض الملاحظات.
        BtnSave.Enabled = Not _NewerVersion
        If _NewerVersion Then
            StatusLabel.Text = "هذه الملاحظات كُتبت بنسخة أحدث؛ حدّث البرنامج لتعديلها."
        Else
            StatusLabel.Text = "تحديد: انقر ملاحظة لاختيارها، واسحبها لتحريكها."
        End If

        ' The distance limit is the longer side, e.g. 240 x 60 gives 240. The radius limit is half
        ' the shorter side, 60 / 2 = 30, with a 0.1 floor so a tiny piece such as 0.1 x 0.1 (0.05)
        ' still allows 0.1.
        DistanceBox.Properties.MaxValue = Math.Max(lengthCm, widthCm)
        RadiusBox.Properties.MaxValue = Math.Max(0.1D, Math.Min(lengthCm, widthCm) / 2D)

        ' Set last so events raised while the canvas was being configured are ignored.
        ' RefreshPanels then fills the list and editors once.
        _Configured = True
        RefreshPanels()
    End Sub

    ''' <summary>الملاحظات النهائية كنص JSON؛ أو النص الأحدث (دون لمس) عند الحماية.</summary>
    Public ReadOnly Property ResultMarkup As String
        Get
            ' In normal mode this re-serialises the canvas on every read.
            Return If(_NewerVersion, _RawNewer, SketchCanvas.ResultJson())
        End Get
    End Property

    ''' <summary>لوحة الرسم.</summary>
    Public ReadOnly Property Canvas As VelratoMarbleSketchCanvas
        Get
            Return SketchCanvas
        End Get
    End Property

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' Escape first lets the canvas cancel an in-progress step, and closes the form only when
        ' there was nothing to cancel. Both paths return True so the key goes no further.
        If keyData = Keys.Escape Then
            If SketchCanvas.CancelStep() Then
                Return True
            End If
            Close()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>رسالة تأكيد عند تجاهل التعديلات، إلا إذا كان SkipDiscardConfirm مفعّلًا.</summary>
    Private Sub FormClosingHandler(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Asks only when the dialog is not closing with OK, the prompt is not skipped, the markup
        ' is editable, Configure has run and the canvas is dirty. Any answer other than Yes keeps
        ' the form open.
        If DialogResult <> DialogResult.OK AndAlso Not SkipDiscardConfirm AndAlso
           Not _NewerVersion AndAlso _Configured AndAlso SketchCanvas.Dirty Then
            If XtraMessageBox.Show(Me, "تجاهل التعديلات؟", "ملاحظات الرسم",
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub ToolCheckedChanged(sender As Object, e As EventArgs) Handles BtnToolSelect.CheckedChanged,
        BtnToolLine.CheckedChanged, BtnToolFree.CheckedChanged, BtnToolDimension.CheckedChanged,
        BtnToolText.CheckedChanged, BtnToolRectangle.CheckedChanged, BtnToolEllipse.CheckedChanged,
        BtnToolCorner.CheckedChanged
        ' Ignores changes made by CanvasToolChanged. Among the unchecked/checked pair fired when
        ' the group switches, only the newly checked button sets the tool.
        If _Syncing OrElse _ToolButtons Is Nothing Then Return
        Dim button = TryCast(sender, CheckButton)
        If button IsNot Nothing AndAlso button.Checked Then
            SketchCanvas.Tool = _ToolButtons(button)
        End If
    End Sub

    Private Sub CanvasToolChanged(sender As Object, e As EventArgs) Handles SketchCanvas.ToolChanged
        If _ToolButtons Is Nothing Then Return
        ' Reflects the canvas tool onto the buttons while _Syncing suppresses ToolCheckedChanged,
        ' so the tool is not set back in a loop.
        _Syncing = True
        Try
            For Each pair In _ToolButtons
                pair.Key.Checked = (pair.Value = SketchCanvas.Tool)
            Next
        Finally
            _Syncing = False
        End Try
    End Sub

    Private Sub UndoClick(sender As Object, e As EventArgs) Handles BtnUndo.Click
        SketchCanvas.Undo()
        ' Returns focus to the canvas so it keeps keyboard input after a toolbar click.
        SketchCanvas.Focus()
    End Sub

    Private Sub DeleteClick(sender As Object, e As EventArgs) Handles BtnDelete.Click
        SketchCanvas.DeleteSelected()
        SketchCanvas.Focus()
    End Sub

    Private Sub ClearClick(sender As Object, e As EventArgs) Handles BtnClear.Click
        SketchCanvas.ClearAll()
        SketchCanvas.Focus()
    End Sub

    Private Sub SaveClick(sender As Object, e As EventArgs) Handles BtnSave.Click
        If _NewerVersion Then Return
        SketchCanvas.ResultJson()
        ' Setting DialogResult to OK closes the modal dialog, and OK also bypasses the discard
        ' prompt in FormClosingHandler.
        DialogResult = DialogResult.OK
    End Sub

    Private Sub CanvasStatus(sender As Object, e As VelratoMarbleSketchStatusEventArgs) _
        Handles SketchCanvas.StatusChanged
        ' Keeps the newer-version warning from being overwritten by canvas messages.
        If Not _NewerVersion Then StatusLabel.Text = e.Text
    End Sub

    Private Sub CanvasContentChanged(sender As Object, e As EventArgs) Handles SketchCanvas.ContentChanged
        RefreshPanels()
    End Sub

    Private Sub CanvasSelectionChanged(sender As Object, e As EventArgs) Handles SketchCanvas.SelectionChanged
        RefreshPanels()
    End Sub

    Private Sub CanvasShapeAdded(sender As Object, e As VelratoMarbleSketchShapeEventArgs) Handles SketchCanvas.ShapeAdded
        ' بعد إدخال زاوية منحنية: نركّز مباشرةً على حقل نصف القطر لتحديده.
        If e.Kind = "corner" Then
            ActiveControl = RadiusBox
            RadiusBox.Focus()
            RadiusBox.SelectAll()
            Return
        End If
        ' بعد إدخال شكل: نركّز مباشرةً على حقل الكتابة لتحديد النص.
        ActiveControl = TextNote
        TextNote.Focus()
        TextNote.SelectAll()
    End Sub

    ''' <summary>
    ''' Pushes canvas state into the notes list and editors, and enables each editor only when it
    ''' applies to the selected shape and editing is allowed. It runs inside _Syncing so the
    ''' assignments below do not fire the editor handlers back into the canvas.
    ''' </summary>
    Private Sub RefreshPanels()
        If Not _Configured OrElse _Syncing Then Return
        _Syncing = True
        Try
            Dim noteTexts = SketchCanvas.Markup.NoteTexts()
            Dim items As New List(Of String)
            For i As Integer = 0 To noteTexts.Count - 1
                ' Items are numbered from 1 with invariant digits; for example, note index 0 with
                ' text "a" becomes "1  a".
                items.Add((i + 1).ToString(System.Globalization.CultureInfo.InvariantCulture) & "  " & noteTexts(i))
            Next
            ' إعادة بناء القائمة تُفقد التحديد؛ نعيد البناء فقط إذا تغيّر عدد الملاحظات أو محتواها.
            Dim sameItems = NotesList.ItemCount = items.Count
            If sameItems Then
                For i As Integer = 0 To items.Count - 1
                    ' Uses an ordinal comparison, so any character difference counts as a change
                    ' and triggers a rebuild.
                    If Not String.Equals(CStr(NotesList.GetItem(i)), items(i), StringComparison.Ordinal) Then
                        sameItems = False
                        Exit For
                    End If
                Next
            End If
            If Not sameItems Then
                NotesList.BeginUpdate()
                NotesList.Items.Clear()
                For Each line In items
                    NotesList.Items.Add(line)
                Next
                NotesList.EndUpdate()
            End If
            ' Mirrors the canvas selection onto the list. NotesListSelectedIndexChanged ignores
            ' this because _Syncing is set.
            NotesList.SelectedIndex = SketchCanvas.SelectedIndex

            Dim selected = SketchCanvas.SelectedShape
            Dim editable As Boolean = Not _NewerVersion ' الحماية: لا تعديل على ملاحظات أحدث.
            BtnUndo.Enabled = editable AndAlso SketchCanvas.CanUndo
            BtnDelete.Enabled = editable AndAlso selected IsNot Nothing
            BtnClear.Enabled = editable AndAlso items.Count > 0
            Dim hasText As Boolean = selected IsNot Nothing AndAlso selected.Kind <> "corner"
            TextNote.Enabled = editable AndAlso hasText
            ' Leaves the text alone while the user is typing in TextNote so the caret and edits
            ' are not reset. It still clears the field when the selection has no text, such as a
            ' corner or no selection.
            If Not TextNote.Focused OrElse Not hasText Then
                TextNote.Text = If(hasText, selected.Text, "")
            End If

            ' The distance box is filled only when the canvas reports a distance for the
            ' selection. Otherwise EditValue becomes Nothing, which shows a blank and which
            ' DistanceBoxEditValueChanged refuses to send.
            Dim distance = SketchCanvas.SelectedEdgeDistance()
            DistanceBox.Enabled = editable AndAlso distance.HasValue
            If distance.HasValue Then
                DistanceBox.Value = CDec(distance.Value)
            Else
                DistanceBox.EditValue = Nothing
            End If
            Dim isCorner As Boolean = selected IsNot Nothing AndAlso selected.Kind = "corner"
            RadiusBox.Enabled = editable AndAlso isCorner
            If isCorner Then
                ' Shows the stored radius of the selected corner. The range set in Configure
                ' bounds what the user can enter afterwards.
                RadiusBox.Value = CDec(selected.Radius)
            Else
                RadiusBox.EditValue = Nothing
            End If

            Dim isLine As Boolean = selected IsNot Nothing AndAlso selected.Kind = "line"
            DashedCheck.Enabled = editable AndAlso isLine
            ' Unchecks the box for anything that is not a line, so it never shows a stale dash
            ' state.
            DashedCheck.Checked = isLine AndAlso selected.Dashed
        Finally
            _Syncing = False
        End Try
    End Sub

    Private Sub NotesListSelectedIndexChanged(sender As Object, e As EventArgs) _
        Handles NotesList.SelectedIndexChanged
        If _Syncing OrElse Not _Configured Then Return
        ' Sends a user click in the list to the canvas. The canvas's SelectionChanged then drives
        ' RefreshPanels.
        SketchCanvas.SelectedIndex = NotesList.SelectedIndex
    End Sub

    Private Sub TextNoteEditValueChanged(sender As Object, e As EventArgs) Handles TextNote.EditValueChanged
        If _Syncing OrElse Not _Configured Then Return
        SketchCanvas.SetSelectedText(TextNote.Text)
    End Sub

    Private Sub DistanceBoxEditValueChanged(sender As Object, e As EventArgs) Handles DistanceBox.EditValueChanged
        ' Skips a blank box, so the Nothing written by RefreshPanels never reaches the canvas as a
        ' value.
        If _Syncing OrElse Not _Configured OrElse DistanceBox.EditValue Is Nothing Then Return
        SketchCanvas.SetSelectedEdgeDistance(Convert.ToDouble(DistanceBox.Value))
    End Sub

    Private Sub RadiusBoxEditValueChanged(sender As Object, e As EventArgs) Handles RadiusBox.EditValueChanged
        If _Syncing OrElse Not _Configured OrElse RadiusBox.EditValue Is Nothing Then Return
        SketchCanvas.SetSelectedRadius(Convert.ToDouble(RadiusBox.Value))
    End Sub

    Private Sub DashedCheckCheckedChanged(sender As Object, e As EventArgs) Handles DashedCheck.CheckedChanged
        If _Syncing OrElse Not _Configured Then Return
        SketchCanvas.SetSelectedDashed(DashedCheck.Checked)
    End Sub

    Private Sub EditorKeyDown(sender As Object, e As KeyEventArgs) Handles TextNote.KeyDown, DistanceBox.KeyDown,
        RadiusBox.KeyDown
        ' Enter confirms an editor value by moving focus to the canvas. Suppressing the key
        ' prevents a newline or beep in the editor.
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            e.SuppressKeyPress = True
            ActiveControl = SketchCanvas
            SketchCanvas.Focus()
        End If
    End Sub

    Private Shared Sub ConfigureGroup(group As GroupControl, name As String, caption As String)
        group.Name = name
        group.Text = caption
        group.Padding = New Padding(2)
        group.AppearanceCaption.Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    Private Shared Sub ConfigureLabel(label As LabelControl, name As String, text As String)
        label.Name = name
        label.Text = text
        label.Dock = DockStyle.Fill
        label.Margin = New Padding(3)
        label.AutoSizeMode = LabelAutoSizeMode.None
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.Options.UseTextOptions = True
    End Sub

    ''' <summary>
    ''' Invariant culture makes the one-decimal mask always use "." as the separator. For
    ''' DistanceBox and RadiusBox, Configure later narrows the 100000 maximum.
    ''' </summary>
    Private Shared Sub ConfigureSpin(editor As SpinEdit, name As String, tabIndex As Integer)
        editor.Name = name
        editor.Dock = DockStyle.Fill
        editor.Margin = New Padding(3, 4, 3, 4)
        editor.Properties.IsFloatValue = True
        editor.Properties.Increment = 0.5D
        editor.Properties.MinValue = 0D
        editor.Properties.MaxValue = 100000D
        editor.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        editor.Properties.Mask.EditMask = "f1"
        editor.Properties.Mask.UseMaskAsDisplayFormat = True
        editor.Properties.Mask.Culture = Globalization.CultureInfo.InvariantCulture
        editor.TabIndex = tabIndex
    End Sub

    Private Shared Sub ConfigureTool(button As CheckButton, name As String, caption As String, width As Integer,
                                     icon As String, hint As String)
        button.Name = name
        button.Text = caption
        ' Sharing GroupIndex 1 makes the tool buttons act as one radio group, and
        ' AllowAllUnchecked False keeps exactly one of them checked.
        button.GroupIndex = 1
        button.AllowAllUnchecked = False
        button.Size = New Size(width, 32)
        button.Margin = New Padding(3, 2, 3, 2)
        button.ToolTip = hint
        button.ImageOptions.SvgImage = LoadIcon(icon)
        button.ImageOptions.SvgImageSize = New Size(18, 18)
        ' Keeps toolbar buttons out of the Tab order so Tab moves only between the editors.
        button.TabStop = False
    End Sub

    Private Shared Sub ConfigureAction(button As SimpleButton, name As String, caption As String, width As Integer,
                                       icon As String, hint As String)
        button.Name = name
        button.Text = caption
        button.Size = New Size(width, 32)
        button.Margin = New Padding(3, 2, 3, 2)
        button.ToolTip = hint
        button.ImageOptions.SvgImage = LoadIcon(icon)
        button.ImageOptions.SvgImageSize = New Size(18, 18)
        button.TabStop = False
    End Sub

End Class
