''' <summary>
''' Describes one sketch shape in centimetres, where the Kind string decides which fields matter: A
''' and B for lines and text, Corner and Radius for corners, A with Width and Height for rects and
''' ellipses, and Points for free shapes. Points on A and B are measured from the nearest edge using
''' the FromRight and FromBottom flags, which FromCm sets and MoveBy respects. Clone makes deep
''' copies, so editing or moving a copy leaves the original's points unchanged.
''' </summary>
Public NotInheritable Class VelratoMarbleSketchShape
    Public Const KindLine As String = "line"
    Public Const KindText As String = "text"
    Public Const KindCorner As String = "corner"
    Public Const KindRect As String = "rect"
    Public Const KindEllipse As String = "ellipse"
    Public Const KindFree As String = "free"

    ''' <summary>
    ''' An unrecognised Kind makes IsComplete return False, and MoveBy then moves A and B as it does
    ''' for a line.
    ''' </summary>
    Public Property Kind As String = KindLine
    Public Property Points As New List(Of VelratoMarbleSketchPoint)
    Public Property A As VelratoMarbleSketchPoint
    Public Property B As VelratoMarbleSketchPoint
    Public Property Text As String = ""
    Public Property Arrows As Integer
    Public Property Dashed As Boolean
    Public Property Corner As String = "tr"
    Public Property Radius As Double
    Public Property Width As Double
    Public Property Height As Double

    ''' <summary>
    ''' Each point is cloned, so the copy shares no point objects with the original.
    ''' </summary>
    Public Function Clone() As VelratoMarbleSketchShape
        Dim output As New VelratoMarbleSketchShape With {
            .Kind = Kind,
            .A = If(A Is Nothing, Nothing, A.Clone()),
            .B = If(B Is Nothing, Nothing, B.Clone()),
            .Text = Text,
            .Arrows = Arrows,
            .Dashed = Dashed,
            .Corner = Corner,
            .Radius = Radius,
            .Width = Width,
            .Height = Height
        }
        For Each point In Points
            output.Points.Add(point.Clone())
        Next
        Return output
    End Function

    ''' <summary>
    ''' A rect with A set, Width 20 and Height 0 is incomplete, and a free shape needs at least two
    ''' points.
    ''' </summary>
    Public Function IsComplete() As Boolean
        Select Case Kind
            Case KindLine
                Return A IsNot Nothing AndAlso B IsNot Nothing
            Case KindText
                ' The check runs on the text after CleanText, so text that is only whitespace
                ' after cleaning does not count.
                Return A IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(VelratoMarbleSketchMarkup.CleanText(Text))
            Case KindCorner
                Return VelratoMarbleSketchMarkup.IsCornerCode(Corner) AndAlso Radius > 0
            Case KindRect, KindEllipse
                Return A IsNot Nothing AndAlso Width > 0 AndAlso Height > 0
            Case KindFree
                Return Points.Count >= 2
            Case Else
                Return False
        End Select
    End Function

    Public Sub MoveBy(dxCm As Double, dyCm As Double, lengthCm As Double, widthCm As Double)
        ' Corner shapes have no stored position, so moving them does nothing.
        If Kind = KindCorner Then
            Return
        End If
        If Kind = KindFree Then
            ' Free points are shifted by dx and dy as given, whatever their edge flags say.
            For Each point In Points
                point.X = VelratoMarbleSketchMarkup.RoundCm(Math.Max(0, Math.Min(lengthCm, point.X + dxCm)))
                point.Y = VelratoMarbleSketchMarkup.RoundCm(Math.Max(0, Math.Min(widthCm, point.Y + dyCm)))
            Next
            Return
        End If
        ' Width and Height are left unchanged, so a rect or ellipse moves as a whole through A.
        For Each point In {A, B}
            If point Is Nothing Then
                Continue For
            End If
            ' An edge-relative coordinate shifts the opposite way, and the result is clamped to
            ' 0..lengthCm before RoundCm. For example, FromRight with X 10 and dx +5 gives X 5,
            ' which is 5 cm closer to the right edge.
            point.X = VelratoMarbleSketchMarkup.RoundCm(Math.Max(0, Math.Min(lengthCm, point.X + (If(point.FromRight, -dxCm, dxCm)))))
            point.Y = VelratoMarbleSketchMarkup.RoundCm(Math.Max(0, Math.Min(widthCm, point.Y + (If(point.FromBottom, -dyCm, dyCm)))))
        Next
    End Sub
End Class

Public NotInheritable Class VelratoMarbleSketchPoint
    Public Property X As Double
    Public Property Y As Double
    Public Property FromRight As Boolean
    Public Property FromBottom As Boolean

    Public Function Clone() As VelratoMarbleSketchPoint
        Return New VelratoMarbleSketchPoint With {
            .X = Me.X,
            .Y = Me.Y,
            .FromRight = Me.FromRight,
            .FromBottom = Me.FromBottom
        }
    End Function

    ''' <summary>
    ''' The input is clamped first, then each axis is stored from the nearer edge. With length 300,
    ''' x 250 becomes FromRight with X 50, while x 150 (exactly half) stays measured from the left.
    ''' </summary>
    Public Shared Function FromCm(xCm As Double, yCm As Double, lengthCm As Double, widthCm As Double) As VelratoMarbleSketchPoint
        Dim output As New VelratoMarbleSketchPoint
        xCm = Math.Max(0, Math.Min(lengthCm, xCm))
        yCm = Math.Max(0, Math.Min(widthCm, yCm))
        If xCm > lengthCm / 2 Then
            output.FromRight = True
            output.X = VelratoMarbleSketchMarkup.RoundCm(lengthCm - xCm)
        Else
            output.X = VelratoMarbleSketchMarkup.RoundCm(xCm)
        End If
        If yCm > widthCm / 2 Then
            output.FromBottom = True
            output.Y = VelratoMarbleSketchMarkup.RoundCm(widthCm - yCm)
        Else
            output.Y = VelratoMarbleSketchMarkup.RoundCm(yCm)
        End If
        Return output
    End Function
End Class
