Imports System.Drawing

''' <summary>
''' Calculates constant-width reminder bounds on the work area.
''' </summary>
Public NotInheritable Class SilaReligiousToastLayoutPolicy
    Public Const LogicalWidth As Integer = 360
    Public Const LogicalHeight As Integer = 128
    Public Const LogicalMargin As Integer = 16

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Scales the logical size by dpi/96, treating any dpi below 96 as 96. For example, dpi 144
    ''' gives a margin of 24, a width of 540 and a height of 192. Each size is capped to the work
    ''' area minus both margins, but never below 1, and the box is placed at the bottom-left corner.
    ''' </summary>
    Public Shared Function GetBounds(workingArea As Rectangle, dpi As Integer) As Rectangle
        Dim scale As Double = Math.Max(96, dpi) / 96.0
        Dim margin As Integer = CInt(Math.Ceiling(LogicalMargin * scale))
        Dim width As Integer = Math.Min(CInt(Math.Ceiling(LogicalWidth * scale)), Math.Max(1, workingArea.Width - margin * 2))
        Dim height As Integer = Math.Min(CInt(Math.Ceiling(LogicalHeight * scale)), Math.Max(1, workingArea.Height - margin * 2))
        Dim x As Integer = workingArea.Left + margin
        Dim y As Integer = workingArea.Bottom - margin - height
        Return New Rectangle(x, y, width, height)
    End Function
End Class
