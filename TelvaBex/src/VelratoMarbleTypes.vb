' Draws an interactive sketch of a rectangular marble piece in which each of the four edges can be
' toggled by mouse click or arrow key, and defines the palette of colors and sizes used to draw
' such a sketch on screen or for print. The control stores the length, width, piece count,
' selected edges, hovered edge and a markup string, and it repaints whenever any of them changes.
' VelratoMarbleSketchRenderer.Draw does the drawing and returns the body rectangle. The control
' keeps that rectangle from the last paint and uses it for all hit testing, so clicks only map to
' edges once the control has painted. A real change in selection raises EdgesChanged, and a
' double-click inside the body but away from the edges raises BodyDoubleClicked.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraEditors

Public Class VelratoMarbleEdgeControl
    Inherits XtraUserControl

    ''' <summary>
    ''' These defaults match the DefaultValue attributes on the properties, so the designer does not
    ''' serialize them when they are unchanged.
    ''' </summary>
    Private _lengthCm As Decimal = 100D
    Private _widthCm As Decimal = 60D
    Private _pieceCount As Decimal = 1D
    ''' <summary>
    ''' Only the four edge flags ever reach this field, because the SelectedEdges setter masks off
    ''' every other bit. _hover comes from HitEdge, so it holds at most one edge.
    ''' </summary>
    Private _edges As SilaMarbleEdges
    Private _hover As SilaMarbleEdges
    ''' <summary>
    ''' Holds the body rectangle in client pixels from the last paint. It is empty before the first
    ''' paint, and while it is empty HitEdge always reports None.
    ''' </summary>
    Private _body As RectangleF
    Private _markup As String

    Public Event EdgesChanged As EventHandler
    Public Event BodyDoubleClicked As EventHandler

    Public Sub New()
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
        ' The handler is attached to a shared, application-wide event so theme colors are re-read
        ' on the next paint. Dispose detaches it.
        AddHandler UserLookAndFeel.Default.StyleChanged, AddressOf ThemeChanged
    End Sub

    <DefaultValue(GetType(Decimal), "100")>
    Public Property LengthCm As Decimal
        Get
            Return _lengthCm
        End Get
        Set
            ' No validation happens here. SelectedLength treats non-positive or fractional input
            ' by returning zero.
            _lengthCm = Value
            Invalidate()
        End Set
    End Property

    <DefaultValue(GetType(Decimal), "60")>
    Public Property WidthCm As Decimal
        Get
            Return _widthCm
        End Get
        Set
            _widthCm = Value
            Invalidate()
        End Set
    End Property

    <DefaultValue(GetType(Decimal), "1")>
    Public Property PieceCount As Decimal
        Get
            Return _pieceCount
        End Get
        Set
            _pieceCount = Value
            Invalidate()
        End Set
    End Property

    <DefaultValue(0)>
    Public Property SelectedEdges As SilaMarbleEdges
        Get
            Return _edges
        End Get
        Set
            ' The mask discards stray bits. Assigning the current value again neither repaints nor
            ' raises EdgesChanged.
            Value = Value And (SilaMarbleEdges.LengthOne Or SilaMarbleEdges.LengthTwo Or SilaMarbleEdges.WidthOne Or SilaMarbleEdges.WidthTwo)
            If _edges <> Value Then
                _edges = Value
                Invalidate()
                RaiseEvent EdgesChanged(Me, EventArgs.Empty)
            End If
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property Markup As String
        Get
            Return _markup
        End Get
        Set
            ' Ordinal equality skips the repaint when identical text is assigned again.
            If Not String.Equals(_markup, Value, StringComparison.Ordinal) Then
                _markup = Value
                Invalidate()
            End If
        End Set
    End Property

    Public ReadOnly Property SelectedLength As Decimal
        Get
            ' Returns zero when any dimension is non-positive or the piece count is fractional.
            ' For example, PieceCount 2.5 gives 0 whatever edges are selected.
            If _lengthCm <= 0D OrElse _widthCm <= 0D OrElse _pieceCount <= 0D OrElse _pieceCount <> Decimal.Truncate(_pieceCount) Then Return 0D
            Return VelratoMarbleMath.EdgeLength(_lengthCm, _widthCm, _pieceCount, _edges)
        End Get
    End Property

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim g = e.Graphics
        g.SmoothingMode = SmoothingMode.AntiAlias
        ' Colors are read from the theme helper on every paint, so a theme change only needs
        ' Invalidate.
        g.Clear(VelratoWorkspaceThemeHelper.WindowColor)
        Dim palette As New VelratoMarbleSketchPalette() With {
            .Fill = VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, VelratoWorkspaceThemeHelper.PrimaryColor, 0.04F),
            .Line = VelratoWorkspaceThemeHelper.BorderColor,
            .Selected = VelratoWorkspaceThemeHelper.PrimaryColor,
            .Hover = VelratoWorkspaceThemeHelper.HotTrackedColor,
            .Text = VelratoWorkspaceThemeHelper.WindowTextColor,
            .LabelFont = Font,
            .NoteInk = VelratoWorkspaceThemeHelper.WarningColor,
            .NoteBackground = VelratoWorkspaceThemeHelper.WindowColor
        }
        ' The renderer gets the whole client area and returns the body rectangle, which HitEdge
        ' then relies on.
        _body = VelratoMarbleSketchRenderer.Draw(g, New RectangleF(0F, 0F, ClientSize.Width, ClientSize.Height), _lengthCm, _widthCm, _pieceCount, _edges, palette, _hover, Nothing, _markup)
        ' The focus rectangle is inset 3 pixels, and Math.Max keeps its size at least 1 on a very
        ' small control.
        If Focused Then ControlPaint.DrawFocusRectangle(g, New Rectangle(3, 3, Math.Max(1, Width - 6), Math.Max(1, Height - 6)), VelratoWorkspaceThemeHelper.WindowTextColor, VelratoWorkspaceThemeHelper.WindowColor)
    End Sub

    ''' <summary>
    ''' Tests a 12-pixel band around each side, and each band extends 12 pixels past the corners.
    ''' The top and bottom sides are checked first, so they win near a corner. For a body with Top
    ''' 50 and Left 100, the point (105, 58) is within 12 of both sides but returns LengthOne.
    ''' </summary>
    Private Function HitEdge(point As Point) As SilaMarbleEdges
        If _body.IsEmpty Then Return SilaMarbleEdges.None
        If point.X >= _body.Left - 12F AndAlso point.X <= _body.Right + 12F Then
            If Math.Abs(point.Y - _body.Top) <= 12F Then Return SilaMarbleEdges.LengthOne
            If Math.Abs(point.Y - _body.Bottom) <= 12F Then Return SilaMarbleEdges.LengthTwo
        End If
        If point.Y >= _body.Top - 12F AndAlso point.Y <= _body.Bottom + 12F Then
            If Math.Abs(point.X - _body.Left) <= 12F Then Return SilaMarbleEdges.WidthOne
            If Math.Abs(point.X - _body.Right) <= 12F Then Return SilaMarbleEdges.WidthTwo
        End If
        Return SilaMarbleEdges.None
    End Function

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        If e.Button <> MouseButtons.Left Then Return
        ' Taking focus here lets the arrow keys work next and shows the focus rectangle.
        Focus()
        Dim edge = HitEdge(e.Location)
        ' Xor toggles only the edge that was hit. Clicking a selected edge clears it and leaves
        ' the others unchanged.
        If edge <> SilaMarbleEdges.None Then SelectedEdges = _edges Xor edge
    End Sub

    Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
        MyBase.OnMouseDoubleClick(e)
        If e.Button <> MouseButtons.Left OrElse _body.IsEmpty Then Return
        ' The point must be inside the body and outside every edge band. A double-click on an edge
        ' therefore raises nothing here; its two mouse-downs toggle that edge twice.
        If HitEdge(e.Location) = SilaMarbleEdges.None AndAlso _body.Contains(e.Location) Then
            RaiseEvent BodyDoubleClicked(Me, EventArgs.Empty)
        End If
    End Sub

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        Dim hover = HitEdge(e.Location)
        ' The control repaints and swaps the cursor only when the hovered edge changes, not on
        ' every movement over the body.
        If hover = _hover Then Return
        _hover = hover
        Cursor = If(hover = SilaMarbleEdges.None, Cursors.Default, Cursors.Hand)
        Invalidate()
    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        MyBase.OnMouseLeave(e)
        ' Hover is cleared on leave; otherwise the last edge would stay highlighted.
        _hover = SilaMarbleEdges.None
        Cursor = Cursors.Default
        Invalidate()
    End Sub

    Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
        ' Claiming the arrow keys as input keys lets OnKeyDown receive them instead of focus
        ' navigation. Masking with KeyCode ignores modifiers, so Shift+Up also counts.
        If {Keys.Up, Keys.Down, Keys.Left, Keys.Right}.Contains(keyData And Keys.KeyCode) Then Return True
        Return MyBase.IsInputKey(keyData)
    End Function

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        MyBase.OnKeyDown(e)
        Dim edge = SilaMarbleEdges.None
        ' Up and Down map to the top and bottom sides, and Left and Right to the left and right
        ' sides, matching HitEdge. Each press toggles that edge.
        Select Case e.KeyCode
            Case Keys.Up
                edge = SilaMarbleEdges.LengthOne
            Case Keys.Down
                edge = SilaMarbleEdges.LengthTwo
            Case Keys.Left
                edge = SilaMarbleEdges.WidthOne
            Case Keys.Right
                edge = SilaMarbleEdges.WidthTwo
        End Select
        If edge = SilaMarbleEdges.None Then Return
        SelectedEdges = _edges Xor edge
        e.Handled = True
    End Sub

    Private Sub ThemeChanged(sender As Object, e As EventArgs)
        ' The shared event can fire while the control is being torn down, so in that case no
        ' repaint is requested.
        If IsDisposed OrElse Disposing Then Return
        Invalidate()
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then RemoveHandler UserLookAndFeel.Default.StyleChanged, AddressOf ThemeChanged
        MyBase.Dispose(disposing)
    End Sub
End Class

''' <summary>
''' A plain settings object passed to the renderer. The property defaults suit on-screen drawing,
''' while ForPrint replaces many of them.
''' </summary>
Public NotInheritable Class VelratoMarbleSketchPalette
    Public Property Background As Color = Color.Empty
    Public Property Fill As Color = Color.White
    Public Property Line As Color = Color.Gray
    Public Property Selected As Color = Color.Black
    Public Property Hover As Color = Color.Black
    Public Property Text As Color = Color.Black
    Public Property IdleWidth As Single = 2F
    Public Property ActiveWidth As Single = 6F
    Public Property InsetX As Single = 120F
    Public Property InsetY As Single = 76F
    Public Property MinBodyWidth As Single = 40F
    Public Property MinBodyHeight As Single = 30F
    Public Property ShowLabels As Boolean = True
    Public Property LabelFont As Font
    Public Property EdgeLabelPixelSize As Single = 0F
    Public Property NoteInk As Color = Color.Empty
    Public Property NoteBackground As Color = Color.Empty
    Public Property NoteLineWidth As Single = 1.6F
    Public Property NoteScale As Single = 1F
    Public Property NoteNumbered As Boolean
    Public Property NoteTypedOnly As Boolean
    Public Property MaxAspect As Single

    ''' <summary>
    ''' Returns a new instance on every call, so callers can adjust it freely. It uses gray tones
    ''' with thicker lines, turns labels off, and enables numbered, typed-only notes at a larger
    ''' note scale. LabelFont is left unset.
    ''' </summary>
    Public Shared Function ForPrint() As VelratoMarbleSketchPalette
        Return New VelratoMarbleSketchPalette() With {
            .Background = Color.Empty,
            .Fill = Color.FromArgb(245, 245, 245),
            .Line = Color.FromArgb(150, 150, 150),
            .Selected = Color.Black,
            .Hover = Color.Black,
            .Text = Color.Black,
            .IdleWidth = 2.5F,
            .ActiveWidth = 8F,
            .InsetX = 112F,
            .InsetY = 76F,
            .ShowLabels = False,
            .EdgeLabelPixelSize = 30F,
            .NoteInk = Color.Black,
            .NoteBackground = Color.White,
            .NoteLineWidth = 0.9F,
            .NoteScale = 2.2F,
            .NoteNumbered = True,
            .NoteTypedOnly = True,
            .MaxAspect = 5F
        }
    End Function
End Class
