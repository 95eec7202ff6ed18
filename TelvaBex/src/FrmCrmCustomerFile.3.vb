' Styles the customer file's info labels and four summary tiles from the workspace theme helper,
' builds the overflow menu, and handles the Escape and F5 keys. The menu reuses each toolbar
' button's text and SVG icon and runs the same Crm actions the buttons trigger. When the menu
' closes, focus returns to the deals grid and the focused-row handler is called with null
' arguments.
Imports DevExpress.Utils
Imports DevExpress.Utils.Design
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports System.Drawing
Imports System.Linq
Imports System.Windows.Forms

Partial Public Class FrmCrmCustomerFile
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub ApplyCardTheme()
        ' The tile background blends the control and window colors with weight 0.55, and the tile
        ' labels pick their text colors against that blend.
        Dim cardBg = VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.ControlColor, VelratoWorkspaceThemeHelper.WindowColor, 0.55F)
        Dim muted = VelratoWorkspaceThemeHelper.GetMutedTextColor(VelratoWorkspaceThemeHelper.ControlColor)
        For Each lbl In {LblPhone, LblOwner, LblSource, LblLastContact, LblLocation}
            lbl.Appearance.ForeColor = muted
            lbl.Appearance.Options.UseForeColor = True
        Next
        ' Accents pair with tiles by index: BalanceTile gets SuccessColor, DealsTile PrimaryColor,
        ' ActivitiesTile WarningColor and CasesTile DangerColor, so both arrays must keep the same
        ' length and order.
        Dim accents = {VelratoWorkspaceThemeHelper.SuccessColor, VelratoWorkspaceThemeHelper.PrimaryColor, VelratoWorkspaceThemeHelper.WarningColor, VelratoWorkspaceThemeHelper.DangerColor}
        Dim tiles = {BalanceTile, DealsTile, ActivitiesTile, CasesTile}
        For i As Integer = 0 To tiles.Length - 1
            tiles(i).Appearance.BackColor = cardBg
            tiles(i).Appearance.Options.UseBackColor = True
            tiles(i).BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
            For Each lbl As DevExpress.XtraEditors.LabelControl In tiles(i).Controls.OfType(Of DevExpress.XtraEditors.LabelControl)()
                ' A label docked to the top counts as the tile header and gets muted text; every
                ' other label gets the tile's accent color.
                Dim isHeader = lbl.Dock = DockStyle.Top
                lbl.Appearance.ForeColor = If(isHeader, VelratoWorkspaceThemeHelper.GetMutedTextColor(cardBg), VelratoWorkspaceThemeHelper.GetAccentTextColor(cardBg, accents(i)))
                lbl.Appearance.Options.UseForeColor = True
            Next
        Next
        ' Forces the avatar to repaint with the new colors.
        Avatar.Invalidate()
    End Sub

    Private Sub BtnMore_Click(sender As Object, e As EventArgs) Handles BtnMore.Click
        Dim menu As New ContextMenuStrip With {
            .RightToLeft = RightToLeft.Yes,
            .Font = New Font("Segoe UI", 10.0F)
        }
        Dim miQ = menu.Items.Add(BtnQuotation.Text, SvgIcon(BtnQuotation), Sub() CrmOpenQuotation())
        ' Only the quotation entry copies its button's enabled state and tooltip; the other
        ' entries are always enabled.
        miQ.Enabled = BtnQuotation.Enabled
        miQ.ToolTipText = BtnQuotation.ToolTip
        menu.Items.Add(BtnPartyCard.Text, SvgIcon(BtnPartyCard), Sub() CrmOpenPartyCard())
        menu.Items.Add(BtnArchive.Text, SvgIcon(BtnArchive), Sub() CrmArchivePerson())
        If locationReady Then
            menu.Items.Add(BtnLocation.Text, SvgIcon(BtnLocation), Sub() CrmShowLocation())
        End If
        menu.Items.Add(New ToolStripSeparator())
        ' The "(F5)" suffix is only label text; the key itself is handled in ProcessCmdKey, which
        ' runs RefreshAll through SafeRun.
        menu.Items.Add(BtnRefresh.Text & "  (F5)", SvgIcon(BtnRefresh), Sub() CrmReloadDetails())
        AddHandler menu.Closed, Sub(s As Object, ev As System.Windows.Forms.ToolStripDropDownClosedEventArgs)
                                    DealsGrid.Focus()
                                    DealsView_FocusedRowChanged(Nothing, Nothing)
                                End Sub
        ' Opens the menu just below the button's left edge.
        menu.Show(BtnMore, New Point(0, BtnMore.Height))
    End Sub

    Private Shared Function SvgIcon(button As SimpleButton) As Image
        ' Without an SVG image the menu entry shows no icon.
        If button.ImageOptions.SvgImage Is Nothing Then Return Nothing
        Return DevExpress.Utils.Svg.SvgBitmap.Create(button.ImageOptions.SvgImage).Render(New Size(16, 16), Nothing, DefaultBoolean.Default, DefaultBoolean.Default)
    End Function

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' Returning True stops Escape and F5 from reaching the focused control.
        If keyData = Keys.Escape Then
            Me.Close()
            Return True
        End If
        If keyData = Keys.F5 Then
            SafeRun(AddressOf RefreshAll)
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            If disposing AndAlso (Not components Is Nothing) Then
                components.Dispose()
            End If
        Finally
            ' The Finally block runs the base Dispose even if disposing the components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
