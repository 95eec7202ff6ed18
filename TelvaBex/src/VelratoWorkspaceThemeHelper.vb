' Works out theme-aware colours from the active DevExpress skin and system colours, and applies
' them to panels, grids, chart series, editors, labels and rendered SVG icons. Text colours are
' chosen by luminance contrast: the theme's text colour is tried first, then black or white, and
' accent colours are blended toward readable text until they reach a 4.5 ratio. Rendered icons are
' cached per SVG image under a key that changes with skin, palette and window colour in dark
' themes. Semantic colours set on a control are held in a binding that reapplies them on each skin
' change and detaches itself when the control is disposed.
Option Strict On
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports DevExpress.LookAndFeel
Imports DevExpress.Skins
Imports DevExpress.Utils
Imports DevExpress.Utils.Design
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraCharts
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Utils.Drawing

Public NotInheritable Class VelratoWorkspaceThemeHelper

    ''' <summary>
    ''' Weak table so each control has at most one binding and the table does not keep a disposed or
    ''' unreferenced control alive.
    ''' </summary>
    Private Shared ReadOnly SemanticBindings As New ConditionalWeakTable(Of Control, SemanticColorBinding)()
    ''' <summary>
    ''' Per-SVG cache of rendered bitmaps keyed by palette key and size; entries are dropped with
    ''' the SvgImage they belong to.
    ''' </summary>
    Private Shared ReadOnly IconImages As New ConditionalWeakTable(Of SvgImage, Dictionary(Of String, Image))()

    Private Sub New()
    End Sub

    ''' <summary>
    ''' In light windows the key is always "original", so all light themes share one set of icons;
    ''' dark windows key on skin, palette and window ARGB so each dark variant renders its own.
    ''' </summary>
    Public Shared ReadOnly Property IconPaletteKey As String
        Get
            If Not IsDarkSurface(WindowColor) Then Return "original"
            Return UserLookAndFeel.Default.ActiveSkinName & "|" & UserLookAndFeel.Default.ActiveSvgPaletteName & "|" & WindowColor.ToArgb().ToString()
        End Get
    End Property

    ''' <summary>
    ''' Returns a cached bitmap when one exists for the current palette key and size, for example
    ''' "original|16x16"; otherwise it renders one, stores it and returns it. Null SVG gives
    ''' Nothing.
    ''' </summary>
    Public Shared Function RenderSvgIcon(svg As SvgImage, size As Size) As Image
        If svg Is Nothing Then Return Nothing
        Dim paletteKey As String = IconPaletteKey, cacheKey As String = paletteKey & "|" & size.Width.ToString() & "x" & size.Height.ToString(), cache As Dictionary(Of String, Image) = IconImages.GetOrCreateValue(svg)
        ' The lock makes the lookup and the later Add a single step, so two threads rendering the
        ' same key cannot both reach Add and throw on the duplicate.
        SyncLock cache
            Dim iconImage As Image = Nothing
            If cache.TryGetValue(cacheKey, iconImage) Then Return iconImage
            Dim palette As SvgPalette = Nothing
            ' In dark themes the skin palette is cloned, and its Gray and Black fill styles are
            ' replaced by the muted text colour when their contrast with the window is under 3.0,
            ' so dark glyphs stay visible.
            If paletteKey <> "original" Then
                palette = CType(SvgPaletteHelper.GetSvgPalette(UserLookAndFeel.Default, ObjectState.Normal), SvgPalette).Clone()
                Dim fallback As New SvgPalette()
                For Each styleName As String In {"Gray", "Black"}
                    If GetContrastRatio(WindowColor, palette.GetColorByStyleName(styleName, "fill")) < 3.0 Then fallback.Colors.Add(New SvgColor(styleName, GetMutedTextColor(WindowColor)))
                Next
                palette.CustomPalette = fallback
            End If
            iconImage = New SvgBitmap(svg).Render(size, palette, DefaultBoolean.False, DefaultBoolean.False)
            cache.Add(cacheKey, iconImage)
            Return iconImage
        End SyncLock
    End Function

    ''' <summary>
    ''' Each skin colour below falls back to a fixed RGB value when the skin has no colour of that
    ''' name or cannot be read.
    ''' </summary>
    Public Shared ReadOnly Property PrimaryColor As Color
        Get
            Return GetSkinColor("Primary", Color.FromArgb(37, 99, 235))
        End Get
    End Property

    Public Shared ReadOnly Property SuccessColor As Color
        Get
            Return GetSkinColor("Success", Color.FromArgb(5, 150, 105))
        End Get
    End Property

    Public Shared ReadOnly Property DangerColor As Color
        Get
            Return GetSkinColor("Danger", Color.FromArgb(220, 38, 38))
        End Get
    End Property

    Public Shared ReadOnly Property WarningColor As Color
        Get
            Return GetSkinColor("Warning", Color.FromArgb(217, 119, 6))
        End Get
    End Property

    ''' <summary>
    ''' System colours are looked up through the current look and feel, so skins can override them;
    ''' empty or transparent results fall back to the plain Windows colour.
    ''' </summary>
    Public Shared ReadOnly Property ControlColor As Color
        Get
            Return GetSystemColor(SystemColors.Control)
        End Get
    End Property

    Public Shared ReadOnly Property WindowColor As Color
        Get
            Return GetSystemColor(SystemColors.Window)
        End Get
    End Property

    Public Shared ReadOnly Property ControlTextColor As Color
        Get
            Return GetSystemColor(SystemColors.ControlText)
        End Get
    End Property

    Public Shared ReadOnly Property WindowTextColor As Color
        Get
            Return GetSystemColor(SystemColors.WindowText)
        End Get
    End Property

    Public Shared ReadOnly Property DisabledTextColor As Color
        Get
            Return GetSystemColor(SystemColors.GrayText)
        End Get
    End Property

    Public Shared ReadOnly Property HighlightColor As Color
        Get
            Return GetSystemColor(SystemColors.Highlight)
        End Get
    End Property

    Public Shared ReadOnly Property HotTrackedColor As Color
        Get
            ' Without a skin entry, hot-track is the control colour shifted 12% toward the primary
            ' colour.
            Return GetSkinColor("HotTrackedColor", Blend(ControlColor, PrimaryColor, 0.12F))
        End Get
    End Property

    Public Shared ReadOnly Property BorderColor As Color
        Get
            ' Border is 16% of the way from control background to control text, so it darkens in
            ' light themes and lightens in dark ones.
            Return Blend(ControlColor, ControlTextColor, 0.16F)
        End Get
    End Property

    ''' <summary>
    ''' Uses plain weighted RGB (not linearised); (30,30,30) gives about 0.12 and counts as dark,
    ''' white gives 1.0.
    ''' </summary>
    Public Shared Function IsDarkSurface(background As Color) As Boolean
        Return GetLuminance(background) < 0.42
    End Function

    ''' <summary>
    ''' Ratio of linear luminances, each offset by 0.05; black on white gives (1.05)/(0.05) = 21,
    ''' equal colours give 1.
    ''' </summary>
    Public Shared Function GetContrastRatio(background As Color, foreground As Color) As Double
        Dim backgroundLuminance As Double = RelativeLuminance(background)
        Dim foregroundLuminance As Double = RelativeLuminance(foreground)
        Return (Math.Max(backgroundLuminance, foregroundLuminance) + 0.05) / (Math.Min(backgroundLuminance, foregroundLuminance) + 0.05)
    End Function

    ''' <summary>
    ''' Takes whichever of window text or control text contrasts more; if that is still under 4.5,
    ''' falls back to black or white, whichever is stronger.
    ''' </summary>
    Public Shared Function GetTextColor(background As Color) As Color
        Dim windowText = WindowTextColor
        Dim controlText = ControlTextColor
        Dim primaryText = If(GetContrastRatio(background, windowText) >= GetContrastRatio(background, controlText), windowText, controlText)
        If GetContrastRatio(background, primaryText) >= 4.5 Then Return primaryText

        Return If(GetContrastRatio(background, Color.Black) >= GetContrastRatio(background, Color.White), Color.Black, Color.White)
    End Function

    Public Shared Function GetMutedTextColor(background As Color) As Color
        ' Starts 65% of the way from the background to readable text, then lets GetAccentTextColor
        ' push it further if that is still under 4.5.
        Return GetAccentTextColor(background, Blend(background, GetTextColor(background), 0.65F))
    End Function

    ''' <summary>
    ''' Walks up the parent chain for the first colour that is actually painted: a bordered panel
    ''' means ControlColor, an explicit appearance colour wins, and a fully opaque BackColor counts;
    ''' a null control or a chain of transparent parents ends in ControlColor.
    ''' </summary>
    Public Shared Function GetSurfaceColor(control As Control) As Color
        Dim current = control
        Do While current IsNot Nothing
            Dim panelItem = TryCast(current, PanelControl)
            If panelItem IsNot Nothing Then
                If panelItem.BorderStyle <> DevExpress.XtraEditors.Controls.BorderStyles.NoBorder Then Return ControlColor
                If panelItem.Appearance.Options.UseBackColor Then Return panelItem.Appearance.BackColor
            End If

            Dim xtraControl = TryCast(current, XtraUserControl)
            If xtraControl IsNot Nothing AndAlso xtraControl.Appearance.Options.UseBackColor Then Return xtraControl.Appearance.BackColor
            If current.BackColor.A = 255 Then Return current.BackColor
            current = current.Parent
        Loop

        Return ControlColor
    End Function

    ''' <summary>
    ''' Moves the accent toward readable text in 5% steps and returns the first blend that reaches
    ''' 4.5; step 20 is the readable colour itself, so the loop always succeeds unless
    ''' GetTextColor's own result is below 4.5, in which case that colour is returned anyway.
    ''' </summary>
    Public Shared Function GetAccentTextColor(background As Color, accent As Color) As Color
        If GetContrastRatio(background, accent) >= 4.5 Then Return accent

        Dim readableText As Color = GetTextColor(background)
        For [step] = 1 To 20
            Dim blended As Color = Blend(accent, readableText, [step] / 20.0F)
            If GetContrastRatio(background, blended) >= 4.5 Then Return blended
        Next

        Return readableText
    End Function

    Public Shared Function GetSemanticSurface(accent As Color) As Color
        ' Empty accent stays empty, which later means no background override; in dark themes the
        ' accent is toned down to 24% over ControlColor instead of being used at full strength.
        Return If(accent.IsEmpty, accent, If(IsDarkSurface(ControlColor), Blend(ControlColor, accent, 0.24F), accent))
    End Function

    Public Shared Sub ApplySemanticBackground(control As Control, accent As Color)
        If control Is Nothing OrElse control.IsDisposed Then Return
        ' Reuses the control's existing binding, so calling this again only changes accent and
        ' mode, and StyleChanged handlers never pile up.
        Dim colorBinding = SemanticBindings.GetValue(control, Function(target) New SemanticColorBinding(target))
        colorBinding.Accent = accent
        colorBinding.ForegroundOnly = False
        colorBinding.Apply()
    End Sub

    Public Shared Sub ApplySemanticForeground(control As Control, accent As Color)
        If control Is Nothing OrElse control.IsDisposed Then Return
        Dim colorBinding = SemanticBindings.GetValue(control, Function(target) New SemanticColorBinding(target))
        colorBinding.Accent = accent
        colorBinding.ForegroundOnly = True
        colorBinding.Apply()
    End Sub

    ''' <summary>
    ''' Only adjusts the foreground; a semi-transparent BackColor is first composited over
    ''' WindowColor by its alpha so the contrast is measured against what is really shown.
    ''' </summary>
    Public Shared Sub ApplySemanticAppearance(appearance As AppearanceObject)
        If appearance Is Nothing OrElse appearance.BackColor.IsEmpty Then Return
        Dim background As Color = If(appearance.BackColor.A = 255, appearance.BackColor, Blend(WindowColor, appearance.BackColor, appearance.BackColor.A / 255.0F))
        Dim foreground As Color = If(appearance.ForeColor.IsEmpty, GetTextColor(background), GetAccentTextColor(background, appearance.ForeColor))
        appearance.ForeColor = foreground
        appearance.Options.UseForeColor = True
    End Sub

    Public Shared ReadOnly Property IsDarkTheme As Boolean
        Get
            ' Same 0.42 threshold as IsDarkSurface, applied to ControlColor rather than the window
            ' colour.
            Return GetLuminance(ControlColor) < 0.42
        End Get
    End Property

    Public Shared Sub ApplySeriesColor(series As Series, color As Color)
        If series IsNot Nothing AndAlso series.View IsNot Nothing Then series.View.Color = color
    End Sub

    ''' <summary>
    ''' A bordered panel always gets ControlColor even when useWindowColor is True, which matches
    ''' what GetSurfaceColor reports for bordered panels.
    ''' </summary>
    Public Shared Sub ApplyPanel(panel As PanelControl, Optional useWindowColor As Boolean = True, Optional showBorder As Boolean = True)
        If panel Is Nothing OrElse panel.IsDisposed Then Return
        Dim hasBorder As Boolean = panel.BorderStyle <> DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        With panel.Appearance
            .BackColor = If(useWindowColor AndAlso Not hasBorder, WindowColor, ControlColor)
            .ForeColor = GetTextColor(.BackColor)
            .BorderColor = BorderColor
            .Options.UseBackColor = True
            .Options.UseForeColor = True
            .Options.UseBorderColor = showBorder
        End With
    End Sub

    Public Shared Sub ApplyGrid(view As GridView)
        ' AndAlso binds tighter than OrElse, so a view with no GridControl is still styled and
        ' only a disposed GridControl stops it.
        If view Is Nothing OrElse view.GridControl IsNot Nothing AndAlso view.GridControl.IsDisposed Then Return
        With view.Appearance
            .Empty.BackColor = WindowColor : .Empty.ForeColor = GetTextColor(WindowColor) : .Empty.Options.UseBackColor = True : .Empty.Options.UseForeColor = True
            .Row.BackColor = WindowColor : .Row.ForeColor = GetTextColor(WindowColor) : .Row.Options.UseBackColor = True : .Row.Options.UseForeColor = True
            .Row.Options.UseTextOptions = True : .Row.TextOptions.HAlignment = HorzAlignment.Center : .Row.TextOptions.VAlignment = VertAlignment.Center
            .HeaderPanel.BackColor = ControlColor : .HeaderPanel.ForeColor = GetTextColor(ControlColor) : .HeaderPanel.Options.UseBackColor = True : .HeaderPanel.Options.UseForeColor = True
            .HeaderPanel.Options.UseTextOptions = True : .HeaderPanel.TextOptions.HAlignment = HorzAlignment.Center : .HeaderPanel.TextOptions.VAlignment = VertAlignment.Center
            .FooterPanel.Options.UseTextOptions = True : .FooterPanel.TextOptions.HAlignment = HorzAlignment.Center : .FooterPanel.TextOptions.VAlignment = VertAlignment.Center
            .GroupRow.Options.UseTextOptions = True : .GroupRow.TextOptions.HAlignment = HorzAlignment.Center : .GroupRow.TextOptions.VAlignment = VertAlignment.Center
        End With
        If view.GridControl IsNot Nothing Then view.GridControl.BackColor = WindowColor
    End Sub

    ''' <summary>
    ''' Weight is clamped to 0..1 and the result is always opaque; Blend(white, black, 0.25) gives
    ''' 191 per channel after CInt rounding.
    ''' </summary>
    Public Shared Function Blend(background As Color, foreground As Color, foregroundWeight As Single) As Color
        Dim weight As Single = Math.Max(0.0F, Math.Min(1.0F, foregroundWeight)), remaining As Single = 1.0F - weight
        Return Color.FromArgb(255, CInt(background.R * remaining + foreground.R * weight), CInt(background.G * remaining + foreground.G * weight), CInt(background.B * remaining + foreground.B * weight))
    End Function

    ''' <summary>
    ''' Any exception from reading the skin, or an empty colour, returns the fallback, so the colour
    ''' properties never throw.
    ''' </summary>
    Private Shared Function GetSkinColor(colorName As String, fallback As Color) As Color
        Try
            Dim activeSkin = CommonSkins.GetSkin(UserLookAndFeel.Default)
            If activeSkin Is Nothing OrElse activeSkin.Colors Is Nothing Then Return fallback
            Dim skinColor = activeSkin.Colors.GetColor(colorName, fallback)
            Return If(skinColor.IsEmpty, fallback, skinColor)
        Catch
            Return fallback
        End Try
    End Function

    Private Shared Function GetSystemColor(fallback As Color) As Color
        Try
            Dim systemColor = LookAndFeelHelper.GetSystemColor(UserLookAndFeel.Default, fallback)
            Return If(systemColor.IsEmpty OrElse systemColor.A = 0, fallback, systemColor)
        Catch
            Return fallback
        End Try
    End Function

    Private Shared Function GetLuminance(color As Color) As Double
        Return (0.2126 * color.R + 0.7152 * color.G + 0.0722 * color.B) / 255.0
    End Function

    ''' <summary>
    ''' Relative luminance of gamma-decoded channels; this is what GetContrastRatio uses, unlike the
    ''' simpler GetLuminance.
    ''' </summary>
    Private Shared Function RelativeLuminance(color As Color) As Double
        Return 0.2126 * LinearChannel(color.R) + 0.7152 * LinearChannel(color.G) + 0.0722 * LinearChannel(color.B)
    End Function

    Private Shared Function LinearChannel(value As Byte) As Double
        Dim normalized As Double = value / 255.0
        ' sRGB decoding: values up to 0.04045 are linear, higher ones follow the 2.4 power curve.
        Return If(normalized <= 0.04045, normalized / 12.92, Math.Pow((normalized + 0.055) / 1.055, 2.4))
    End Function

    ''' <summary>
    ''' Keeps the latest accent and mode for one control and reapplies them after every global style
    ''' change until the control is disposed.
    ''' </summary>
    Private NotInheritable Class SemanticColorBinding
        Private ReadOnly _control As Control

        Public Sub New(control As Control)
            _control = control
            ' The control is rooted by the static StyleChanged event through this handler until
            ' Detach removes it.
            AddHandler UserLookAndFeel.Default.StyleChanged, AddressOf ThemeChanged
            AddHandler control.Disposed, AddressOf Detach
        End Sub

        Public Property Accent As Color
        Public Property ForegroundOnly As Boolean

        Public Sub Apply()
            ' A style change that arrives while the control is being torn down is ignored.
            If _control.IsDisposed OrElse _control.Disposing Then Return
            Dim background As Color = GetSemanticSurface(Accent)
            Dim foreground As Color = GetTextColor(If(background.IsEmpty, ControlColor, background))
            Dim edit = TryCast(_control, BaseEdit)
            Dim labelItem = TryCast(_control, LabelControl)
            If ForegroundOnly Then
                ' In foreground-only mode the accent is measured against the surface the text sits
                ' on: the window colour for editors, the parent's surface for other controls.
                background = If(edit IsNot Nothing, WindowColor, GetSurfaceColor(_control.Parent))
                foreground = If(Accent.IsEmpty, GetTextColor(background), GetAccentTextColor(background, Accent))
                If edit IsNot Nothing Then
                    edit.Properties.Appearance.ForeColor = foreground
                    ' An empty accent turns the override off, so the editor goes back to its skin
                    ' colour.
                    edit.Properties.Appearance.Options.UseForeColor = Not Accent.IsEmpty
                ElseIf labelItem IsNot Nothing Then
                    labelItem.Appearance.ForeColor = foreground
                    labelItem.Appearance.Options.UseForeColor = Not Accent.IsEmpty
                Else
                    _control.ForeColor = foreground
                End If
            ElseIf edit IsNot Nothing Then
                edit.Properties.Appearance.BackColor = background
                edit.Properties.Appearance.ForeColor = foreground
                edit.Properties.Appearance.Options.UseBackColor = Not background.IsEmpty
                edit.Properties.Appearance.Options.UseForeColor = Not background.IsEmpty
            ElseIf labelItem IsNot Nothing Then
                labelItem.Appearance.BackColor = background
                labelItem.Appearance.ForeColor = foreground
                labelItem.Appearance.Options.UseBackColor = Not background.IsEmpty
                labelItem.Appearance.Options.UseForeColor = Not background.IsEmpty
            Else
                ' Plain controls have no Use flags, so an empty background is assigned as-is and
                ' the foreground is still the text colour for ControlColor.
                _control.BackColor = background
                _control.ForeColor = foreground
            End If
        End Sub

        Private Sub ThemeChanged(sender As Object, e As EventArgs)
            Apply()
        End Sub

        ''' <summary>
        ''' Unhooks both events and drops the table entry, so a disposed control leaves nothing
        ''' behind.
        ''' </summary>
        Private Sub Detach(sender As Object, e As EventArgs)
            RemoveHandler UserLookAndFeel.Default.StyleChanged, AddressOf ThemeChanged
            RemoveHandler _control.Disposed, AddressOf Detach
            SemanticBindings.Remove(_control)
        End Sub
    End Class

End Class
