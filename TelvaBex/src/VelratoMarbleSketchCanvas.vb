' Keeps an interactive canvas where notes are drawn over a rectangular marble piece measured in
' centimetres. The notes live in a VelratoMarbleSketchMarkup, and only its serialized JSON leaves
' the control. Pointer and keyboard input passes through PointerDown, PointerMove, PointerUp and
' ProcessSketchKey into snapping (SnapAt, Straighten). From there it reaches CompleteShape,
' FinishFreeDrawing or ToggleCorner, which push an undo snapshot, prune empty text notes, append
' the shape and let AfterAdd select it. Undo history and Dirty are both JSON snapshots, so
' Configure must run first: it sets the piece size, takes the baseline snapshot and resets every
' gesture. Until length and width are positive, input and most painting stop early.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Globalization
Imports DevExpress.LookAndFeel

''' <summary>
''' مساحة رسم الملاحظات اليدوية على مخطط قطعة الرخام.
''' تعرض أبعاد القطعة وحوافها وعدد القطع، ثم ترسم فوقها ملاحظات
''' (VelratoMarbleSketchShape): خطوط وأسهم قياس ونصوص ومستطيلات ودوائر وزوايا
''' منحنية ورسم حر، مع الالتقاط على شبكة 0.5 سم وعلى الحواف والزوايا،
''' والتحديد والسحب والتراجع، ووضع القراءة فقط. لا تحفظ شيئًا بنفسها:
''' المصدر الوحيد للحفظ هو ResultJson().
''' </summary>
Public Class VelratoMarbleSketchCanvas
    Inherits DevExpress.XtraEditors.XtraUserControl

    ' ─────────────────────────────────── Constants
    Private Const GridCm As Double = 0.5 ' شبكة الالتقاط
    ''' <summary>
    ''' Caps the undo list. PushUndo drops the oldest snapshot as soon as one more than this is
    ''' stored, so at most 50 steps can be undone.
    ''' </summary>
    Private Const MaxUndo As Integer = 50
    ''' <summary>
    ''' Pixel distance the pointer must travel between the first press and the release before
    ''' PointerUp treats the gesture as a drag that completes a pending shape. Shorter travel counts
    ''' as a plain click.
    ''' </summary>
    Private Const SnapPx As Single = 8.0F
    ''' <summary>
    ''' Starting radius for a new curved corner. ToggleCorner passes it through ClampRadius against
    ''' the piece size, then applies a 0.1 cm floor.
    ''' </summary>
    Private Const DefaultCornerRadiusCm As Double = 5.0

    ' ─────────────────────────────────── Properties
    Private _length As Decimal
    ''' <summary>
    ''' Piece dimensions in cm, set only by Configure. Every pixel/cm conversion divides by them,
    ''' which is why input handlers and OnPaint return early while either is zero or negative.
    ''' </summary>
    Private _width As Decimal
    ''' <summary>
    ''' Only displayed as text in the middle of the body; it plays no part in geometry or snapping.
    ''' </summary>
    Private _pieceCount As Decimal = 1
    ''' <summary>
    ''' Flag set tested by DrawEdge against each of the four edge flags to decide which borders are
    ''' drawn wide.
    ''' </summary>
    Private _edges As SilaMarbleEdges
    ''' <summary>
    ''' Replaced as a whole object by Configure and Undo. Anyone holding the reference returned by
    ''' Markup sees the old object after either call.
    ''' </summary>
    Private _markup As New VelratoMarbleSketchMarkup
    ''' <summary>
    ''' Baseline JSON captured at the end of Configure; Dirty compares CurrentJson against it
    ''' ordinally.
    ''' </summary>
    Private _initialJson As String

    ' ─────────────────────────────────── تحرير
    Private _tool As SilaMarbleSketchTool = SilaMarbleSketchTool.SelectShape
    ''' <summary>
    ''' Index into _markup.Shapes, or -1 for none. SelectedShape and DrawHandlesAndPreview both
    ''' recheck its bounds before indexing.
    ''' </summary>
    Private _selected As Integer = -1
    ''' <summary>
    ''' Host-set flag. Together with a newer-version markup it makes Editable false, yet selection
    ''' by clicking still works in PointerDown.
    ''' </summary>
    Private _readOnly As Boolean
    ''' <summary>
    ''' Read through InkColor when painting, so the theme fallback is applied at paint time and
    ''' follows skin changes.
    ''' </summary>
    Private _ink As Color = Color.Empty ' فارغ = لون التحذير في الثيم
    Private _forceNumbered As Boolean

    ' ─────────────────────────────────── رسم بنقرتين
    Private _pending As Boolean
    Private _pendingCm As PointF ' بداية الشكل (سم)
    Private _pendingDownPx As PointF ' موضع أول نقرة (بكسل) — لتمييز النقرة عن السحب
    ''' <summary>
    ''' True only while _hoverCm holds a snapped point worth previewing. It is cleared by
    ''' CancelPending, CompleteShape, mouse leave, and when the pointer leaves the snap zone.
    ''' </summary>
    Private _hoverValid As Boolean
    Private _hoverCm As PointF ' نقطة المؤشر (سم، مُلتقطة)
    ' ─── الرسم الحر (بالضغط والسحب) ───
    Private _freeDrawing As Boolean
    ''' <summary>
    ''' Samples of the free path in rounded cm clamped inside the piece. PointerMove stops adding
    ''' after 1200 entries.
    ''' </summary>
    Private ReadOnly _freePoints As New List(Of PointF) ' نقاط المسار الجاري (سم)
    ''' <summary>
    ''' Pixel position of the last accepted free-draw sample. The next sample must be at least
    ''' FreeMinStepPx away from it.
    ''' </summary>
    Private _freeLastPx As PointF
    ''' <summary>
    ''' Minimum pointer travel between stored free-draw samples, so small jitter does not flood the
    ''' path with near-duplicate points.
    ''' </summary>
    Private Const FreeMinStepPx As Single = 3.0F

    ' ─────────────────────────────────── سحب ملاحظة
    Private _dragging As Boolean
    ''' <summary>
    ''' Position the drag has already been applied up to. It starts at the raw pointer cm and then
    ''' advances by the snapped step actually moved, not to the pointer, so leftover fractions carry
    ''' into the next move.
    ''' </summary>
    Private _dragLastCm As PointF
    ''' <summary>
    ''' Gives one undo snapshot per drag, pushed lazily on the first real move, so a click without
    ''' movement leaves the undo list untouched.
    ''' </summary>
    Private _dragUndoPushed As Boolean

    ' ─────────────────────────────────── تراجع
    Private ReadOnly _undo As New List(Of String)
    ''' <summary>
    ''' When true, the next text, radius or edge-distance edit pushes a snapshot and disarms, so a
    ''' burst of typing on one shape is one undo step. It is rearmed on selection change, undo,
    ''' delete and clear, and disarmed by AfterAdd so editing a new shape folds into its add step.
    ''' </summary>
    Private _textUndoArmed As Boolean = True

    ' ═══════════════════════════════════ أحداث المضيف
    Public Event StatusChanged As EventHandler(Of VelratoMarbleSketchStatusEventArgs)
    Public Event SelectionChanged As EventHandler
    ''' <summary>
    ''' Raised by Changed after every mutation and once by Configure, so hosts can refresh dependent
    ''' UI.
    ''' </summary>
    Public Event ContentChanged As EventHandler
    ''' <summary>
    ''' Carries the new shape's index and kind string. AfterAdd raises it last, after selection and
    ''' content events.
    ''' </summary>
    Public Event ShapeAdded As EventHandler(Of VelratoMarbleSketchShapeEventArgs)
    Public Event ToolChanged As EventHandler

    ' ═══════════════════════════════════ إعداد
    Public Sub New()
        ' OnPaint clears and redraws everything, so double buffering with AllPaintingInWmPaint
        ' avoids flicker. ResizeRedraw is required because BodyRect depends on ClientSize.
        ' Selectable lets the Focus call in OnMouseDown take keyboard focus.
        SetStyle(
            ControlStyles.AllPaintingInWmPaint Or
            ControlStyles.OptimizedDoubleBuffer Or
            ControlStyles.ResizeRedraw Or
            ControlStyles.UserPaint Or
            ControlStyles.Selectable,
            True)
        TabStop = True
        ' Prevents mirroring, so the screen's left and right stay aligned with the cm x axis used
        ' by snapping and Describe.
        RightToLeft = RightToLeft.No
        ' Repaints when the global skin changes, because all colours come from the theme helper.
        ' Dispose removes this handler; otherwise the shared look-and-feel object would keep this
        ' control reachable.
        AddHandler UserLookAndFeel.Default.StyleChanged, AddressOf ThemeChanged
    End Sub

    ' ═══════════════════════════════════ خصائص عامة
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Markup As VelratoMarbleSketchMarkup
        Get
            ' Returns the live object, not a copy. Edits made through it bypass undo and raise no
            ' events.
            Return _markup
        End Get
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property LengthCm As Decimal
        Get
            Return _length
        End Get
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property WidthCm As Decimal
        Get
            Return _width
        End Get
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property Tool As SilaMarbleSketchTool
        Get
            Return _tool
        End Get
        Set(ByVal Value As SilaMarbleSketchTool)
            ' Reassigning the current tool is a no-op, so a pending shape survives.
            If _tool = Value Then Return
            ' Switching tools abandons any half-drawn shape or free path, since the stored first
            ' point belongs to the previous tool.
            CancelPending()
            _tool = Value
            Cursor = If(Value = SilaMarbleSketchTool.SelectShape, Cursors.Default, Cursors.Cross)
            Invalidate()
            RaiseEvent ToolChanged(Me, EventArgs.Empty)
            RaiseStatus(ToolHint(Value))
        End Set
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property SelectedIndex As Integer
        Get
            Return _selected
        End Get
        Set(ByVal Value As Integer)
            ' Out-of-range values, including large positive ones, collapse to -1 instead of
            ' throwing.
            If Value < -1 OrElse Value >= _markup.Shapes.Count Then Value = -1
            ' عند تغيير التحديد تُحذف النصوص الفارغة عدا الشكل المطلوب تحديده.
            If Value <> _selected Then
                Dim keep As VelratoMarbleSketchShape = If(Value >= 0, _markup.Shapes(Value), Nothing)
                PruneEmptyTextExcept(Value)
                ' حذف النصوص الفارغة قد يغيّر فهارس الأشكال بعده — أعد احتساب
                ' المؤشر وفق الكائن نفسه حتى لا ينزلق التحديد على شكل آخر.
                ' Keep missing ⇒ IndexOf = -1 ⇒ لا تحديد.
                Value = If(keep Is Nothing, -1, _markup.Shapes.IndexOf(keep))
            End If
            ' After pruning, the recomputed index can equal the current one; in that case no event
            ' fires and undo arming is untouched.
            If _selected = Value Then Return
            _selected = Value
            ' Rearms text undo so the first edit on the newly selected shape gets its own undo
            ' step.
            _textUndoArmed = True
            Invalidate()
            RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        End Set
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property SelectedShape As VelratoMarbleSketchShape
        Get
            If _selected < 0 OrElse _selected >= _markup.Shapes.Count Then Return Nothing
            Return _markup.Shapes(_selected)
        End Get
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property ReadOnlyMode As Boolean
        Get
            Return _readOnly
        End Get
        Set(ByVal Value As Boolean)
            ' Turning read-only on drops any pending drawing; turning it off restores nothing.
            _readOnly = Value
            If Value Then CancelPending()
            Invalidate()
        End Set
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property InkColor As Color
        Get
            Return If(_ink.IsEmpty, VelratoWorkspaceThemeHelper.WarningColor, _ink)
        End Get
        Set(ByVal Value As Color)
            _ink = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' فرض وضع الترقيم لتسميات الملاحظات بدل الوضع التلقائي حسب عرض القطعة.
    ''' </summary>
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property ForceNumbered As Boolean
        Get
            Return _forceNumbered
        End Get
        Set(ByVal Value As Boolean)
            _forceNumbered = Value
            Invalidate()
        End Set
    End Property

    <Browsable(False)>
    Public ReadOnly Property IsPending As Boolean
        Get
            ' True while a two-click shape waits for its second point or while a free path is
            ' being dragged.
            Return _pending OrElse _freeDrawing
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property CanUndo As Boolean
        Get
            Return _undo.Count > 0
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property Dirty As Boolean
        Get
            ' Serializes the whole markup afresh on every read, so polling Dirty costs a clone and
            ' a serialize each time.
            Return Not String.Equals(CurrentJson(), _initialJson, StringComparison.Ordinal)
        End Get
    End Property

    ' ═══════════════════════════════════ إعداد/نتيجة
    Public Sub Configure(ByVal lengthCm As Decimal,
                         ByVal widthCm As Decimal,
                         ByVal pieceCount As Decimal,
                         ByVal edges As SilaMarbleEdges,
                         ByVal markupJson As String)
        ' Resets the control for a new piece: dimensions, markup, undo history, selection and
        ' every in-progress gesture are all replaced.
        _length = lengthCm
        _width = widthCm
        _pieceCount = pieceCount
        _edges = edges
        Dim parsed As VelratoMarbleSketchMarkup = Nothing
        ' The Boolean result is not checked; whatever TryParse places in parsed becomes the
        ' markup.
        VelratoMarbleSketchMarkup.TryParse(markupJson, parsed)
        _markup = parsed
        ' إن لم يكن للملاحظات بُعدا مرجع فالمرجع هو أبعاد القطعة.
        ' ملاحظات الإصدار الأحدث تبقى كما هي للقراءة فقط.
        If Not _markup.IsNewerVersion AndAlso
           (_markup.RefLength <= 0 OrElse _markup.RefWidth <= 0) Then
            _markup.RefLength = CDbl(lengthCm)
            _markup.RefWidth = CDbl(widthCm)
        End If
        ' The snapshot is taken after the reference dimensions are filled in, so a freshly
        ' configured control reports Dirty as false even when those values were just assigned.
        _initialJson = CurrentJson()
        ' Snapshots from a previous piece must not be restorable here, because they describe
        ' different markup.
        _undo.Clear()
        _selected = -1
        _pending = False
        _hoverValid = False
        _dragging = False
        _freeDrawing = False
        _freePoints.Clear()
        _textUndoArmed = True
        Invalidate()
        ' Both events fire even when nothing visible changed, so the host refreshes its panels
        ' once per load.
        RaiseEvent ContentChanged(Me, EventArgs.Empty)
        RaiseEvent SelectionChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>تسلسل الملاحظات = المصدر الوحيد للحفظ.</summary>
    ''' <returns>نص JSON للملاحظات.</returns>
    Public Function ResultJson() As String
        ' النصوص الفارغة لا تُحفظ: تُزال هنا قبل التسلسل.
        If Not _markup.IsNewerVersion Then PruneEmptyTextExcept(-1)
        Return CurrentJson()
    End Function

    Private Function CurrentJson() As String
        Dim clean As VelratoMarbleSketchMarkup = _markup
        ' A newer-version markup is serialized exactly as loaded. Older ones are serialized from a
        ' clone, so PruneIncomplete drops incomplete shapes from the JSON without removing them
        ' from the live list being edited.
        If Not _markup.IsNewerVersion Then
            ' Undo snapshots and Dirty use this same pruned JSON, so incomplete shapes never
            ' appear in restored states.
            clean = _markup.Clone()
            clean.PruneIncomplete()
        End If
        Return clean.Serialize()
    End Function

    ' ═══════════════════════════════════ تراجع/مسح
    Private Sub PushUndo()
        ' Each snapshot is the full serialized markup, so memory grows with note count times
        ' MaxUndo.
        _undo.Add(CurrentJson())
        ' Removing index 0 discards the oldest entry, keeping the newest MaxUndo states in order.
        If _undo.Count > MaxUndo Then _undo.RemoveAt(0)
    End Sub

    ''' <summary>
    ''' Common notification after a mutation. Edit paths end here, so hosts get ContentChanged per
    ''' edit; a drag raises it once per grid step moved.
    ''' </summary>
    Private Sub Changed()
        Invalidate()
        RaiseEvent ContentChanged(Me, EventArgs.Empty)
    End Sub

    Private Function Editable() As Boolean
        ' الإصدار الأحدث للقراءة فقط: لا رسم ولا تعديل فيه.
        Return Not _readOnly AndAlso Not _markup.IsNewerVersion
    End Function

    Public Sub Undo()
        ' Each snapshot is the state before one edit, so popping from the end gives last-in,
        ' first-out undo.
        If Not Editable() OrElse _undo.Count = 0 Then Return
        Dim prev As String = _undo(_undo.Count - 1)
        _undo.RemoveAt(_undo.Count - 1)
        Dim restored As VelratoMarbleSketchMarkup = Nothing
        VelratoMarbleSketchMarkup.TryParse(prev, restored)
        ' هندسة الملاحظات تبقى على بُعدي المرجع الحاليين.
        restored.RefLength = _markup.RefLength
        restored.RefWidth = _markup.RefWidth
        _markup = restored
        ' Gestures and selection are cleared because indices in the restored list can refer to
        ' different shapes.
        CancelPending()
        _selected = -1
        _textUndoArmed = True
        Changed()
        RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        RaiseStatus("تم التراجع.")
    End Sub

    Public Sub DeleteSelected()
        ' SelectedShape is Nothing both for no selection and for an index left out of range.
        If Not Editable() OrElse SelectedShape Is Nothing Then Return
        PushUndo()
        _markup.Shapes.RemoveAt(_selected)
        _selected = -1
        _textUndoArmed = True
        Changed()
        RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        RaiseStatus("حُذفت الملاحظة.")
    End Sub

    Public Sub ClearAll()
        ' Clearing an already empty list returns early, so no empty undo step is recorded.
        If Not Editable() OrElse _markup.Shapes.Count = 0 Then Return
        PushUndo()
        _markup.Shapes.Clear()
        _selected = -1 : CancelPending()
        _textUndoArmed = True
        Changed()
        RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        RaiseStatus("مُسحت كل الملاحظات.")
    End Sub

    ''' <summary>يحذف الملاحظات النصية الفارغة (غير المكتملة) عدا الشكل ذي الفهرس keepIndex، ويعيد احتساب التحديد.</summary>
    Private Sub PruneEmptyTextExcept(ByVal keepIndex As Integer)
        ' الإصدار الأحدث للقراءة فقط: لا يُحذف منه شيء.
        If _markup.IsNewerVersion Then Return
        ' The kept shape is captured by reference before removal, so its new index can be found
        ' afterwards.
        Dim keep As VelratoMarbleSketchShape = If(keepIndex >= 0 AndAlso keepIndex < _markup.Shapes.Count, _markup.Shapes(keepIndex), Nothing)
        ' Removes text shapes that IsComplete rejects, except the kept one; Changed runs only if
        ' something was removed. Example: shapes [empty text, line, empty text] with keepIndex 2
        ' removes index 0, and _selected becomes 1, the kept text's new position.
        If _markup.Shapes.RemoveAll(Function(s) s.Kind = "text" AndAlso Not s.IsComplete() AndAlso Not ReferenceEquals(s, keep)) <> 0 Then
            ' أعد احتساب مؤشر التحديد بناءً على الكائن المحفوظ، فقد تغيّرت الفهارس.
            ' لا شكل محفوظ ⇒ لا تحديد.
            If keep IsNot Nothing Then
                _selected = _markup.Shapes.IndexOf(keep)
            Else
                _selected = -1
            End If
            Changed()
        End If
    End Sub

    Public Sub SetSelectedText(ByVal text As String)
        Dim s As VelratoMarbleSketchShape = SelectedShape
        ' Corner shapes carry a radius rather than a label, so they are skipped; every other kind
        ' accepts text.
        If s Is Nothing OrElse Not Editable() OrElse s.Kind = "corner" Then Return
        text = If(text, "")
        ' Longer input is truncated rather than rejected.
        If text.Length > 120 Then text = text.Substring(0, 120)
        ' Unchanged text returns before touching undo, so resending the same value creates no undo
        ' step.
        If String.Equals(s.Text, text, StringComparison.Ordinal) Then Return
        ' Only the first edit after arming pushes a snapshot; later keystrokes on the same
        ' selection fold into it.
        If _textUndoArmed Then PushUndo() : _textUndoArmed = False
        s.Text = text
        Changed()
    End Sub

    Public Sub SetSelectedRadius(ByVal radiusCm As Double)
        Dim s As VelratoMarbleSketchShape = SelectedShape
        If s Is Nothing OrElse Not Editable() OrElse s.Kind <> "corner" Then Return
        ' The radius goes through ClampRadius against the piece size, then RoundCm, then the 0.1
        ' cm floor below, the same sequence ToggleCorner uses for new corners.
        radiusCm = VelratoMarbleSketchMarkup.RoundCm(
            VelratoMarbleSketchMarkup.ClampRadius(radiusCm, _length, _width))
        If radiusCm < 0.1 Then radiusCm = 0.1
        ' Tolerance comparison, so floating noise from rounding does not create an undo step or a
        ' change event.
        If Math.Abs(s.Radius - radiusCm) < 0.0001 Then Return
        If _textUndoArmed Then PushUndo() : _textUndoArmed = False
        s.Radius = radiusCm
        Changed()
    End Sub

    Public Sub SetSelectedDashed(ByVal value As Boolean)
        Dim s As VelratoMarbleSketchShape = SelectedShape
        ' Dimension arrows are also stored with Kind "line", so the dash flag applies to them too.
        If s Is Nothing OrElse Not Editable() OrElse s.Kind <> "line" OrElse s.Dashed = value Then Return
        PushUndo()
        s.Dashed = value
        Changed()
    End Sub

    ''' <summary>إن كان الشكل المحدد خطًا أفقيًا أو عموديًا يُرجَع إحداثيه (مسافته من الحافة)؛ وإلا Nothing.</summary>
    Public Function SelectedEdgeDistance() As Double?
        Dim s As VelratoMarbleSketchShape = SelectedShape
        If s Is Nothing OrElse s.Kind <> "line" Then Return Nothing
        ' Endpoints are resolved against the piece size before comparison, since stored points can
        ' carry FromBottom or FromRight flags.
        Dim a As PointF = VelratoMarbleSketchMarkup.Resolve(s.A, _length, _width)
        Dim b As PointF = VelratoMarbleSketchMarkup.Resolve(s.B, _length, _width)
        ' Horizontal is tested first, so a zero-length line reports Y. The value returned is A's
        ' stored coordinate, not the resolved one.
        If Math.Abs(a.Y - b.Y) < 0.05F Then Return s.A.Y
        If Math.Abs(a.X - b.X) < 0.05F Then Return s.A.X
        Return Nothing
    End Function

    ''' <summary>"y" للخط الأفقي (المسافة من الحافة العليا أو السفلى)، "x" للخط العمودي، "" لشكل آخر.</summary>
    Public Function SelectedEdgeAxis() As String
        Dim s As VelratoMarbleSketchShape = SelectedShape
        If s Is Nothing OrElse s.Kind <> "line" Then Return ""
        Dim a As PointF = VelratoMarbleSketchMarkup.Resolve(s.A, _length, _width)
        Dim b As PointF = VelratoMarbleSketchMarkup.Resolve(s.B, _length, _width)
        ' Uses the same 0.05 cm tests in the same order as SelectedEdgeDistance, so axis and
        ' distance always agree.
        If Math.Abs(a.Y - b.Y) < 0.05F Then Return "y"
        If Math.Abs(a.X - b.X) < 0.05F Then Return "x"
        Return ""
    End Function

    Public Sub SetSelectedEdgeDistance(ByVal distanceCm As Double)
        ' Only horizontal or vertical lines can be repositioned this way; other shapes and
        ' diagonal lines are ignored.
        Dim axis As String = SelectedEdgeAxis()
        If axis = "" OrElse Not Editable() Then Return
        Dim s As VelratoMarbleSketchShape = SelectedShape
        distanceCm = VelratoMarbleSketchMarkup.RoundCm(
            Math.Min(distanceCm, If(axis = "y", CDbl(_width), CDbl(_length))))
        If _textUndoArmed Then PushUndo() : _textUndoArmed = False
        If axis = "y" Then
            s.A.Y = distanceCm
            s.B.Y = distanceCm
            ' B takes A's anchoring. Otherwise writing the same stored value into both points
            ' could place them on different physical rows, measured from opposite edges.
            If s.A.FromBottom <> s.B.FromBottom Then s.B.FromBottom = s.A.FromBottom
        Else
            s.A.X = distanceCm
            s.B.X = distanceCm
            If s.A.FromRight <> s.B.FromRight Then s.B.FromRight = s.A.FromRight
        End If
        Changed()
    End Sub

    ''' <summary>يحرّك الشكل المحدد بالإزاحة المعطاة (سم)، مع خطوة تراجع لكل حركة.</summary>
    Public Sub Nudge(ByVal dxCm As Double, ByVal dyCm As Double)
        Dim s As VelratoMarbleSketchShape = SelectedShape
        ' Corner shapes are bound to a piece corner and have no free position, so arrows leave
        ' them alone.
        If s Is Nothing OrElse Not Editable() OrElse s.Kind = "corner" Then Return
        ' Unlike text edits, each nudge pushes its own snapshot, so ten arrow presses need ten
        ' undos.
        PushUndo()
        s.MoveBy(dxCm, dyCm, CDbl(_length), CDbl(_width))
        Changed()
    End Sub

    ' ═══════════════════════════════════ لوحة المفاتيح ومسار الإلغاء
    Public Function ProcessSketchKey(ByVal keyData As Keys) As Boolean
        ' Modifier bits are masked off so the key code compares directly against Keys values.
        Dim k As Keys = (keyData And Keys.KeyCode)
        Dim ctrl As Boolean = (keyData And Keys.Control) = Keys.Control
        Dim shift As Boolean = (keyData And Keys.Shift) = Keys.Shift
        ' Escape is handled before the read-only check, so it can still clear a selection in
        ' read-only mode.
        If k = Keys.Escape Then Return CancelStep()
        If _readOnly Then Return False
        If ctrl AndAlso k = Keys.Z Then
            Undo() : Return True
        End If
        ' Delete is consumed only when something is selected; otherwise it is left for other
        ' handlers.
        If k = Keys.Delete AndAlso Not ctrl Then
            If SelectedShape IsNot Nothing Then DeleteSelected() : Return True
            Return False
        End If
        If SelectedShape IsNot Nothing AndAlso Not ctrl Then
            ' Shift moves 5 cm, a plain arrow one 0.5 cm grid step. Up is negative because cm y
            ' grows downward, with y 0 at the top edge.
            Dim step_ As Double = If(shift, 5.0, GridCm)
            Select Case k
                Case Keys.Left : Nudge(-step_, 0) : Return True
                Case Keys.Right : Nudge(step_, 0) : Return True
                Case Keys.Up : Nudge(0, -step_) : Return True
                Case Keys.Down : Nudge(0, step_) : Return True
            End Select
        End If
        Return False
    End Function

    ''' <summary>مسار الإلغاء الواحد (Esc): يلغي الرسم الجاري أولًا ثم التحديد — يُرجع True إن تغيّر شيء.</summary>
    Public Function CancelStep() As Boolean
        If _pending OrElse _freeDrawing Then
            CancelPending()
            RaiseStatus("أُلغي الرسم الجاري.")
            Return True
        End If
        If _selected >= 0 Then
            ' Going through SelectedIndex also prunes empty text notes and raises
            ' SelectionChanged.
            SelectedIndex = -1
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Abandons two-click and free drawing only; selection and _dragging are left as they are.
    ''' </summary>
    Private Sub CancelPending()
        _pending = False
        _freeDrawing = False
        _freePoints.Clear()
        _hoverValid = False
        Invalidate()
    End Sub

    ' الأسهم مفاتيح إدخال هنا حتى تصل إلى تحريك الشكل المحدد
    ' بدل التنقل بين عناصر النموذج.
    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        Select Case keyData And Keys.KeyCode
            Case Keys.Left, Keys.Right, Keys.Up, Keys.Down
                Return True
            Case Else
                Return MyBase.IsInputKey(keyData)
        End Select
    End Function

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        ' Keys are handled only while this control has focus, so keys pressed elsewhere on the
        ' form are not treated as sketch commands.
        If Focused AndAlso ProcessSketchKey(keyData) Then Return True
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ' ═══════════════════════════════════ هندسة العرض
    ''' <summary>مستطيل جسم القطعة (بكسل)، مطابق بالضبط لما يرسمه العارض.</summary>
    Public Function BodyRect() As RectangleF
        ' Recomputed from ClientSize on every call, so conversions always match the current size;
        ' no cached value exists to invalidate on resize.
        Return VelratoMarbleSketchRenderer.BodyBounds(
            New RectangleF(0, 0, ClientSize.Width, ClientSize.Height),
            _length, _width, Nothing)
    End Function

    Public Function CmToPx(ByVal xCm As Double, ByVal yCm As Double) As PointF
        Return VelratoMarbleSketchMarkupPainter.CmToPixel(
            BodyRect(), _length, _width, CSng(xCm), CSng(yCm))
    End Function

    Private Shared Function Num(ByVal v As Double) As String
        Return VelratoMarbleSketchMarkup.FormatCm(v)
    End Function

    ''' <summary>
    ''' Hint holds the Arabic position description from Describe, shown in status messages.
    ''' </summary>
    Private Class SnapResult
        Public Cm As PointF
        Public Hint As String
    End Class

    ''' <summary>التقاط نقطة المؤشر إلى إحداثيات داخل القطعة (سم): الزوايا أولًا، ثم منتصفات
    ''' الأضلاع، ثم الحواف، وإلا أقرب مضاعف لـ GridCm. يُرجع الإحداثيات ووصفًا
    ''' بالعربية؛ ويُرجع Nothing إن كان المؤشر بعيدًا عن القطعة.</summary>
    Private Function SnapAt(ByVal px As PointF) As SnapResult
        ' A degenerate piece yields Nothing, which callers treat like a pointer outside the piece.
        If _length <= 0 OrElse _width <= 0 Then Return Nothing
        Dim b As RectangleF = BodyRect()
        ' Accepts points up to 14 px outside the body, so edges and corners can be grabbed from
        ' just outside.
        If Not RectangleF.Inflate(b, 14, 14).Contains(px) Then Return Nothing
        Dim lm As Double = CDbl(_length), wm As Double = CDbl(_width)
        ' Pixels per cm on each axis. Example: a body 400 px wide for a 200 cm length gives sx 2,
        ' so a pointer 101 px right of the body's left edge maps to 50.5 cm.
        Dim sx As Single = b.Width / CSng(lm), sy As Single = b.Height / CSng(wm)
        ' Clamped to the piece, so points in the 14 px margin land on the edge instead of outside
        ' it.
        Dim xC As Double = Math.Max(0.0, Math.Min(lm, (px.X - b.Left) / sx))
        Dim yC As Double = Math.Max(0.0, Math.Min(wm, (px.Y - b.Top) / sy))
        Dim atXEdge As Boolean = False, atYEdge As Boolean = False

        ' الزوايا أولًا (ضمن 9 بكسل)
        Dim corners() As PointF = {
            New PointF(0, 0), New PointF(CSng(lm), 0),
            New PointF(0, CSng(wm)), New PointF(CSng(lm), CSng(wm))}
        ' Corners use a 9 px radius and are checked first, so near a corner both axes lock
        ' together before midpoint or edge snapping can apply.
        For Each c In corners
            Dim cp As PointF = VelratoMarbleSketchMarkupPainter.CmToPixel(b, _length, _width, c.X, c.Y)
            If Distance(px, cp) <= 9.0F Then Return Make(c.X, c.Y)
        Next

        ' ─── أماكن مهمة: منتصفات الأضلاع (ضمن 8 بكسل) ───
        ' نقاط استراتيجية لبدايات الخطوط فوق القطعة: منتصف كل ضلع.
        Dim importantPoints() As PointF = {
            New PointF(CSng(lm / 2.0), 0), ' منتصف الضلع العلوي
            New PointF(CSng(lm / 2.0), CSng(wm)), ' منتصف الضلع السفلي
            New PointF(0, CSng(wm / 2.0)), ' منتصف الضلع الأيسر
            New PointF(CSng(lm), CSng(wm / 2.0))} ' منتصف الضلع الأيمن
        ' Midpoints come second, so a point within 8 px of a midpoint returns it exactly rather
        ' than a grid-rounded neighbour.
        For Each ip In importantPoints
            Dim ipc As PointF = VelratoMarbleSketchMarkupPainter.CmToPixel(b, _length, _width, ip.X, ip.Y)
            If Distance(px, ipc) <= 8.0F Then Return Make(ip.X, ip.Y)
        Next

        ' التقاط الحواف: ضمن 8 بكسل من الحافة يُثبَّت المحور عليها
        If Math.Abs(px.Y - b.Top) <= 8.0F Then
            yC = 0.0 : atYEdge = True
        End If
        If Math.Abs(px.Y - b.Bottom) <= 8.0F Then
            yC = wm : atYEdge = True
        End If
        If Math.Abs(px.X - b.Left) <= 8.0F Then
            xC = 0.0 : atXEdge = True
        End If
        If Math.Abs(px.X - b.Right) <= 8.0F Then
            xC = lm : atXEdge = True
        End If
        ' استخدم نقاط الشبكة العادية على المحور الذي لم يُلتقط على حافة
        If Not atXEdge Then xC = Math.Max(0.0, Math.Min(lm, Math.Round(xC / GridCm) * GridCm))
        If Not atYEdge Then yC = Math.Max(0.0, Math.Min(wm, Math.Round(yC / GridCm) * GridCm))
        Return Make(xC, yC)
    End Function

    Private Function Make(ByVal x As Double, ByVal y As Double) As SnapResult
        ' Packs the snapped point, converted to Single, with its Describe hint.
        Return New SnapResult With {.Cm = New PointF(CSng(x), CSng(y)), .Hint = Describe(x, y)}
    End Function

    Private Shared Function Distance(ByVal a As PointF, ByVal b As PointF) As Single
        Return CSng(Math.Sqrt((a.X - b.X) * (a.X - b.X) + (a.Y - b.Y) * (a.Y - b.Y)))
    End Function

    ''' <summary>
    ''' Gives a corner name when both axes sit on edges. Otherwise it gives distances from the
    ''' nearer edge on each axis. Example: length 200 and x 150 gives dx 50, measured from the right
    ''' edge.
    ''' </summary>
    Private Function Describe(ByVal x As Double, ByVal y As Double) As String
        Dim lm As Double = CDbl(_length), wm As Double = CDbl(_width)
        ' A 0.001 tolerance absorbs the Single-to-Double conversion of snapped coordinates that
        ' were exactly on an edge.
        Dim onLeft As Boolean = x < 0.001, onRight As Boolean = x > lm - 0.001
        Dim onTop As Boolean = y < 0.001, onBottom As Boolean = y > wm - 0.001
        If (onLeft OrElse onRight) AndAlso (onTop OrElse onBottom) Then
            Return "على الزاوية " & If(onTop, "العليا", "السفلى") & " " & If(onLeft, "اليسرى", "اليمنى")
        End If
        ' An exact half-way point is measured from the left or top, because of <=.
        Dim dx As Double = If(x <= lm / 2, x, lm - x)
        Dim dy As Double = If(y <= wm / 2, y, wm - y)
        Dim sideX As String = Num(dx) & " سم من الحافة " & If(x <= lm / 2, "اليسرى", "اليمنى")
        Dim sideY As String = Num(dy) & " سم من الحافة " & If(y <= wm / 2, "العليا", "السفلى")
        If onTop OrElse onBottom Then Return "على الحافة " & If(onTop, "العليا", "السفلى") & " · " & sideX
        If onLeft OrElse onRight Then Return "على الحافة " & If(onLeft, "اليسرى", "اليمنى") & " · " & sideY
        Return sideX & " · " & sideY
    End Function

    ''' <summary>تقويم الخط: إن كان الاتجاه على الشاشة قريبًا من الأفقي أو العمودي (أقل من 5 درجات) تُثبَّت النقطة الثانية على محور الأولى.</summary>
    Private Function Straighten(ByVal first As PointF, ByVal second As PointF) As PointF
        Dim b As RectangleF = BodyRect()
        Dim sx As Single = b.Width / CSng(_length), sy As Single = b.Height / CSng(_width)
        ' The angle is measured in screen pixels, not cm, so unequal axis scales are taken into
        ' account and the 5° tolerance matches what the user sees.
        Dim dxPx As Single = (second.X - first.X) * sx, dyPx As Single = (second.Y - first.Y) * sy
        ' Identical points return unchanged; Atan2(0, 0) gives 0 and would otherwise count as
        ' horizontal.
        If Math.Abs(dxPx) < 0.01F AndAlso Math.Abs(dyPx) < 0.01F Then Return second
        ' Absolute components fold all four directions into 0–90°. Example: dx 100 px and dy 6 px
        ' give about 3.4°, so the line is horizontal and the second point takes the first point's
        ' Y.
        Dim angle As Double = Math.Atan2(Math.Abs(dyPx), Math.Abs(dxPx)) * 180.0 / Math.PI
        If angle < 5.0 Then Return New PointF(second.X, first.Y) ' أفقي
        If angle > 85.0 Then Return New PointF(first.X, second.Y) ' عمودي
        Return second
    End Function

    ''' <summary>تحويل نقطة (سم) إلى نقطة ملاحظة.</summary>
    Private Function PointOf(ByVal cm As PointF) As VelratoMarbleSketchPoint
        Return VelratoMarbleSketchPoint.FromCm(cm.X, cm.Y, CDbl(_length), CDbl(_width))
    End Function

    ' ═══════════════════════════════════ معالجة المؤشر
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        If e.Button <> MouseButtons.Left Then Return
        ' Taking focus lets ProcessCmdKey handle arrows, Delete and Escape afterwards.
        Focus()
        PointerDown(e.Location)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        PointerMove(e.Location, e.Button = MouseButtons.Left)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        If e.Button <> MouseButtons.Left Then Return
        PointerUp(e.Location)
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        MyBase.OnMouseLeave(e)
        If _hoverValid Then _hoverValid = False : Invalidate()
    End Sub

    ''' <summary>نقرة مباشرة بإحداثيات سم (للاختبار البرمجي).</summary>
    Public Sub ClickCm(ByVal xCm As Double, ByVal yCm As Double)
        ' Down and up at the same pixel, so zero movement never triggers drag completion. With a
        ' two-click tool the first call starts a shape and a second ClickCm completes it.
        Dim px As PointF = CmToPx(xCm, yCm)
        PointerDown(px)
        PointerUp(px)
    End Sub

    ''' <summary>بدء تفاعل النقر (ضغط الزر الأيسر).</summary>
    Public Sub PointerDown(ByVal px As PointF)
        If _length <= 0 OrElse _width <= 0 Then Return
        ' Selection-only path that never starts a drag, so shapes cannot be moved here.
        If _readOnly OrElse _markup.IsNewerVersion Then
            ' في وضع القراءة أو الإصدار الأحدث: التحديد فقط.
            If _tool = SilaMarbleSketchTool.SelectShape Then
                SelectedIndex = HitIndex(px)
            End If
            Return
        End If
        Select Case _tool
            Case SilaMarbleSketchTool.SelectShape
                Dim hit As Integer = HitIndex(px)
                SelectedIndex = hit
                If hit >= 0 Then
                    ' The drag starts armed, but PointerMove pushes undo only on the first actual
                    ' move.
                    _dragging = True : _dragUndoPushed = False : _dragLastCm = ToCm(px)
                End If
                ' النقر في الفراغ يلغي التحديد.
            Case SilaMarbleSketchTool.Line, SilaMarbleSketchTool.Dimension,
                 SilaMarbleSketchTool.Rectangle, SilaMarbleSketchTool.Ellipse
                Dim r As SnapResult = SnapAt(px)
                If r Is Nothing Then
                    RaiseStatus("انقر داخل القطعة أو على حافتها.") : Return
                End If
                ' The first click stores the start. A second click, or a release after dragging
                ' past SnapPx, calls CompleteShape.
                If Not _pending Then
                    _pending = True : _pendingCm = r.Cm : _pendingDownPx = px
                    _hoverCm = r.Cm : _hoverValid = True
                    RaiseStatus(r.Hint & " — انقر النقطة الثانية.")
                    Invalidate()
                Else
                    CompleteShape(r.Cm)
                End If
            Case SilaMarbleSketchTool.Text
                Dim r As SnapResult = SnapAt(px)
                If r Is Nothing Then
                    RaiseStatus("انقر داخل القطعة.") : Return
                End If
                If Not _markup.CanAddShape Then
                    RaiseStatus("وصلت إلى الحد الأعلى للملاحظات.") : Return
                End If
                ' The snapshot precedes pruning, so one undo restores both the removed empty texts
                ' and the state before the new one.
                PushUndo()
                ' Other empty texts are pruned, so at most the new one stays empty.
                PruneEmptyTextExcept(-1)
                ' The new text starts empty and selected. If it stays empty, a later selection
                ' change or ResultJson removes it.
                _markup.Shapes.Add(New VelratoMarbleSketchShape With {.Kind = "text", .A = PointOf(r.Cm), .Text = ""})
                AfterAdd(_markup.Shapes.Count - 1)
            Case SilaMarbleSketchTool.Corner
                ToggleCorner(px)
            Case SilaMarbleSketchTool.FreeDraw
                ' Free drawing uses the same 14 px margin as SnapAt, but samples are clamped
                ' rather than snapped.
                If Not RectangleF.Inflate(BodyRect(), 14, 14).Contains(px) Then
                    RaiseStatus("ابدأ الرسم الحر من داخل القطعة.") : Return
                End If
                If Not _markup.CanAddShape Then
                    RaiseStatus("وصلت إلى الحد الأعلى للملاحظات.") : Return
                End If
                _freeDrawing = True : _hoverValid = False
                ' The press point becomes the first sample, so any drag produces at least two
                ' points.
                _freePoints.Clear() : _freePoints.Add(FreeCm(px)) : _freeLastPx = px
                RaiseStatus("ارسم بحرية ثم اترك الزر.") : Invalidate()
        End Select
    End Sub

    ''' <summary>يحوّل نقطة المؤشر إلى سم، محصورة داخل القطعة ومقرّبة.</summary>
    Private Function FreeCm(ByVal px As PointF) As PointF
        ' Example: length 100 and a pointer mapping to x 103.7 clamps to 100 before RoundCm.
        Dim c As PointF = ToCm(px)
        Return New PointF(CSng(VelratoMarbleSketchMarkup.RoundCm(
            Math.Max(0, Math.Min(CDbl(_length), CDbl(c.X))))),
            CSng(VelratoMarbleSketchMarkup.RoundCm(
            Math.Max(0, Math.Min(CDbl(_width), CDbl(c.Y))))))
    End Function

    Private Sub FinishFreeDrawing()
        _freeDrawing = False
        Dim cm As New List(Of VelratoMarbleSketchPoint)
        ' Points are copied as plain cm values, without the edge anchoring that PointOf applies to
        ' other shapes.
        For Each p In _freePoints : cm.Add(New VelratoMarbleSketchPoint With {.X = p.X, .Y = p.Y}) : Next
        _freePoints.Clear()
        ' A press and release without movement gives one point and is rejected; CanAddShape is
        ' checked again at release.
        If cm.Count < 2 OrElse Not _markup.CanAddShape Then
            RaiseStatus("الرسم الحر قصير؛ اضغط واسحب لترسم.") : Invalidate() : Return
        End If
        PushUndo()
        PruneEmptyTextExcept(-1)
        ' The collected path, up to 1200 samples, passes through ThinPoints with 300 as its
        ' argument before being stored.
        _markup.Shapes.Add(New VelratoMarbleSketchShape With {.Kind = "free", .Points = VelratoMarbleSketchMarkup.ThinPoints(cm, 300)})
        AfterAdd(_markup.Shapes.Count - 1)
    End Sub

    ''' <summary>حركة مؤشر (مع السحب إن كان الزر مضغوطًا).</summary>
    ''' <param name="leftDown">True إذا كان الزر الأيسر مضغوطًا خلال الحركة.</param>
    Public Sub PointerMove(ByVal px As PointF, ByVal leftDown As Boolean)
        If _length <= 0 OrElse _width <= 0 Then Return
        If _freeDrawing Then
            If leftDown AndAlso Distance(px, _freeLastPx) >= FreeMinStepPx Then
                ' Beyond 1200 samples, further motion is ignored, but _freeLastPx still advances
                ' and the preview still repaints.
                If _freePoints.Count < 1200 Then _freePoints.Add(FreeCm(px))
                _freeLastPx = px : Invalidate()
            End If
            Return
        End If
        If _dragging AndAlso leftDown AndAlso SelectedShape IsNot Nothing Then
            ' The pointer is snapped to the grid, then the difference from the last applied
            ' position is rounded again to whole steps. Example: last position 10.2 raw and
            ' pointer snapping to 10.5 gives dx 0.3, so nothing moves; from 10.0 it moves 0.5 cm
            ' and the last position becomes 10.5.
            Dim cm As PointF = SnapDelta(ToCm(px))
            Dim dx As Single = cm.X - _dragLastCm.X, dy As Single = cm.Y - _dragLastCm.Y
            If Math.Abs(dx) >= GridCm OrElse Math.Abs(dy) >= GridCm Then
                Dim sdx As Double = Math.Round(dx / GridCm) * GridCm
                Dim sdy As Double = Math.Round(dy / GridCm) * GridCm
                If Not _dragUndoPushed Then PushUndo() : _dragUndoPushed = True
                SelectedShape.MoveBy(sdx, sdy, CDbl(_length), CDbl(_width))
                _dragLastCm = New PointF(CSng(_dragLastCm.X + sdx), CSng(_dragLastCm.Y + sdy))
                Changed()
            End If
            Return
        End If
        ' المعاينة
        If _tool = SilaMarbleSketchTool.SelectShape OrElse _tool = SilaMarbleSketchTool.Corner Then
            ' لا معاينة هنا؛ فقط تغيير المؤشر فوق الملاحظات القابلة للسحب.
            If _tool = SilaMarbleSketchTool.SelectShape Then
                Dim hit As Integer = HitIndex(px)
                Cursor = If(hit >= 0, Cursors.SizeAll, Cursors.Default)
            End If
            Return
        End If
        Dim snap As SnapResult = SnapAt(px)
        If snap Is Nothing Then
            If _hoverValid Then _hoverValid = False : Invalidate()
        Else
            Dim pt As PointF = snap.Cm
            ' The preview applies the same straightening CompleteShape uses, so the dashed line
            ' shows the final result.
            If _pending AndAlso (_tool = SilaMarbleSketchTool.Line OrElse _tool = SilaMarbleSketchTool.Dimension) Then
                pt = Straighten(_pendingCm, pt)
            End If
            _hoverCm = pt : _hoverValid = True
            ' Status reports the straightened point, not the raw snapped one.
            RaiseStatus(Describe(pt.X, pt.Y))
            Invalidate()
        End If
    End Sub

    ''' <summary>رفع زر المؤشر.</summary>
    Public Sub PointerUp(ByVal px As PointF)
        ' A drag ends on release, whichever tool is active.
        _dragging = False
        If _freeDrawing Then
            ' أضف نقطة الرفع إن ابتعدت عن آخر نقطة مسجلة.
            If Distance(px, _freeLastPx) >= 1 Then _freePoints.Add(FreeCm(px))
            FinishFreeDrawing()
        ElseIf _pending AndAlso Distance(px, _pendingDownPx) > SnapPx AndAlso _tool <> SilaMarbleSketchTool.SelectShape Then
            ' السحب بعد النقرة الأولى يُكمل الشكل عند رفع الزر.
            Dim r As SnapResult = SnapAt(px)
            ' A release outside the snap zone leaves the shape pending, waiting for another click.
            If r IsNot Nothing Then CompleteShape(r.Cm)
        End If
    End Sub

    ' ─── دوال مساعدة ───
    Private Function ToCm(ByVal px As PointF) As PointF
        Return VelratoMarbleSketchMarkupPainter.PixelToCm(BodyRect(), _length, _width, px)
    End Function

    Private Function SnapDelta(ByVal cm As PointF) As PointF
        ' Rounds each axis to the nearest 0.5 cm; exact halves round to even.
        Return New PointF(CSng(Math.Round(cm.X / GridCm) * GridCm),
                          CSng(Math.Round(cm.Y / GridCm) * GridCm))
    End Function

    Private Function HitIndex(ByVal px As PointF) As Integer
        ' Hit testing runs through the shared painter with a 7 px tolerance, so selection matches
        ' the drawn geometry.
        Return VelratoMarbleSketchMarkupPainter.HitTest(BodyRect(), _length, _width, _markup, px, 7.0F)
    End Function

    Private Sub CompleteShape(ByVal secondCm As PointF)
        ' Pending is cleared first, so every rejection below also ends the gesture and the user
        ' starts over.
        Dim startCm As PointF = _pendingCm, tool As SilaMarbleSketchTool = _tool
        _pending = False : _hoverValid = False
        If Not _markup.CanAddShape Then
            RaiseStatus("وصلت إلى الحد الأعلى للملاحظات.") : Invalidate() : Return
        End If
        Dim shape As VelratoMarbleSketchShape
        If tool = SilaMarbleSketchTool.Line OrElse tool = SilaMarbleSketchTool.Dimension Then
            ' Straightened again because the second point can come from a click or release whose
            ' position never went through the preview.
            secondCm = Straighten(startCm, secondCm)
            If Math.Abs(secondCm.X - startCm.X) < 0.01F AndAlso
               Math.Abs(secondCm.Y - startCm.Y) < 0.01F Then
                RaiseStatus("النقطتان متطابقتان؛ اختر نقطة ثانية.") : Invalidate() : Return
            End If
            ' Dimension becomes a solid line with two arrows; a plain Line is dashed by default.
            shape = New VelratoMarbleSketchShape With {
                .Kind = "line",
                .A = PointOf(startCm), .B = PointOf(secondCm),
                .Arrows = If(tool = SilaMarbleSketchTool.Dimension, 2, 0),
                .Dashed = tool = SilaMarbleSketchTool.Line}
        Else
            ' Normalized to the top-left corner plus a positive size, so either diagonal works.
            ' Example: start (30, 20) and end (10, 5) give A (10, 5), width 20, height 15.
            Dim x As Single = Math.Min(startCm.X, secondCm.X), y As Single = Math.Min(startCm.Y, secondCm.Y)
            Dim dx As Single = Math.Abs(secondCm.X - startCm.X), dy As Single = Math.Abs(secondCm.Y - startCm.Y)
            ' Shapes thinner than one grid step on either axis are rejected, so a drag along one
            ' row cannot make a zero-height rectangle.
            If dx < GridCm OrElse dy < GridCm Then
                RaiseStatus("اسحب أو انقر زاويتين متقابلتين لرسم الشكل.") : Invalidate() : Return
            End If
            shape = New VelratoMarbleSketchShape With {
                .Kind = If(tool = SilaMarbleSketchTool.Ellipse, "ellipse", "rect"),
                .A = New VelratoMarbleSketchPoint With {
                    .X = VelratoMarbleSketchMarkup.RoundCm(x),
                    .Y = VelratoMarbleSketchMarkup.RoundCm(y)},
                .Width = VelratoMarbleSketchMarkup.RoundCm(dx),
                .Height = VelratoMarbleSketchMarkup.RoundCm(dy)}
        End If
        ' Order matters: snapshot, prune, append, then AfterAdd uses the final count, since
        ' pruning may shift indices.
        PushUndo() : PruneEmptyTextExcept(-1) : _markup.Shapes.Add(shape) : AfterAdd(_markup.Shapes.Count - 1)
    End Sub

    Private Sub AfterAdd(ByVal index As Integer)
        ' Selection is set through the field, not the property, so the new shape (possibly an
        ' empty text) is not pruned.
        Me._selected = index
        ' Disarmed because PushUndo already ran for the add, so typing the new text folds into
        ' that step.
        _textUndoArmed = False
        Changed()
        RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        RaiseEvent ShapeAdded(Me, New VelratoMarbleSketchShapeEventArgs(index, _markup.Shapes(index).Kind))
    End Sub

    Private Sub ToggleCorner(ByVal px As PointF)
        Dim b As RectangleF = BodyRect()
        Dim idx() As String = {"tl", "tr", "bl", "br"}
        Dim pts() As PointF = {New PointF(b.Left, b.Top), New PointF(b.Right, b.Top),
                               New PointF(b.Left, b.Bottom), New PointF(b.Right, b.Bottom)}
        ' Finds the nearest body corner in pixels, in the order tl, tr, bl, br; ties keep the
        ' earlier corner.
        Dim best As Integer = -1, dist As Single = Single.MaxValue
        For i As Integer = 0 To 3
            Dim d As Single = Distance(px, pts(i))
            If d < dist Then dist = d : best = i
        Next
        ' The click zone is 35% of the shorter body side, but at least 60 px. Example: 400×200
        ' gives 70 px; 100×80 gives 28, raised to 60.
        Dim maxZone As Single = Math.Max(60.0F, Math.Min(b.Width, b.Height) * 0.35F)
        If best < 0 OrElse dist > maxZone Then
            RaiseStatus("انقر قرب إحدى زوايا القطعة.") : Return
        End If
        Dim corner As String = idx(best)
        ' Each corner holds at most one curved-corner shape, so clicking a corner that already has
        ' one removes it instead.
        Dim found As Integer = _markup.Shapes.FindIndex(
            Function(s) s.Kind = "corner" AndAlso s.Corner = corner)
        If found >= 0 Then
            ' Selection is cleared after removal because indices after the removed shape shift.
            PushUndo() : _markup.Shapes.RemoveAt(found)
            _selected = -1 : Changed()
            RaiseEvent SelectionChanged(Me, EventArgs.Empty)
            RaiseStatus("أُزيلت الزاوية المنحنية.") : Return
        End If
        If Not _markup.CanAddShape Then
            RaiseStatus("وصلت إلى الحد الأعلى للملاحظات.") : Return
        End If
        PushUndo() : PruneEmptyTextExcept(-1)
        ' The default radius follows the same clamp, round and 0.1 cm floor as SetSelectedRadius.
        Dim radiusCm As Double = VelratoMarbleSketchMarkup.ClampRadius(DefaultCornerRadiusCm, _length, _width)
        radiusCm = VelratoMarbleSketchMarkup.RoundCm(radiusCm)
        If radiusCm < 0.1 Then radiusCm = 0.1
        _markup.Shapes.Add(New VelratoMarbleSketchShape With {.Kind = "corner", .Corner = corner, .Radius = radiusCm})
        AfterAdd(_markup.Shapes.Count - 1)
    End Sub

    Private Sub RaiseStatus(ByVal text As String)
        RaiseEvent StatusChanged(Me, New VelratoMarbleSketchStatusEventArgs(text))
    End Sub

    Private Shared Function ToolHint(ByVal tool As SilaMarbleSketchTool) As String
        Select Case tool
            Case SilaMarbleSketchTool.Line : Return "خط: انقر نقطة البداية ثم نقطة النهاية."
            Case SilaMarbleSketchTool.Dimension : Return "سهم قياس: انقر نقطة البداية ثم نقطة النهاية."
            Case SilaMarbleSketchTool.Text : Return "نص: انقر المكان ثم اكتب."
            Case SilaMarbleSketchTool.Rectangle : Return "مستطيل: انقر أو اسحب بين زاويتين."
            Case SilaMarbleSketchTool.Ellipse : Return "دائرة: انقر أو اسحب بين زاويتين."
            Case SilaMarbleSketchTool.Corner : Return "زاوية منحنية: انقر قرب الزاوية، وانقر عليها ثانية لإزالتها."
            Case SilaMarbleSketchTool.FreeDraw : Return "رسم حر: اضغط واسحب على الرسم لترسم بحرية."
            Case Else : Return "تحديد: انقر ملاحظة لاختيارها، واسحبها لتحريكها."
        End Select
    End Function

    ' ═══════════════════════════════════ الرسم
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim g As Graphics = e.Graphics
        g.SmoothingMode = SmoothingMode.AntiAlias
        Dim bg As Color = VelratoWorkspaceThemeHelper.WindowColor
        g.Clear(bg)
        ' With no piece size, only the background is painted.
        If _length <= 0 OrElse _width <= 0 Then Return
        Dim body As RectangleF = BodyRect()
        ' The body is filled with the window colour tinted 4% toward the primary colour.
        Dim fill As Color = VelratoWorkspaceThemeHelper.Blend(bg, VelratoWorkspaceThemeHelper.PrimaryColor, 0.04F)
        Using brush As New SolidBrush(fill)
            g.FillRectangle(brush, body)
        End Using
        ' حدود القطعة: الحواف الأربع (المحددة في _edges أعرض).
        DrawEdge(g, SilaMarbleEdges.LengthOne, New PointF(body.Left, body.Top), New PointF(body.Right, body.Top))
        DrawEdge(g, SilaMarbleEdges.LengthTwo, New PointF(body.Left, body.Bottom), New PointF(body.Right, body.Bottom))
        DrawEdge(g, SilaMarbleEdges.WidthOne, New PointF(body.Left, body.Top), New PointF(body.Left, body.Bottom))
        DrawEdge(g, SilaMarbleEdges.WidthTwo, New PointF(body.Right, body.Top), New PointF(body.Right, body.Bottom))
        ' القياسات الخارجية وعدد القطع.
        Using brush As New SolidBrush(VelratoWorkspaceThemeHelper.WindowTextColor),
              sf As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center,
                                           .FormatFlags = StringFormatFlags.DirectionRightToLeft}
            ' Invariant culture keeps a dot as the decimal separator in any locale; "0.###" drops
            ' trailing zeros, so 120.50 prints as 120.5.
            g.DrawString("ط · " & _length.ToString("0.###", CultureInfo.InvariantCulture) & " سم",
                         Font, brush, New RectangleF(body.Left - 25, body.Top - 30, body.Width + 50, 25), sf)
            g.DrawString("ط", Font, brush, New RectangleF(body.Left, body.Bottom + 7, body.Width, 24), sf)
            g.DrawString("ع" & Environment.NewLine & _width.ToString("0.###", CultureInfo.InvariantCulture) & " سم",
                         Font, brush, New RectangleF(2, body.Top, Math.Max(55, body.Left - 10), body.Height), sf)
            ' The right label's width is taken from the space left after the body, but never less
            ' than 55 px.
            g.DrawString("ع" & Environment.NewLine & _width.ToString("0.###", CultureInfo.InvariantCulture) & " سم",
                Font, brush, New RectangleF(body.Right + 10, body.Top, Math.Max(55, ClientSize.Width - body.Right - 12), body.Height), sf)
            g.DrawString(_pieceCount.ToString("0.###", CultureInfo.InvariantCulture) & " قطعة", Font, brush, body, sf)
        End Using

        ' الملاحظات بنفس رسّام الطباعة (الوضع التلقائي ما لم يُفرَض الترقيم).
        Dim labels As SilaMarbleSketchLabelMode = If(_forceNumbered, SilaMarbleSketchLabelMode.Numbered, VelratoMarbleSketchMarkupPainter.AutoLabelMode(body.Width))
        ' Both the notes and the handles and preview below use this one resolved ink colour.
        Dim ink As Color = InkColor
        ' Passes the selected index and a 1.6 stroke width, the same width used for the live
        ' free-draw preview.
        VelratoMarbleSketchMarkupPainter.Draw(g, body, _length, _width, _markup, ink, bg, Font, labels, _selected, 1.6F, False)
        ' Drawn after the notes, so handles and preview appear on top of them.
        DrawHandlesAndPreview(g, body, bg, ink)

        ' The focus rectangle is inset 3 px, with its size kept at least 1 so a tiny control still
        ' paints.
        If Focused Then ControlPaint.DrawFocusRectangle(g, New Rectangle(3, 3, Math.Max(1, Width - 6), Math.Max(1, Height - 6)), VelratoWorkspaceThemeHelper.WindowTextColor, bg)
    End Sub

    ''' <summary>مقابض تحديد الشكل المحدد + معاينة الرسم الجاري.</summary>
    Private Sub DrawHandlesAndPreview(ByVal g As Graphics, ByVal body As RectangleF, ByVal background As Color, ByVal noteInk As Color)
        ' Bounds are rechecked because _selected may be out of range for the current shapes.
        If _selected >= 0 AndAlso _selected < _markup.Shapes.Count Then
            Using brush As New SolidBrush(background), pen As New Pen(noteInk, 1.5F)
                For Each h In VelratoMarbleSketchMarkupPainter.ShapeHandles(body, _length, _width, _markup.Shapes(_selected))
                    ' 7×7 squares centred on each handle, filled with the background so they stand
                    ' out over the stroke beneath.
                    g.FillRectangle(brush, h.X - 3.5F, h.Y - 3.5F, 7, 7)
                    g.DrawRectangle(pen, h.X - 3.5F, h.Y - 3.5F, 7, 7)
                Next
            End Using
        End If
        ' الرسم الحر الجاري: مسار المعاينة.
        If _freeDrawing AndAlso _freePoints.Count >= 2 Then
            ' Each cm sample is converted with the current BodyRect, so the preview follows a
            ' resize during the drag.
            Dim pl As New List(Of PointF)(_freePoints.Count)
            For Each c In _freePoints
                pl.Add(VelratoMarbleSketchMarkupPainter.CmToPixel(body, _length, _width, c.X, c.Y))
            Next
            Using p As New Pen(noteInk, 1.6F) With {.LineJoin = LineJoin.Round, .StartCap = LineCap.Round, .EndCap = LineCap.Round}
                g.DrawLines(p, pl.ToArray())
            End Using
        End If
        ' The preview is hidden for Select and Corner tools and whenever Editable is false.
        If _hoverValid AndAlso _tool <> SilaMarbleSketchTool.SelectShape AndAlso _tool <> SilaMarbleSketchTool.Corner AndAlso Editable() Then
            Dim hp As PointF = VelratoMarbleSketchMarkupPainter.CmToPixel(body, _length, _width, _hoverCm.X, _hoverCm.Y)
            Using pen As New Pen(noteInk, 1.4F) With {.DashStyle = DashStyle.Dash}
                ' Before the first click only the hover ring shows; after it, a dashed line or box
                ' runs to the pointer.
                If _pending Then
                    Dim sp As PointF = VelratoMarbleSketchMarkupPainter.CmToPixel(body, _length, _width, _pendingCm.X, _pendingCm.Y)
                    If _tool = SilaMarbleSketchTool.Line OrElse _tool = SilaMarbleSketchTool.Dimension Then
                        g.DrawLine(pen, sp, hp)
                    Else
                        ' Min/max gives a positive rectangle when dragging up or left, matching
                        ' CompleteShape's normalization.
                        Dim r As RectangleF = RectangleF.FromLTRB(Math.Min(sp.X, hp.X), Math.Min(sp.Y, hp.Y),
                                                                   Math.Max(sp.X, hp.X), Math.Max(sp.Y, hp.Y))
                        If _tool = SilaMarbleSketchTool.Ellipse Then g.DrawEllipse(pen, r) Else g.DrawRectangle(pen, r.X, r.Y, r.Width, r.Height)
                    End If
                End If
            End Using
            Using pen2 As New Pen(noteInk, 1.6F)
                ' A 10 px ring marks the snapped point.
                g.DrawEllipse(pen2, hp.X - 5, hp.Y - 5, 10, 10)
            End Using
        End If
    End Sub

    Private Sub DrawEdge(ByVal g As Graphics, ByVal edge As SilaMarbleEdges, ByVal first As PointF, ByVal last As PointF)
        ' An edge is drawn highlighted when all bits of its flag are present in _edges.
        Dim inactive As Boolean = (_edges And edge) = edge
        Dim color As Color = If(inactive, VelratoWorkspaceThemeHelper.PrimaryColor, VelratoWorkspaceThemeHelper.BorderColor)
        ' Highlighted edges are 6 px in the primary colour; the others are 2 px in the border
        ' colour.
        Using pen As New Pen(color, If(inactive, 6, 2))
            pen.StartCap = LineCap.Round
            pen.EndCap = LineCap.Round
            g.DrawLine(pen, first, last)
        End Using
    End Sub

    Private Sub ThemeChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' The guard stops a skin change arriving during teardown from invalidating a disposed
        ' control.
        If Not IsDisposed AndAlso Not Disposing Then Invalidate()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Detaching here releases the control from the shared look-and-feel event so it can be
        ' collected.
        If disposing Then RemoveHandler UserLookAndFeel.Default.StyleChanged, AddressOf ThemeChanged
        MyBase.Dispose(disposing)
    End Sub
End Class
