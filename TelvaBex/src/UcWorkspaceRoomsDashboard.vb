' Rooms dashboard with one room-movement report button whose clicks are passed to the host as a
' named command. The host first sets the caption, icon, enabled state and panel visibility; clicks
' then raise CommandRequested with RoomMovementCommandName.
Partial Public Class UcWorkspaceRoomsDashboard
    Inherits UcWorkspaceModuleDashboard

#Region "Commands"
    Public Const RoomMovementCommandName As String = "BarRoomHaraka"
    Public Event CommandRequested(commandName As String)

    Public Sub ConfigureRoomMovementReport(caption As String, svgImage As DevExpress.Utils.Svg.SvgImage, rasterImage As Image, visible As Boolean, enabled As Boolean)
        ' A null, empty or whitespace-only caption falls back to the fixed default text.
        Dim displayCaption As String = (If(caption, String.Empty)).Trim()
        If displayCaption.Length = 0 Then
            displayCaption = "حركة الغرف"
        End If

        btnRoomMovementReport.Text = displayCaption
        btnRoomMovementReport.Enabled = enabled
        btnRoomMovementReport.ToolTip = "عرض حركة وحجوزات الغرف"
        lblRoomMovementReportDescription.Text = "عرض حركة وحجوزات الغرف"
        btnRoomMovementReport.ImageOptions.SvgImage = svgImage
        ' An SVG image takes precedence, so the raster image is cleared whenever an SVG is
        ' supplied.
        btnRoomMovementReport.ImageOptions.Image = If(svgImage Is Nothing, rasterImage, Nothing)
        pnlRoomReportAction.Visible = visible
    End Sub

#End Region

    Public Sub New()
        InitializeComponent()

    End Sub

    Private Sub btnRoomMovementReport_Click(sender As System.Object, e As System.EventArgs) Handles btnRoomMovementReport.Click
        ' The command is not raised while the panel is hidden or the button is disabled.
        If Not pnlRoomReportAction.Visible OrElse Not btnRoomMovementReport.Enabled Then Return
        RaiseEvent CommandRequested(RoomMovementCommandName)
    End Sub

End Class
