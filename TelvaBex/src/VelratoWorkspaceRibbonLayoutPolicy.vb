' Sizes a top-docked ribbon and its host control for a presentation mode, DPI and skin, and skips
' the work when nothing affecting the size has changed. A per-ribbon RibbonLayoutState remembers
' the inputs and heights from the last Apply. It is kept in a ConditionalWeakTable, so it goes
' away with the ribbon. Apply checks it through Matches before doing anything and stores the new
' values through Remember after resizing.
Imports DevExpress.XtraBars.Ribbon
Imports System.Runtime.CompilerServices

''' <summary>
''' Keeps one global workspace ribbon on a stable geometry across module
''' switches. This policy performs DPI/skin aware height work only when
''' geometry truly changes.
''' </summary>
Public NotInheritable Class VelratoWorkspaceRibbonLayoutPolicy
    Public Const SingleSurfaceHeight As Integer = 100
    Public Const PageSurfaceHeight As Integer = 128
    Public Const SeparatorHeight As Integer = 1

    Private Shared ReadOnly LayoutStates As New ConditionalWeakTable(Of RibbonControl, RibbonLayoutState)()

    Private Sub New()
    End Sub

    Public Shared Sub Apply(ribbon As RibbonControl, _
                            host As Control, _
                            presentationMode As VelratoWorkspaceRibbonPresentationMode)
        If ribbon Is Nothing OrElse host Is Nothing OrElse ribbon.IsDisposed OrElse host.IsDisposed Then Return

        Dim hostWidth As Integer = Math.Max(1, host.ClientSize.Width)
        ' DPI is never taken below 96, so scaling can only enlarge the logical heights.
        Dim dpi As Integer = Math.Max(96, DeviceDpiOf(host))
        Dim skinName As String = DevExpress.LookAndFeel.UserLookAndFeel.Default.ActiveSkinName
        Dim state = LayoutStates.GetOrCreateValue(ribbon)
        ' Matches also rereads the live dock and heights. If other code moved or resized the
        ' ribbon or host, the layout is applied again even when the inputs are unchanged.
        If state.Matches(presentationMode, hostWidth, dpi, skinName, ribbon, host) Then Return

        ribbon.DrawGroupCaptions = DevExpress.Utils.DefaultBoolean.True
        ribbon.Dock = DockStyle.Top

        Dim logicalMinimum As Integer = If(presentationMode = VelratoWorkspaceRibbonPresentationMode.SingleSurface, _
                                           SingleSurfaceHeight, _
                                           PageSurfaceHeight)
        ' Example: PageSurface at 144 DPI gives Ceiling(128 × 1.5) = 192.
        Dim scaledMinimum As Integer = CInt(Math.Ceiling(logicalMinimum * (dpi / 96.0R)))
        Dim preferredHeight As Integer = logicalMinimum
        ' Measuring needs a handle. Without one the logical minimum is
        ' never above scaledMinimum, so scaledMinimum wins.
        If host.IsHandleCreated Then
            Dim measured As Size = ribbon.GetPreferredSize(New Size(hostWidth, 0))
            If measured.Height > 0 Then preferredHeight = measured.Height
        End If

        ' The larger of the scaled minimum and the measured height wins. With 192 scaled and a 150
        ' measurement, the ribbon is 192 high and the host 193, leaving one row for the separator.
        Dim ribbonHeight As Integer = Math.Max(scaledMinimum, preferredHeight)
        Dim hostHeight As Integer = ribbonHeight + SeparatorHeight
        ribbon.Height = ribbonHeight
        host.MinimumSize = New Size(0, hostHeight)
        If host.Height <> hostHeight Then host.Height = hostHeight

        host.PerformLayout()
        ribbon.Refresh()
        ' State is stored only after the resize finishes, so an exception above leaves the old
        ' values and the next call lays out again.
        state.Remember(presentationMode, hostWidth, dpi, skinName, ribbonHeight, hostHeight)
    End Sub

    Private NotInheritable Class RibbonLayoutState
        Public Property PresentationMode As VelratoWorkspaceRibbonPresentationMode
        Public Property HostWidth As Integer
        Public Property Dpi As Integer
        Public Property SkinName As String = String.Empty
        Public Property RibbonHeight As Integer
        Public Property HostHeight As Integer
        ''' <summary>
        ''' False on a new state, so the first Apply for a ribbon always lays out.
        ''' </summary>
        Public Property Initialized As Boolean

        Public Function Matches(presentationModeValue As VelratoWorkspaceRibbonPresentationMode, _
                                hostWidthValue As Integer, _
                                dpiValue As Integer, _
                                skinNameValue As String, _
                                ribbon As RibbonControl, _
                                host As Control) As Boolean
            ' Skin names compare ordinally, so a name differing only in case counts as a change.
            Return Initialized AndAlso
                   Me.PresentationMode = presentationModeValue AndAlso
                   Me.HostWidth = hostWidthValue AndAlso
                   Me.Dpi = dpiValue AndAlso
                   String.Equals(Me.SkinName, skinNameValue, StringComparison.Ordinal) AndAlso
                   ribbon.Dock = DockStyle.Top AndAlso
                   ribbon.Height = Me.RibbonHeight AndAlso
                   host.Height = Me.HostHeight AndAlso
                   host.MinimumSize.Height = Me.HostHeight
        End Function

        Public Sub Remember(presentationModeValue As VelratoWorkspaceRibbonPresentationMode, _
                            hostWidthValue As Integer, _
                            dpiValue As Integer, _
                            skinNameValue As String, _
                            ribbonHeightValue As Integer, _
                            hostHeightValue As Integer)
            Me.PresentationMode = presentationModeValue
            Me.HostWidth = hostWidthValue
            Me.Dpi = dpiValue
            Me.SkinName = skinNameValue
            Me.RibbonHeight = ribbonHeightValue
            Me.HostHeight = hostHeightValue
            Me.Initialized = True
        End Sub
    End Class

End Class
