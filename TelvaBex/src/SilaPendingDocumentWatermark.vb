Option Strict On
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports DevExpress.XtraGrid

''' <summary>
''' توحيد العلامة المائية (Pending Document Watermark) عبر جميع ال grids في
''' البرنامج — تُكسر بعد الحفظ/الترحيل/الإلغاء.
'''
''' اختيارية: الرسم الخلفي يحدث دائماً عند <see cref="Attach"/> على كل grid،
''' والـ trigger التجديد automatic قابل للتخصيص لكل نموذج.
''' </summary>
Public NotInheritable Class SilaPendingDocumentWatermark
    Private Sub New()
    End Sub

    Public Const DefaultText As String = "مستند معلق"

    ''' <summary>
    ''' Keys are held weakly, so an entry goes away with its grid and no detach call is needed.
    ''' </summary>
    Private Shared ReadOnly Predicates As New ConditionalWeakTable(Of GridControl, System.Func(Of Boolean))

    ''' <summary>يربط grid بعلامة المستند المعلق. <paramref name="isPending"/>
    ''' delegate يُعاد العملية تلقائياً لمعرفة ما إذا أن المستند في حالةpending.
    ''' تُعاد عملية Paint و refresh عند <paramref name="triggers"/> اختيارية.</summary>
    Public Shared Sub Attach(ByVal grid As GridControl, ByVal isPending As Func(Of Boolean), ByVal ParamArray triggers() As Control)
        If grid Is Nothing OrElse isPending Is Nothing Then Return
        Dim ignore As System.Func(Of Boolean) = Nothing
        ' ConditionalWeakTable.Add throws on an existing key, so re-attaching removes the old
        ' predicate first. The Paint handler is added only on the first attach, so a grid is never
        ' painted twice.
        If Predicates.TryGetValue(grid, ignore) Then
            Predicates.Remove(grid)
        Else
            AddHandler grid.Paint, AddressOf GridPaint
        End If
        Predicates.Add(grid, isPending)
        If triggers IsNot Nothing Then
            For Each trig As Control In triggers
                If trig Is Nothing Then Continue For
                AddHandler trig.VisibleChanged, Sub(s, ev) InvalidateGrid(grid)
                AddHandler trig.TextChanged, Sub(s, ev) InvalidateGrid(grid)
            Next
        End If
    End Sub

    Private Shared Sub InvalidateGrid(ByVal grid As GridControl)
        grid.Invalidate()
        ' Also refresh the form's document-state label, so
        ' committing/voiding flips the grid watermark AND relabels the form.
        VelratoDocumentStateMark.RefreshForm(grid.FindForm())
    End Sub

    ''' <summary>يفحص ما إذا كان <paramref name="grid"/> مرتبطاً ويُقيّم الـ
    ''' predicate للمستند (خارج نطاق exception).</summary>
    Public Shared Function IsPending(ByVal grid As GridControl) As Boolean
        If grid Is Nothing Then Return False
        Dim isPendingFn As System.Func(Of Boolean) = Nothing
        If Not Predicates.TryGetValue(grid, isPendingFn) Then Return False
        Try
            Return isPendingFn()
        Catch
            Return False
        End Try
    End Function

    ''' <summary>يتحقق ما إذا كان grid مربوط.</summary>
    Public Shared Function IsAttached(ByVal grid As GridControl) As Boolean
        Dim ignore As System.Func(Of Boolean) = Nothing
        Return grid IsNot Nothing AndAlso Predicates.TryGetValue(grid, ignore)
    End Function

    Private Shared Sub GridPaint(ByVal sender As Object, ByVal e As PaintEventArgs)
        Dim grid = TryCast(sender, GridControl)
        If grid Is Nothing Then Return
        Dim isPendingFn As System.Func(Of Boolean) = Nothing
        If Not Predicates.TryGetValue(grid, isPendingFn) Then Return
        Dim pending As Boolean
        ' A predicate that throws counts as not pending, so painting goes on.
        Try
            pending = isPendingFn()
        Catch
            pending = False
        End Try
        If Not pending Then Return
        ' Paint only when the form's document-state mark layer is NOT attached —
        ' otherwise the layer handles it (no duplicated inside/back painters).
        If VelratoDocumentStateMark.IsAttached(grid.FindForm()) Then Return
        Draw(e.Graphics, grid.ClientRectangle, DefaultText, VelratoDocumentStateMark.StateColor("معلق"))
    End Sub

    ''' <summary>نفس المنطق بدون binding grid (لClickit / UserControls مخصصة).
    ''' يرسم على <paramref name="bounds"/> باستخدام <paramref name="text"/>
    ''' التي تُمرّر مع font/colors ثابتة يمكن تغييرها في المستقبل.</summary>
    Public Shared Sub Draw(ByVal graphics As Graphics, ByVal bounds As Rectangle, ByVal text As String)
        Draw(graphics, bounds, text, VelratoDocumentStateMark.StateColor("معلق"))
    End Sub

    Public Shared Sub Draw(ByVal graphics As Graphics, ByVal bounds As Rectangle, ByVal text As String, ByVal tint As Color)
        ' Bounds smaller than 120x60 draw nothing.
        If graphics Is Nothing OrElse bounds.Width < 120 OrElse bounds.Height < 60 Then Return
        ' Font size is a ninth of the width or a third of the height, whichever is smaller, kept
        ' between 26 and 64 px. For example, 360x180 gives 40, 900x300 gives 64 and 180x90 gives
        ' 26.
        Dim fontPx As Single = CSng(Math.Max(26, Math.Min(64, Math.Min(bounds.Width / 9, bounds.Height / 3))))
        ' Saving here keeps the transform and smoothing settings from leaking into the grid's
        ' later painting.
        Dim gState As GraphicsState = graphics.Save()
        Try
            graphics.SmoothingMode = SmoothingMode.AntiAlias
            graphics.TextRenderingHint = TextRenderingHint.AntiAliasGridFit
            graphics.TranslateTransform(CSng(bounds.Left + bounds.Width / 2), CSng(bounds.Top + bounds.Height / 2))
            graphics.RotateTransform(-18)

            Using wmFont As New System.Drawing.Font("Segoe UI", fontPx, FontStyle.Bold, GraphicsUnit.Pixel),
                  brush As New SolidBrush(Color.FromArgb(46, tint.R, tint.G, tint.B)),
                  fmt As New StringFormat(StringFormatFlags.DirectionRightToLeft Or StringFormatFlags.NoWrap)
                fmt.Alignment = StringAlignment.Center
                fmt.LineAlignment = StringAlignment.Center
                ' The layout box is centred on the rotated origin and is twice the bounds width,
                ' so the tilted text stays on one line and is not cut off.
                graphics.DrawString(text, wmFont, brush,
                    New RectangleF(-bounds.Width, -fontPx, bounds.Width * 2F, fontPx * 2F),
                    fmt)
            End Using
        Finally
            graphics.Restore(gState)
        End Try
    End Sub
End Class
