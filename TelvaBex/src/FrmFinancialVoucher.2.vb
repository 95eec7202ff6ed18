' Shared helpers that give the voucher form's DevExpress controls uniform settings: group boxes,
' tab pages, labels, editors, date editors, grid columns and buttons. Each method changes only the
' control passed in, so no state is shared between calls. Icons are stored in the resource manager
' as strings of SVG markup and turned into images by LoadSvg. ConfigurePage and ConfigureCommand
' use it, while ConfigureRailCommand takes an image that is already loaded. ConfigureDate builds
' on ConfigureEditor, and CenterColumns only reaches columns that already exist, so it must run
' after the AddColumn calls.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Partial Class FrmFinancialVoucher
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The resource value is read as text and encoded to UTF-8 bytes so the SVG parser can read it
    ''' from a stream. A key with no string resource yields Nothing, which GetBytes rejects with an
    ''' exception.
    ''' </summary>
    Private Shared Function LoadSvg(resources As ComponentResourceManager, key As String) As DevExpress.Utils.Svg.SvgImage
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    Private Shared Sub ConfigureGroup(group As DevExpress.XtraEditors.GroupControl, name As String, caption As String)
        group.Name = name
        group.Text = caption
        group.Padding = New Padding(2)
        group.AppearanceCaption.Font = New Drawing.Font("Segoe UI", 9.5!, Drawing.FontStyle.Bold)
        ' UseFont must be set, or the caption keeps the skin's font and ignores the bold one
        ' assigned above.
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    Private Shared Sub ConfigurePage(page As DevExpress.XtraTab.XtraTabPage, name As String, caption As String, iconKey As String, resources As ComponentResourceManager)
        page.Name = name
        page.Text = caption
        page.Padding = New Padding(4)
        page.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        page.ImageOptions.SvgImageSize = New Drawing.Size(18, 18)
    End Sub

    Private Shared Sub ConfigureLabel(label As DevExpress.XtraEditors.LabelControl, name As String, caption As String)
        label.Name = name
        label.Text = caption
        ' Fill docking with auto-size turned off lets the label take its whole layout cell. The
        ' text is then right-aligned and vertically centred inside that cell.
        label.Dock = DockStyle.Fill
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.Options.UseTextOptions = True
    End Sub

    ''' <summary>
    ''' Turning AutoHeight off lets a Fill-docked editor stretch to the cell height instead of
    ''' keeping its font-based height. The margins leave 4 pixels above and below.
    ''' </summary>
    Private Shared Sub ConfigureEditor(editor As DevExpress.XtraEditors.BaseEdit)
        editor.Dock = DockStyle.Fill
        editor.Margin = New Padding(3, 4, 3, 4)
        editor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        editor.Properties.Appearance.Options.UseTextOptions = True

        ' TryCast gives Nothing for other property types, so those editors keep their default
        ' automatic height.
        Dim textEdit As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit = TryCast(editor.Properties, DevExpress.XtraEditors.Repository.RepositoryItemTextEdit)
        If textEdit IsNot Nothing Then
            textEdit.AutoHeight = False
        End If

        Dim lookup As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit = TryCast(editor.Properties, DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit)
        If lookup IsNot Nothing Then
            lookup.AutoHeight = False
        End If
    End Sub

    Private Shared Sub ConfigureDate(editor As DevExpress.XtraEditors.DateEdit, name As String)
        editor.Name = name
        ConfigureEditor(editor)
        ' The default buttons are replaced with a single combo button, both on the editor and on
        ' its calendar's time part.
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        editor.Properties.CalendarTimeProperties.Buttons.Clear()
        editor.Properties.CalendarTimeProperties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        ' Display, edit and mask formats all use the same pattern, so a date shows and is typed
        ' the same way: four-digit year, month and day joined by dashes.
        editor.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        editor.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        editor.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        editor.Properties.EditFormat.FormatString = "yyyy-MM-dd"
        editor.Properties.Mask.EditMask = "yyyy-MM-dd"
        editor.Properties.Mask.UseMaskAsDisplayFormat = True
    End Sub

    ''' <summary>
    ''' VisibleIndex sets the column's position among the visible columns. A Nothing repository
    ''' leaves the grid's default in-place editor for that column.
    ''' </summary>
    Private Shared Sub AddColumn(view As DevExpress.XtraGrid.Views.Grid.GridView, name As String, fieldName As String, caption As String, visibleIndex As Integer, width As Integer, minWidth As Integer, repository As DevExpress.XtraEditors.Repository.RepositoryItem)
        Dim column As New DevExpress.XtraGrid.Columns.GridColumn() With {
            .Name = name,
            .FieldName = fieldName,
            .Caption = caption,
            .Visible = True,
            .VisibleIndex = visibleIndex,
            .Width = width,
            .MinWidth = minWidth
        }
        If repository IsNot Nothing Then
            column.ColumnEdit = repository
        End If
        view.Columns.Add(column)
    End Sub

    ''' <summary>
    ''' Alignment is set on the view-wide header and row appearances and again on each column's own
    ''' appearances. This is needed because column-level settings take effect over the view-level
    ''' ones.
    ''' </summary>
    Private Shared Sub CenterColumns(view As DevExpress.XtraGrid.Views.Grid.GridView)
        Dim appearances() As DevExpress.Utils.AppearanceObject =
        {
            view.Appearance.HeaderPanel,
            view.Appearance.Row
        }

        For Each appearance As DevExpress.Utils.AppearanceObject In appearances
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next

        For Each column As DevExpress.XtraGrid.Columns.GridColumn In view.Columns
            Dim columnAppearances() As DevExpress.Utils.AppearanceObject =
            {
                column.AppearanceHeader,
                column.AppearanceCell
            }

            For Each appearance As DevExpress.Utils.AppearanceObject In columnAppearances
                appearance.Options.UseTextOptions = True
                appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            Next
        Next
    End Sub

    ''' <summary>
    ''' The button shows only its icon: Text is cleared, and the caption goes into AccessibleName
    ''' and the tooltip. For example, caption "Save" and hint "store the voucher" give the tooltip
    ''' "Save — store the voucher".
    ''' </summary>
    Private Shared Sub ConfigureCommand(button As DevExpress.XtraEditors.SimpleButton, name As String, caption As String, hint As String, iconKey As String, resources As ComponentResourceManager)
        button.Name = name
        button.AccessibleName = caption
        button.Text = String.Empty
        button.ToolTip = caption & " — " & hint
        ' Fixing RightToLeft to No keeps the icon layout from following a right-to-left setting on
        ' the parent.
        button.RightToLeft = Windows.Forms.RightToLeft.No
        button.Size = New Drawing.Size(42, 41)
        button.Margin = New Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New Drawing.Size(32, 32)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
    End Sub

    ''' <summary>
    ''' The icon is passed in already loaded. The caption is used only as the accessible name, and
    ''' the tooltip shows the hint alone. TabStop is off, so these buttons are skipped by keyboard
    ''' tabbing.
    ''' </summary>
    Private Shared Sub ConfigureRailCommand(button As DevExpress.XtraEditors.SimpleButton, name As String, caption As String, hint As String, icon As DevExpress.Utils.Svg.SvgImage)
        button.Name = name
        button.AccessibleName = caption
        button.Dock = DockStyle.Right
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        button.ImageOptions.SvgImage = icon
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Size = New Drawing.Size(51, 41)
        button.TabStop = False
        button.ToolTip = hint
    End Sub

    ''' <summary>
    ''' The button keeps its caption in Text but is hidden, sized to zero and removed from the tab
    ''' order, so it never shows in the layout.
    ''' </summary>
    Private Shared Sub ConfigureCarrier(button As DevExpress.XtraEditors.SimpleButton, name As String, caption As String)
        button.Name = name
        button.Text = caption
        button.TabStop = False
        button.Visible = False
        button.Size = New Drawing.Size(0, 0)
    End Sub

End Class
