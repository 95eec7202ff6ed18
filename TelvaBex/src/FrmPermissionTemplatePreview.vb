' Shows a permission template plan as a modal preview. The constructor fills the header,
' description and status text from the plan's profile and counts, binds the plan's preview table
' to the grid, and enables Apply only when the plan can be applied. The caller's book table is
' copied. Book choices made through the per-row books dialog therefore land on the copy, and the
' caller reads them back from SelectedBooks after an OK result, while cancelling leaves the
' caller's table untouched. Applying and book selection both re-check the plan's CanApply.
Imports System.Globalization
Imports PrivaFen

Public Class FrmPermissionTemplatePreview
    Private ReadOnly Plan As SilaPermissionTemplatePlan
    ''' <summary>
    ''' Holds the form's own copy of the book table, or Nothing when no table was passed, in which
    ''' case book selection does nothing.
    ''' </summary>
    Private _SelectedBooks As DataTable
    Public ReadOnly Property SelectedBooks As DataTable
        Get
            Return _SelectedBooks
        End Get
    End Property
    ''' <summary>
    ''' proposal must not be Nothing, since its Profile is read directly; a missing Profile only
    ''' switches the header to an unknown-template text and blanks the description.
    ''' </summary>
    Public Sub New(proposal As SilaPermissionTemplatePlan, books As DataTable)
        InitializeComponent()
        Plan = proposal
        _SelectedBooks = If(books Is Nothing, Nothing, books.Copy())
        HeaderLabel.Text = "معاينة القالب: " & If(proposal.Profile Is Nothing, "غير معروف", proposal.Profile.Name)
        DescriptionLabel.Text = If(proposal.Profile Is Nothing, String.Empty, proposal.Profile.DeniedSummary)
        If proposal.Profile IsNot Nothing Then
            ' Invariant culture with the "0.##" format drops trailing zeros, so 12.50 shows as
            ' "12.5" and 15 shows as "15".
            If proposal.Profile.DiscountPercent.HasValue Then DescriptionLabel.Text &= "  أقصى خصم: " & proposal.Profile.DiscountPercent.Value.ToString("0.##", CultureInfo.InvariantCulture) & "٪."
            ' In VB a Nothing string compares equal to String.Empty, so a Nothing WorkNeeds is
            ' skipped as well as an empty one.
            If proposal.Profile.WorkNeeds <> String.Empty Then DescriptionLabel.Text &= "  يحتاج المستخدم: " & proposal.Profile.WorkNeeds
        End If
        BooksGrid.DataSource = proposal.Preview
        BtnApply.Enabled = proposal.CanApply
        ' The status line joins the apply hint with the plan's blocker and unavailable counts, for
        ' example 0 and 2 when only two items are unavailable.
        StatusLabel.Text = If(proposal.CanApply, "يطبّق على مسودة الدور فقط؛ لا حفظ حتى تخزين الدور.", "لا يمكن تطبيق القالب قبل اكتمال إجراءاته؛ اختيارات الدور الحالية محفوظة.") & "  |  غير جاهز: " & proposal.Blockers.Count & "  |  غير متاح: " & proposal.Unavailable.Count & "  |  الدفاتر لا تمنح إجراءات، وإلغاء المعاينة لا يغيرها."
    End Sub
    Private Sub BtnApply_Click(sender As Object, e As EventArgs) Handles BtnApply.Click
        ' Setting DialogResult on a modal form closes it; the check repeats the rule behind the
        ' button's Enabled state, so OK is only returned for an applicable plan.
        If Plan.CanApply Then DialogResult = DialogResult.OK
    End Sub
    Private Sub BtnSelect_Click(sender As Object, e As EventArgs) Handles BtnSelect.Click
        Dim row = BooksView.GetFocusedDataRow()
        If row Is Nothing OrElse SelectedBooks Is Nothing OrElse Not Plan.CanApply Then Return
        ' The preview table must have Resource and Function columns; Convert.ToString turns DBNull
        ' into an empty string.
        Dim resource = Convert.ToString(row("Resource"))
        ' Books are offered only for a resource that some granted key maps to through the catalog,
        ' matched ignoring case, and that has at least one document type; otherwise the click
        ' returns silently.
        If Not Plan.GrantedKeys.Any(Function(key) SilaPermissionCatalog.Find(key) IsNot Nothing AndAlso String.Equals(SilaPermissionCatalog.Find(key).ResourceKey, resource, StringComparison.OrdinalIgnoreCase)) OrElse VelratoPermissionBookSelection.DocumentTypes(resource).Length = 0 Then Return
        Using dialog As New FrmPermissionBooks(SelectedBooks, resource, Convert.ToString(row("Function")))
            ' Only an OK result writes the dialog's selection into the copied table, so cancelling
            ' the books dialog changes nothing.
            If dialog.ShowDialog(Me) = DialogResult.OK Then VelratoPermissionBookSelection.ApplyDraft(SelectedBooks, resource, dialog.Selection)
        End Using
    End Sub
    Private Sub FrmPermissionTemplatePreview_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Only a plain Escape is handled, and only when VelratoEscClose allows it. Handled stops the
        ' key from being processed further.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            DialogResult = DialogResult.Cancel
            Close()
        End If
    End Sub

    Private Sub AddBookColumn(field As String, caption As String, index As Integer, width As Integer)
        ' The column name is "col" plus the field, so field Resource gives colResource; editing is
        ' switched off to keep the grid read-only.
        Dim column As New DevExpress.XtraGrid.Columns.GridColumn() With {
            .Name = "col" & field,
            .FieldName = field,
            .Caption = caption,
            .Visible = True,
            .VisibleIndex = index,
            .Width = width
        }
        column.OptionsColumn.AllowEdit = False
        BooksView.Columns.Add(column)
        SilaGridAlignment.CenterColumn(column)
    End Sub

    ''' <summary>
    ''' Gives a command button a uniform look: a fixed 120×41 size, light paint style and a 20×20
    ''' icon to the right of the text.
    ''' </summary>
    Private Shared Sub ConfigureCommand(button As DevExpress.XtraEditors.SimpleButton, name As String, caption As String, hint As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager)
        button.Name = name
        button.Text = caption
        button.ToolTip = hint
        button.AccessibleName = caption
        button.Size = New Size(120, 41)
        button.Margin = New Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        button.ImageOptions.SvgImageSize = New Size(20, 20)
        ' The resource entry for iconKey holds SVG markup as text. It is encoded as UTF-8 bytes so
        ' SvgImage.FromStream can parse it, and the stream is disposed once the image is loaded.
        Using stream As New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(iconKey)))
            button.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(stream)
        End Using
    End Sub
End Class
