' Keeps a small list of sketch shapes measured in centimetres against a placed box, reads and
' writes them as compact JSON, and turns stored points into box coordinates. TryParse checks each
' field through ReadNumber, ReadString, ParsePoint and ParseShape, clamps numbers with RoundCm and
' text with CleanText, and drops any shape that does not come out complete. Serialize hands the
' completed shapes to Build and removes trailing shapes until the output fits MaxJsonLength. A
' document whose version is above CurrentVersion keeps its original text, which Serialize returns
' unchanged; CanAddShape then reports false and PruneIncomplete does nothing. Resolve, ResolveRect
' and ClampRadius bound stored values by the box size for drawing.
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Free-draw marks for a Labeling Marble completion: dimension lines, text, corner
''' arcs, rectangles, ellipses and pen-drawn vector shapes that are saved as geometry
''' only (no pixels). Every coordinate is stored in centimetres relative to the placed
''' rectangle (the reference length/width stored with the markup).
'''
''' A small versioned JSON document with forward compatibility (a NEWER app's json is
''' preserved verbatim and round-tripped untouched) and corruption isolation (a
''' malformed note is simply dropped).
''' </summary>
Public NotInheritable Class VelratoMarbleSketchMarkup

    ''' <summary>
    ''' Documents whose "v" exceeds this are treated as newer and kept verbatim instead of being
    ''' rewritten.
    ''' </summary>
    Public Const CurrentVersion As Integer = 2

    ''' <summary>
    ''' Per free-drawn shape cap: parsing stops reading points here, and Build thins longer point
    ''' lists down to this count.
    ''' </summary>
    Public Const MaxFreePoints As Integer = 300

    ''' <summary>
    ''' Upper bound on shapes, enforced while parsing, in CanAddShape and by the Take in Serialize.
    ''' </summary>
    Public Const MaxShapes As Integer = 40

    Public Const MaxTextLength As Integer = 120

    ''' <summary>
    ''' Serialize drops trailing shapes until its output is at most this many characters.
    ''' </summary>
    Public Const MaxJsonLength As Integer = 8000

    ''' <summary>
    ''' RoundCm clamps every stored centimetre value into 0..MaxCm.
    ''' </summary>
    Public Const MaxCm As Double = 100000.0

    ''' <summary>
    ''' Inputs longer than this are rejected before any JSON parsing.
    ''' </summary>
    Private Const MaxInputLength As Integer = 200000

    ''' <summary>
    ''' Live shape list handed out by Shapes; entries may be incomplete until PruneIncomplete or
    ''' Serialize filters them.
    ''' </summary>
    Private ReadOnly _shapes As List(Of VelratoMarbleSketchShape)
    ''' <summary>
    ''' Exact input text of a newer-version document, returned by Serialize in place of rebuilt
    ''' JSON.
    ''' </summary>
    Private _rawNewer As String
    Private _isNewer As Boolean

    Public Sub New()
        _shapes = New List(Of VelratoMarbleSketchShape)()
    End Sub

    ''' <summary>
    ''' Returns the internal list itself, so callers edit this markup directly; additions made
    ''' through it are not capped here, but Serialize writes at most MaxShapes.
    ''' </summary>
    Public ReadOnly Property Shapes As List(Of VelratoMarbleSketchShape)
        Get
            Return _shapes
        End Get
    End Property

    ''' <summary>Reference length (cm) of the placed box.</summary>
    Public Property RefLength As Double

    ''' <summary>Reference width (cm) of the placed box.</summary>
    Public Property RefWidth As Double

    Public ReadOnly Property IsNewerVersion As Boolean
        Get
            Return _isNewer
        End Get
    End Property

    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return _shapes.Count = 0
        End Get
    End Property

    Public ReadOnly Property CanAddShape As Boolean
        Get
            ' A newer-version document is read-only here, because Serialize would ignore edits and
            ' return the stored original text.
            Return Not _isNewer AndAlso _shapes.Count < MaxShapes
        End Get
    End Property

    ''' <summary>Rounds a centimetre value to 1 decimal (mm), clamped to 0..MaxCm.</summary>
    Public Shared Function RoundCm(ByVal value As Double) As Double
        ' NaN and infinity collapse to 0 rather than propagating into saved JSON.
        If Double.IsNaN(value) OrElse Double.IsInfinity(value) Then
            Return 0.0
        End If
        ' Rounds to tenths away from zero: 12.345 becomes 123.45 after scaling, rounds to 123,
        ' giving 12.3.
        Dim rounded As Double = Math.Round(value * 10, MidpointRounding.AwayFromZero) / 10
        If rounded < 0 Then rounded = 0
        If rounded > MaxCm Then rounded = MaxCm
        ' Adding 0.0 turns a negative zero (for example from -0.04) into positive zero, so
        ' FormatCm never prints "-0".
        Return rounded + 0.0
    End Function

    ''' <summary>Single-line, trimmed, length-capped label text (control characters removed).</summary>
    Public Shared Function CleanText(ByVal value As String) As String
        If String.IsNullOrEmpty(value) Then Return ""
        ' Control characters such as newlines and tabs are skipped, keeping the label on one line.
        Dim sb As New StringBuilder(Math.Min(value.Length, MaxTextLength))
        For Each c As Char In value
            If Not Char.IsControl(c) Then sb.Append(c)
        Next
        Dim s As String = sb.ToString().Trim()
        ' The cut can expose trailing spaces, hence the second TrimEnd.
        If s.Length > MaxTextLength Then s = s.Substring(0, MaxTextLength).TrimEnd()
        Return s
    End Function

    ''' <summary>Limits a point list to at most maxCount points, keeping the first and last.</summary>
    Public Shared Function ThinPoints(ByVal points As List(Of VelratoMarbleSketchPoint), ByVal maxCount As Integer) As List(Of VelratoMarbleSketchPoint)
        ' Returns the same list, not a copy, when no thinning is needed or maxCount is under 2.
        If points.Count <= maxCount OrElse maxCount < 2 Then Return points
        Dim r As New List(Of VelratoMarbleSketchPoint)(maxCount)
        For i As Integer = 0 To maxCount - 1
            ' Picks evenly spaced indices from 0 to Count-1: with 1000 points and maxCount 300,
            ' i=1 maps to 999/299 ≈ 3.34, so index 3, and i=299 maps to the last index, 999.
            r.Add(points(CInt(i * (points.Count - 1) / (maxCount - 1))))
        Next
        Return r
    End Function

    Public Shared Function IsCornerCode(ByVal code As String) As Boolean
        Return code = "tl" OrElse code = "tr" OrElse code = "br" OrElse code = "bl"
    End Function

    ''' <summary>
    ''' Gives a fixed label for each of the four corner codes and an empty string for anything else.
    ''' </summary>
    Public Shared Function CornerArabicName(ByVal code As String) As String
        Select Case code
            Case "tl" : Return "أعلى اليسار"
            Case "tr" : Return "أعلى اليمين"
            Case "br" : Return "أسفل اليمين"
            Case "bl" : Return "أسفل اليسار"
        End Select
        Return ""
    End Function

    ''' <summary>One-decimal, centimetre, culture-invariant formatting for printed values.</summary>
    Public Shared Function FormatCm(ByVal value As Double) As String
        ' Uses "0.#" so whole values print without a decimal: 12.0 gives "12" and 12.34 gives
        ' "12.3".
        Return RoundCm(value).ToString("0.#", Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Function Clone() As VelratoMarbleSketchMarkup
        ' The newer-version flag and raw text are copied so the clone serializes to the same
        ' output.
        Dim copy As New VelratoMarbleSketchMarkup() With {.RefLength = RefLength, .RefWidth = RefWidth, ._isNewer = _isNewer, ._rawNewer = _rawNewer}
        For Each s As VelratoMarbleSketchShape In _shapes
            copy._shapes.Add(s.Clone())
        Next
        Return copy
    End Function

    ''' <summary>Drops incomplete shapes.</summary>
    Public Sub PruneIncomplete()
        If _isNewer Then Return
        _shapes.RemoveAll(Function(s) Not s.IsComplete())
    End Sub

    ''' <summary>
    ''' Parses a saved markup document tolerantly: unsupported element kinds are dropped,
    ''' numeric fields are clamped, and any malformed document yields an empty markup.
    ''' A NEWER version is preserved byte-for-byte (<see cref="Serialize"/> round-trips it untouched).
    ''' </summary>
    Public Shared Function TryParse(ByVal json As String, ByRef markup As VelratoMarbleSketchMarkup) As Boolean
        markup = New VelratoMarbleSketchMarkup()
        ' Null or blank input counts as a valid empty markup and returns True.
        If String.IsNullOrWhiteSpace(json) Then Return True
        Try
            If json.Length > MaxInputLength Then Throw New FormatException("too long")
            Dim token As JToken
            ' Date parsing is turned off so date-like strings stay as String tokens and ReadString
            ' still accepts them.
            Dim reader As New JsonTextReader(New IO.StringReader(json)) With {.DateParseHandling = DateParseHandling.None}
            Using reader
                token = JToken.Load(reader)
            End Using
            Dim obj As JObject = TryCast(token, JObject)
            If obj Is Nothing Then Throw New FormatException("not an object")

            ' A document without "v" is read as version 1; any "v" that is not a number fails the
            ' whole parse.
            Dim version As Integer = 1
            Dim vt As JToken = obj("v")
            If vt IsNot Nothing Then
                Dim n = ReadNumber(vt)
                If Not n.HasValue Then Throw New FormatException("bad version")
                version = CInt(Math.Max(0R, Math.Min(1000000R, n.Value)))
            End If

            Dim parsed As New VelratoMarbleSketchMarkup()
            ' For a newer document the shapes are still parsed, so they can be listed and drawn,
            ' while the original text is kept for saving.
            If version > CurrentVersion Then
                parsed._isNewer = True
                parsed._rawNewer = json
            End If

            Dim refArr As JArray = TryCast(obj("ref"), JArray)
            ' The reference size is taken only when "ref" holds exactly two numbers; otherwise
            ' both stay 0.
            If refArr IsNot Nothing AndAlso refArr.Count = 2 Then
                Dim rl = ReadNumber(refArr(0))
                Dim rw = ReadNumber(refArr(1))
                If rl.HasValue AndAlso rw.HasValue Then
                    parsed.RefLength = RoundCm(rl.Value)
                    parsed.RefWidth = RoundCm(rw.Value)
                End If
            End If

            Dim shapesArr As JArray = TryCast(obj("s"), JArray)
            If shapesArr IsNot Nothing Then
                For Each st As JToken In shapesArr
                    ' Extra shapes beyond MaxShapes are ignored rather than failing the document.
                    If parsed._shapes.Count >= MaxShapes Then Exit For
                    Dim shape As VelratoMarbleSketchShape = ParseShape(TryCast(st, JObject))
                    If shape IsNot Nothing Then parsed._shapes.Add(shape)
                Next
            End If

            markup = parsed
            Return True
        Catch ex As Exception
            Trace.TraceWarning("Marble sketch notes ignored (invalid text): " & ex.Message)
            markup = New VelratoMarbleSketchMarkup()
            Return False
        End Try
    End Function

    Private Shared Function ReadNumber(ByVal token As JToken) As Double?
        If token Is Nothing Then Return Nothing
        ' Only JSON numbers count; numeric strings, booleans and null return Nothing.
        If token.Type <> JTokenType.Integer AndAlso token.Type <> JTokenType.Float Then Return Nothing
        Dim d As Double = Convert.ToDouble(DirectCast(token, JValue).Value, Globalization.CultureInfo.InvariantCulture)
        If Double.IsNaN(d) OrElse Double.IsInfinity(d) Then Return Nothing
        Return d
    End Function

    Private Shared Function ReadString(ByVal token As JToken) As String
        If token Is Nothing OrElse token.Type <> JTokenType.String Then Return Nothing
        Return CStr(DirectCast(token, JValue).Value)
    End Function

    Private Shared Function ParsePoint(ByVal token As JToken) As VelratoMarbleSketchPoint
        Dim obj As JObject = TryCast(token, JObject)
        If obj Is Nothing Then Return Nothing
        Dim x = ReadNumber(obj("x"))
        Dim y = ReadNumber(obj("y"))
        If Not x.HasValue OrElse Not y.HasValue Then Return Nothing
        ' The "fx"/"fy" flags are set only by the exact values "r" and "b", so the offsets are
        ' measured from the right or bottom edge.
        Return New VelratoMarbleSketchPoint() With {.X = RoundCm(x.Value), .Y = RoundCm(y.Value), .FromRight = (ReadString(obj("fx")) = "r"), .FromBottom = (ReadString(obj("fy")) = "b")}
    End Function

    ''' <summary>
    ''' Returns Nothing for a non-object, an unknown "k", a free shape without a "p" array, or any
    ''' shape that IsComplete rejects.
    ''' </summary>
    Private Shared Function ParseShape(ByVal obj As JObject) As VelratoMarbleSketchShape
        If obj Is Nothing Then Return Nothing
        Dim kind As String = ReadString(obj("k"))
        Dim shape As New VelratoMarbleSketchShape() With {.Kind = kind}
        Select Case kind
            Case "line"
                shape.A = ParsePoint(obj("a"))
                shape.B = ParsePoint(obj("b"))
                shape.Text = CleanText(ReadString(obj("t")))
                Dim ar = ReadNumber(obj("ar"))
                ' Arrow count is rounded (banker's rounding) and clamped to 0..2: 2.7 gives 2, and
                ' 0.5 rounds to 0.
                shape.Arrows = If(ar.HasValue, CInt(Math.Max(0R, Math.Min(2R, Math.Round(ar.Value)))), 0)
                Dim dd = ReadNumber(obj("d"))
                ' Any number of 0.5 or more means dashed; a missing or non-numeric "d" means
                ' solid.
                shape.Dashed = (dd.HasValue AndAlso dd.Value >= 0.5)
            Case "text"
                shape.A = ParsePoint(obj("a"))
                shape.Text = CleanText(ReadString(obj("t")))
            Case "corner"
                ' The corner code is stored as given; IsCornerCode is not applied here.
                shape.Corner = If(ReadString(obj("c")), "")
                Dim cr = ReadNumber(obj("r"))
                shape.Radius = If(cr.HasValue, RoundCm(cr.Value), 0.0)
            Case "rect", "ellipse"
                shape.A = ParsePoint(obj("a"))
                Dim w = ReadNumber(obj("w"))
                Dim h = ReadNumber(obj("h"))
                shape.Width = If(w.HasValue, RoundCm(w.Value), 0.0)
                shape.Height = If(h.HasValue, RoundCm(h.Value), 0.0)
                shape.Text = CleanText(ReadString(obj("t")))
            Case "free"
                Dim pa As JArray = TryCast(obj("p"), JArray)
                If pa Is Nothing Then Return Nothing
                For Each pt As JToken In pa
                    If shape.Points.Count >= MaxFreePoints Then Exit For
                    Dim pair As JArray = TryCast(pt, JArray)
                    If pair IsNot Nothing AndAlso pair.Count = 2 Then
                        Dim px = ReadNumber(pair(0))
                        Dim py = ReadNumber(pair(1))
                        ' Each free point is a two-number array; malformed pairs are skipped and
                        ' the rest kept.
                        If px.HasValue AndAlso py.HasValue Then shape.Points.Add(New VelratoMarbleSketchPoint() With {.X = RoundCm(px.Value), .Y = RoundCm(py.Value)})
                    End If
                Next
                shape.Text = CleanText(ReadString(obj("t")))
            Case Else
                Return Nothing
        End Select
        If Not shape.IsComplete() Then Return Nothing
        Return shape
    End Function

    ''' <summary>The markup as a JSON document (valid JSON); null when it cannot meet the size cap.</summary>
    Public Function Serialize() As String
        ' Newer documents are returned exactly as loaded, ignoring any in-memory changes.
        If _isNewer Then Return _rawNewer

        Dim completed As List(Of VelratoMarbleSketchShape) = _shapes.Where(Function(s) s.IsComplete()).Take(MaxShapes).ToList()
        ' Removes shapes from the end, one at a time, until the JSON fits; returns Nothing if even
        ' a single shape is too long.
        Do While completed.Count > 0
            Dim json As String = Build(completed)
            If json.Length <= MaxJsonLength Then Return json
            completed.RemoveAt(completed.Count - 1)
        Loop
        Return Nothing
    End Function

    Private Function Build(ByVal shapes As List(Of VelratoMarbleSketchShape)) As String
        Dim sb As New StringBuilder()
        Using sw As New IO.StringWriter(sb, Globalization.CultureInfo.InvariantCulture)
            Dim writer As New JsonTextWriter(sw) With {.Formatting = Formatting.None}
            Using writer
                writer.WriteStartObject()
                ' Version 2 is written only when a free shape is present, so documents without one
                ' stay at version 1.
                Dim version As Integer = If(shapes.Any(Function(x) x.Kind = "free"), 2, 1)
                writer.WritePropertyName("v")
                ' Numbers are written raw from invariant strings so the JSON matches FormatCm's
                ' one-decimal output.
                writer.WriteRawValue(version.ToString(Globalization.CultureInfo.InvariantCulture))
                ' The reference size is written only when both sides are positive, matching what
                ' TryParse accepts.
                If RefLength > 0 AndAlso RefWidth > 0 Then
                    writer.WritePropertyName("ref")
                    writer.WriteStartArray()
                    writer.WriteRawValue(FormatCm(RefLength))
                    writer.WriteRawValue(FormatCm(RefWidth))
                    writer.WriteEndArray()
                End If
                writer.WritePropertyName("s")
                writer.WriteStartArray()
                For Each shape As VelratoMarbleSketchShape In shapes
                    writer.WriteStartObject()
                    writer.WritePropertyName("k") : writer.WriteValue(shape.Kind)
                    Select Case shape.Kind
                        Case "line"
                            WritePoint(writer, "a", shape.A)
                            WritePoint(writer, "b", shape.B)
                            WriteOptionalText(writer, shape.Text)
                            writer.WritePropertyName("ar") : writer.WriteRawValue(Math.Max(0, Math.Min(2, shape.Arrows)).ToString(Globalization.CultureInfo.InvariantCulture))
                            ' Written as 1 or 0, which TryParse reads back through its 0.5
                            ' threshold.
                            writer.WritePropertyName("d") : writer.WriteRawValue(If(shape.Dashed, "1", "0"))
                        Case "text"
                            WritePoint(writer, "a", shape.A)
                            writer.WritePropertyName("t") : writer.WriteValue(CleanText(shape.Text))
                        Case "corner"
                            writer.WritePropertyName("c") : writer.WriteValue(shape.Corner)
                            writer.WritePropertyName("r") : writer.WriteRawValue(FormatCm(shape.Radius))
                        Case "free"
                            writer.WritePropertyName("p")
                            writer.WriteStartArray()
                            For Each pt As VelratoMarbleSketchPoint In ThinPoints(shape.Points, MaxFreePoints)
                                ' Points are written as compact [x,y] arrays without edge flags;
                                ' free points are always read back as measured from the top-left.
                                writer.WriteRawValue("[" & FormatCm(pt.X) & "," & FormatCm(pt.Y) & "]")
                            Next
                            writer.WriteEndArray()
                            WriteOptionalText(writer, shape.Text)
                        ' Reached by "rect" and "ellipse", the remaining kinds that pass
                        ' ParseShape.
                        Case Else
                            WritePoint(writer, "a", shape.A)
                            writer.WritePropertyName("w") : writer.WriteRawValue(FormatCm(shape.Width))
                            writer.WritePropertyName("h") : writer.WriteRawValue(FormatCm(shape.Height))
                            WriteOptionalText(writer, shape.Text)
                    End Select
                    writer.WriteEndObject()
                Next
                writer.WriteEndArray()
                writer.WriteEndObject()
            End Using
        End Using
        Return sb.ToString()
    End Function

    Private Shared Sub WriteOptionalText(ByVal w As JsonTextWriter, ByVal text As String)
        Dim t As String = CleanText(text)
        ' Empty text is left out entirely, and TryParse reads a missing "t" as an empty string.
        If t.Length = 0 Then Return
        w.WritePropertyName("t")
        w.WriteValue(t)
    End Sub

    Private Shared Sub WritePoint(ByVal w As JsonTextWriter, ByVal name As String, ByVal p As VelratoMarbleSketchPoint)
        w.WritePropertyName(name)
        w.WriteStartObject()
        w.WritePropertyName("x") : w.WriteRawValue(FormatCm(p.X))
        w.WritePropertyName("y") : w.WriteRawValue(FormatCm(p.Y))
        ' Edge flags are written only when set, so a top-left point has just x and y.
        If p.FromRight Then w.WritePropertyName("fx") : w.WriteValue("r")
        If p.FromBottom Then w.WritePropertyName("fy") : w.WriteValue("b")
        w.WriteEndObject()
    End Sub

    ''' <summary>One human-readable note line per shape (its text, or a description of the shape).</summary>
    Public Function NoteTexts() As List(Of String)
        Dim result As New List(Of String)()
        For Each s As VelratoMarbleSketchShape In _shapes
            Select Case s.Kind
                Case "corner"
                    result.Add("زاوية منحنية نق " & FormatCm(s.Radius) & " سم (" & CornerArabicName(s.Corner) & ")")
                Case "line"
                    ' A line without text is labelled by arrow count, with one label for two
                    ' arrows and another for any other count.
                    result.Add(If(String.IsNullOrWhiteSpace(s.Text), If(s.Arrows = 2, "قياس", "خط"), CleanText(s.Text)))
                Case "rect"
                    result.Add(If(String.IsNullOrWhiteSpace(s.Text), "مستطيل", CleanText(s.Text)))
                Case "ellipse"
                    result.Add(If(String.IsNullOrWhiteSpace(s.Text), "دائرة", CleanText(s.Text)))
                Case "free"
                    result.Add(If(String.IsNullOrWhiteSpace(s.Text), "رسم حر", CleanText(s.Text)))
                Case Else
                    result.Add(If(String.IsNullOrWhiteSpace(s.Text), "نص", CleanText(s.Text)))
            End Select
        Next
        Return result
    End Function

    ''' <summary>True only for a shape that carries printed text (a corner arc never does).</summary>
    Public Shared Function HasTypedText(ByVal shape As VelratoMarbleSketchShape) As Boolean
        ' Corner arcs carry no printed text, so any Text they hold is ignored.
        If shape Is Nothing OrElse shape.Kind = "corner" Then Return False
        Return CleanText(shape.Text).Length > 0
    End Function

    ''' <summary>The text of every shape that carries printed text (text/line/rect/ellipse/free).</summary>
    Public Function TypedNoteTexts() As List(Of String)
        Dim result As New List(Of String)()
        For Each s As VelratoMarbleSketchShape In _shapes
            If Not HasTypedText(s) Then Continue For
            result.Add(CleanText(s.Text))
        Next
        Return result
    End Function

    ''' <summary>Resolves a stored point into absolute centimetres, clamped to the placed box.</summary>
    Public Shared Function Resolve(ByVal point As VelratoMarbleSketchPoint, ByVal lengthCm As Decimal, ByVal widthCm As Decimal) As PointF
        Dim len As Double = lengthCm
        Dim wid As Double = widthCm
        ' A missing point or a box with no area resolves to the origin.
        If point Is Nothing OrElse len <= 0 OrElse wid <= 0 Then Return New PointF(0, 0)
        ' An offset from the right edge is subtracted from the length: X 10 in a 60 cm box gives
        ' 50.
        Dim absX As Double = If(point.FromRight, len - point.X, point.X)
        Dim absY As Double = If(point.FromBottom, wid - point.Y, point.Y)
        ' Coordinates are clamped into the box, so a 70 cm offset in a 60 cm box lands on the
        ' edge.
        Return New PointF(CSng(Math.Max(0, Math.Min(len, absX))), CSng(Math.Max(0, Math.Min(wid, absY))))
    End Function

    ''' <summary>Absolute bounds of a rect/ellipse shape (width/height clamped to the box so the shape never spills past the edge).</summary>
    Public Shared Function ResolveRect(ByVal shape As VelratoMarbleSketchShape, ByVal lengthCm As Decimal, ByVal widthCm As Decimal) As RectangleF
        Dim a As PointF = Resolve(shape.A, lengthCm, widthCm)
        ' Size is cut to the space left past the corner: corner at x 50 in a 60 cm box with width
        ' 20 gives a width of 10.
        Dim w As Single = CSng(Math.Max(0, Math.Min(shape.Width, CDbl(lengthCm) - a.X)))
        Dim h As Single = CSng(Math.Max(0, Math.Min(shape.Height, CDbl(widthCm) - a.Y)))
        Return New RectangleF(a.X, a.Y, w, h)
    End Function

    ''' <summary>Clamps a corner radius to half the shortest placed side.</summary>
    Public Shared Function ClampRadius(ByVal radiusCm As Double, ByVal lengthCm As Decimal, ByVal widthCm As Decimal) As Double
        ' Half the shorter side: a 60 by 40 box allows at most 20, so a 25 cm radius becomes 20,
        ' and a negative radius becomes 0.
        Dim maxR As Double = Math.Min(CDbl(lengthCm), CDbl(widthCm)) / 2
        Return Math.Max(0R, Math.Min(radiusCm, maxR))
    End Function

End Class
