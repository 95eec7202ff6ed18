' A dialog asks an accountant to confirm that they want to continue despite closing diagnostics,
' and to give a reason. The caller must set DialogTitle, ExplanationText and DiagnosticRows before
' showing it, because Load copies them into the caption, the label and the grid. Confirm is
' enabled only while the acknowledgement box is ticked and the reason memo is not blank.
' Confirming returns OK, and Escape returns Cancel. After that, OverrideReason gives the caller
' the reason text.
Imports DevExpress.XtraEditors

Public Class FrmFinancialValidationOverride

    Public Property DialogTitle As String = "قرار المحاسب بشأن ملاحظات الإقفال"
    Public Property ExplanationText As String = ""
    Public Property DiagnosticRows As DataTable
    ''' <summary>
    ''' Reads the memo live and trims it, so "  late invoice " comes back as "late invoice".
    ''' </summary>
    Public ReadOnly Property OverrideReason As String
        Get
            Return MemoReason.Text.Trim()
        End Get
    End Property

    Private Sub FrmFinancialValidationOverride_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = DialogTitle
        ExplanationLabel.Text = ExplanationText
        GridDiagnostics.DataSource = DiagnosticRows
        ' Sets the starting button state before any edit event fires, so Confirm begins disabled
        ' when both inputs are empty.
        UpdateConfirmState()
    End Sub

    Private Sub UpdateConfirmState()
        BtnConfirm.Enabled = CheckAcknowledgement.Checked AndAlso Not String.IsNullOrWhiteSpace(MemoReason.Text)
    End Sub

    ''' <summary>
    ''' Both editors share this handler, so any change to either input works out the button state
    ''' again.
    ''' </summary>
    Private Sub OverrideInputChanged(sender As Object, e As EventArgs) Handles CheckAcknowledgement.EditValueChanged, MemoReason.EditValueChanged
        UpdateConfirmState()
    End Sub

    Private Sub BtnConfirm_Click(sender As Object, e As EventArgs) Handles BtnConfirm.Click
        ' The same checks run again here, so the dialog can return OK only with a non-blank reason
        ' and a ticked acknowledgement.
        If String.IsNullOrWhiteSpace(MemoReason.Text) Then
            DevExpress.XtraEditors.XtraMessageBox.Show("اكتب سبب قرار الاستمرار.",
                                                       DialogTitle,
                                                       MessageBoxButtons.OK,
                                                       MessageBoxIcon.Warning)
            MemoReason.Focus()
            Return
        End If

        If Not CheckAcknowledgement.Checked Then
            DevExpress.XtraEditors.XtraMessageBox.Show("يجب تأكيد مراجعة الملاحظات وتحمل مسؤولية القرار المحاسبي.",
                                                       DialogTitle,
                                                       MessageBoxButtons.OK,
                                                       MessageBoxIcon.Warning)
            Return
        End If

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub FrmFinancialValidationOverride_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Only a plain Escape with no modifiers cancels, and only when ShouldClose(Me) returns
        ' True. Setting Handled keeps the key from further processing.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Centres both cell and header text. The column name is built from the field name, so "Amount"
    ''' gives "ColAmount".
    ''' </summary>
    Private Sub ConfigureGridColumn(column As DevExpress.XtraGrid.Columns.GridColumn,
                                    caption As String,
                                    fieldName As String,
                                    width As Integer,
                                    minimumWidth As Integer)
        column.AppearanceCell.Options.UseTextOptions = True
        column.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        column.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center

        column.AppearanceHeader.Options.UseTextOptions = True
        column.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        column.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center

        column.Caption = caption
        column.FieldName = fieldName
        column.MinWidth = minimumWidth
        column.Name = "Col" & fieldName
        column.Width = width
    End Sub

    ''' <summary>
    ''' Builds an icon-only button: the text is cleared, a 28x28 SVG sits centred in a 51x41 button,
    ''' and the tooltip carries the label. The button is also left out of the tab order.
    ''' </summary>
    Private Sub ConfigureActionButton(button As DevExpress.XtraEditors.SimpleButton,
                                      dockStyle As DockStyle,
                                      toolTip As String,
                                      image As DevExpress.Utils.Svg.SvgImage)
        button.Dock = dockStyle
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        button.ImageOptions.SvgImage = image
        button.ImageOptions.SvgImageSize = New Size(28, 28)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Size = New Size(51, 41)
        button.TabStop = False
        button.Text = ""
        button.ToolTip = toolTip
    End Sub

End Class
