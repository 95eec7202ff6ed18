' Provides shared theming for CRM screens: category colors, SVG button icons, and a recursive pass
' that restyles a control tree from the workspace theme helper's current colors. StyleButton
' records each button's icon key and primary flag in a weak table, so every later theme pass can
' rebuild that button's icon in the new primary color. Attach runs ApplyTheme immediately and
' again on every global look-and-feel style change until the form is disposed, calling the
' optional callback after each pass.
Imports System.ComponentModel
Imports System.Drawing
Imports System.IO
Imports System.Text
Imports System.Runtime.CompilerServices
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Public NotInheritable Class VelratoCrmUi
    ''' <summary>
    ''' A ConditionalWeakTable does not keep its key alive, so a button's entry disappears once the
    ''' button is garbage-collected.
    ''' </summary>
    Private Shared ReadOnly styles As New ConditionalWeakTable(Of SimpleButton, ButtonStyle)()

    ''' <summary>
    ''' Any key not listed, including Nothing or an empty string, falls through to the primary
    ''' color; "Info" is a blend of primary and success with a weight of 0.45.
    ''' </summary>
    Public Shared Function CategoryColor(key As String) As Color
        Select Case key
            Case "Info" : Return VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.PrimaryColor, VelratoWorkspaceThemeHelper.SuccessColor, 0.45F)
            Case "Success" : Return VelratoWorkspaceThemeHelper.SuccessColor
            Case "Warning" : Return VelratoWorkspaceThemeHelper.WarningColor
            Case "Danger" : Return VelratoWorkspaceThemeHelper.DangerColor
            Case "Neutral" : Return VelratoWorkspaceThemeHelper.DisabledTextColor
            Case Else : Return VelratoWorkspaceThemeHelper.PrimaryColor
        End Select
    End Function

    ''' <summary>
    ''' Five keys reuse icons stored in other forms' resources. Every other key is drawn as a 32x32
    ''' SVG in the primary color read at call time, so calling this again after a theme change gives
    ''' a recolored icon.
    ''' </summary>
    Public Shared Function Icon(Optional key As String = "Crm") As SvgImage
        ' The resource name is built from the key, e.g. "Save" gives
        ' "BtnSave.ImageOptions.SvgImage".
        If key = "Save" OrElse key = "Refresh" OrElse key = "New" Then Return CType(New ComponentResourceManager(GetType(FrmFixedAssetType)).GetObject($"Btn{key}.ImageOptions.SvgImage"), SvgImage)
        If key = "Close" Then Return CType(New ComponentResourceManager(GetType(FrmItemJardValueAudit)).GetObject("BtnClose.ImageOptions.SvgImage"), SvgImage)
        If key = "Document" OrElse key = "Export" Then Return CType(New ComponentResourceManager(GetType(FrmFatora)).GetObject("BtnCopyFatora.ImageOptions.SvgImage"), SvgImage)
        ' This HTML color string is used as the group fill and, for "Attach", as the stroke color.
        Dim color = ColorTranslator.ToHtml(VelratoWorkspaceThemeHelper.PrimaryColor)
        Dim body As String
        Select Case key
            Case "Filter", "ClearFilter" : body = "<path d='M3 5h26L19 17v10l-6-3v-7z'/>"
            Case "Send" : body = "<path d='M3 4l27 12L3 28l5-10 13-2-13-2z'/>"
            Case "Pipeline", "Deal" : body = "<path d='M3 18h7v11H3zM13 11h7v18h-7zM23 3h7v26h-7z'/>"
            Case "Activity" : body = "<path d='M4 5h24v24H4z'/><path fill='white' d='M7 11h18v15H7z'/><path d='M10 2h3v7h-3zM20 2h3v7h-3zM10 19l3-3 3 4 6-6 2 3-9 8z'/>"
            Case "Party", "Contact", "Owner", "Access" : body = "<circle cx='12' cy='9' r='6'/><path d='M2 29v-5a10 10 0 0120 0v5zM24 4a6 6 0 010 11 10 10 0 016 10v4h-5V24a13 13 0 00-4-10 8 8 0 003-10'/>"
            Case "Case" : body = "<path d='M3 16a13 13 0 0126 0v11h-8V15h5a10 10 0 00-20 0h5v12H3zM18 27h9v3h-9z'/>"
            Case "Edit", "Note" : body = "<path d='M3 29l2-9L22 3l7 7-17 17z'/>"
            ' This icon is an unfilled stroked outline, so it needs its own stroke color instead
            ' of relying on the group fill.
            Case "Attach" : body = "<path fill='none' stroke='" & color & "' stroke-width='4' d='M12 22l11-11a4 4 0 00-6-6L5 17a7 7 0 0010 10L28 14M10 20l10-10'/>"
            Case Else : body = "<path d='M2 3h21v16H10l-6 5v-5H2zM25 10h5v17h-5v4l-6-4h-7v-5h13z'/><path fill='white' d='M6 8h13v2H6zM6 13h9v2H6z'/>"
        End Select
        ' The image is parsed from the stream before the Using block disposes it.
        Using stream As New MemoryStream(Encoding.UTF8.GetBytes($"<svg xmlns='http://www.w3.org/2000/svg' width='32' height='32' viewBox='0 0 32 32'><g fill='{color}'>{body}</g></svg>"))
            Return SvgImage.FromStream(stream)
        End Using
    End Function

    ''' <summary>
    ''' The old entry is removed first because ConditionalWeakTable.Add throws on an existing key,
    ''' which lets a button be restyled. The name becomes "crm" plus the key, e.g. "crmSave".
    ''' </summary>
    Public Shared Sub StyleButton(button As SimpleButton, key As String, Optional primary As Boolean = False)
        styles.Remove(button)
        styles.Add(button, New ButtonStyle() With {.Key = key, .Primary = primary})
        button.Name = $"crm{key}"
        button.ImageOptions.SvgImageSize = New Size(24, 24)
        button.MinimumSize = New Size(96, 40) : button.Height = 40
        button.Padding = New Padding(8, 0, 8, 0) : button.Margin = New Padding(4)
        button.Appearance.Font = New Font("Segoe UI", 10.0F)
        ApplyButton(button)
    End Sub

    ''' <summary>
    ''' A button never passed to StyleButton is left untouched. Clearing UseBackColor and
    ''' UseForeColor lets the skin's colors apply, while font weight marks primary buttons.
    ''' </summary>
    Private Shared Sub ApplyButton(button As SimpleButton)
        Dim style As ButtonStyle = Nothing
        If styles.TryGetValue(button, style) Then
            button.ImageOptions.SvgImage = Icon(style.Key)
            button.Appearance.Options.UseBackColor = False : button.Appearance.Options.UseForeColor = False
            button.Appearance.Font = New Font("Segoe UI", 10.0F, If(style.Primary, FontStyle.Bold, FontStyle.Regular))
        End If
    End Sub

    Public Shared Sub Attach(form As Form, Optional afterTheme As Action = Nothing)
        ' The handler captures the form, and the IsDisposed check skips theming for a form that is
        ' already disposed.
        Dim handler As EventHandler = Sub(sender, e)
                                          If form.IsDisposed Then Return
                                          ApplyTheme(form)
                                          If afterTheme IsNot Nothing Then afterTheme()
                                      End Sub
        AddHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, handler
        ' Unsubscribing on dispose keeps the static StyleChanged event from holding the form alive
        ' and calling into it.
        AddHandler form.Disposed, Sub() RemoveHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, handler
        ApplyTheme(form) : If afterTheme IsNot Nothing Then afterTheme()
    End Sub

    ''' <summary>
    ''' Metric cards, grids and editors return without visiting their children. Buttons, labels,
    ''' panels and all other controls fall through to the recursive loop over child controls.
    ''' </summary>
    Public Shared Sub ApplyTheme(root As Control)
        If root Is Nothing OrElse root.IsDisposed Then Return
        If TypeOf root Is UcSilaWorkspaceMetricCard Then
            Dim card = CType(root, UcSilaWorkspaceMetricCard) : card.ApplyWorkspaceTheme() : card.AccentColor = VelratoWorkspaceThemeHelper.PrimaryColor : Return
        ElseIf TypeOf root Is SimpleButton Then
            ApplyButton(CType(root, SimpleButton))
        ElseIf TypeOf root Is GridControl Then
            For Each view As BaseView In CType(root, GridControl).ViewCollection
                If TypeOf view Is GridView Then VelratoWorkspaceThemeHelper.ApplyGrid(CType(view, GridView))
            Next
            Return
        ElseIf TypeOf root Is LabelControl Then
            ' The label's text color is chosen against its parent's surface color, not its own.
            Dim label = CType(root, LabelControl) : label.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(VelratoWorkspaceThemeHelper.GetSurfaceColor(label.Parent)) : label.Appearance.Options.UseForeColor = True : label.Appearance.Options.UseBackColor = False
        ElseIf TypeOf root Is PanelControl Then
            VelratoWorkspaceThemeHelper.ApplyPanel(CType(root, PanelControl), True, True)
        ElseIf TypeOf root Is BaseEdit Then
            Dim edit = CType(root, BaseEdit) : edit.Properties.Appearance.Font = New Font("Segoe UI", 10.0F) : edit.Properties.Appearance.Options.UseBackColor = False : edit.Properties.Appearance.Options.UseForeColor = False : Return
        Else
            ' Controls of any other type get the window background and a text color picked to
            ' contrast with it.
            root.BackColor = VelratoWorkspaceThemeHelper.WindowColor
            root.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(root.BackColor)
        End If
        For Each child As Control In root.Controls : ApplyTheme(child) : Next
    End Sub

    ''' <summary>
    ''' Holds the arguments of the last StyleButton call for one button, so that ApplyButton can
    ''' repeat the styling.
    ''' </summary>
    Private Class ButtonStyle
        Public Key As String
        Public Primary As Boolean
    End Class
End Class
