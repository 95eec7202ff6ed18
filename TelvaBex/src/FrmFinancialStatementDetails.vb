' Shows a grid of financial-statement detail rows, opens the journal entry behind the focused row
' and, optionally, saves an equity-movement classification for that row. The caller sets Details,
' DetailsTitle and EnableEquityClassification before the form loads, because Load reads them only
' once. Double-clicking or the open button passes the row's QaidID and DocumentType to
' FrmQaidMaly, which is shown modeless. Saving checks the row and movement choice, sends the row's
' IDNumber and a code to SilaFinancialStatementsService, and raises ClassificationChanged on
' success.
Imports DevExpress.XtraEditors

Public Class FrmFinancialStatementDetails

    ''' <summary>
    ''' Codes sent to the service, matched by position to the eight combo items added in Load, so
    ''' both lists must keep the same order and length.
    ''' </summary>
    Private Shared ReadOnly MovementCodes() As String = {
        "CONTRIBUTION",
        "DISTRIBUTION",
        "WITHDRAWAL",
        "CAPITAL_REDUCTION",
        "INTERNAL_TRANSFER",
        "OTHER",
        "PROFIT_TRANSFER",
        "OCI_TRANSFER"
    }
    Public Property Details As DataTable
    Public Property DetailsTitle As String
    Public Property EnableEquityClassification As Boolean
    Public Property ClassificationChanged As Boolean

    ''' <summary>
    ''' Applies caption, binding field, width and position, makes the column visible, and centers
    ''' cell and header text both ways.
    ''' </summary>
    Private Sub ConfigureColumn(ByVal column As DevExpress.XtraGrid.Columns.GridColumn,
                                ByVal caption As String, ByVal fieldName As String, ByVal width As Integer, ByVal visibleIndex As Integer)
        column.Caption = caption
        column.FieldName = fieldName
        column.Width = width
        column.Visible = True
        column.VisibleIndex = visibleIndex
        column.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        column.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        column.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        column.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
    End Sub

    ''' <summary>
    ''' Docks the button right at 104x41 with a 20x20 SVG to the right of the caption; TabStop is
    ''' off, so Tab skips it.
    ''' </summary>
    Private Sub ConfigureButton(ByVal button As DevExpress.XtraEditors.SimpleButton, ByVal caption As String,
                                ByVal toolTip As String, ByVal image As DevExpress.Utils.Svg.SvgImage)
        button.Dock = System.Windows.Forms.DockStyle.Right
        button.Size = New System.Drawing.Size(104, 41)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = image
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        button.Text = caption
        button.ToolTip = toolTip
        button.AccessibleName = caption
        button.TabStop = False
    End Sub

    Private Sub FrmFinancialStatementDetails_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        If Not String.IsNullOrWhiteSpace(DetailsTitle) Then
            TitleLabel.Text = DetailsTitle.Trim()
        End If
        ' Falls back to a service-built details table when Details is Nothing, so the grid always
        ' has a table to bind.
        GridDetails.DataSource = If(Details, SilaFinancialStatementsService.CreateDetailsTable())
        MovementType.Properties.Items.Clear()
        MovementType.Properties.Items.AddRange(New Object() {
                                               "مساهمة أو زيادة رأس المال",
                                               "توزيعات أرباح",
                                               "مسحوبات",
                                               "تخفيض رأس المال",
                                               "تحويل بين مكونات حقوق الملكية",
                                               "حركة مباشرة أخرى",
                                               "تحويل ربح الفترة",
                                               "تحويل الدخل الشامل الآخر"
                                               })
        ' EnableEquityClassification is read only here, so changing it after Load does not show or
        ' hide the panel.
        PanelClassification.Visible = EnableEquityClassification
    End Sub

    Private Sub BtnOpenQaid_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnOpenQaid.Click
        OpenFocusedQaid()
    End Sub

    Private Sub ViewDetails_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles ViewDetails.DoubleClick
        OpenFocusedQaid()
    End Sub

    Private Sub OpenFocusedQaid()
        ' A negative handle means no data row has focus (for example an empty grid), so nothing
        ' opens.
        If ViewDetails.FocusedRowHandle >= 0 Then
            Dim QaidNumber As Object = OBJ.ToDec(ViewDetails.GetRowCellValue(ViewDetails.FocusedRowHandle, "QaidID"), Nothing)
            ' Rows whose QaidID evaluates to zero have no entry to open and are skipped.
            If QaidNumber = 0 Then Exit Sub
            Dim Frm As New FrmQaidMaly With {
                .DocumentType_Sheet = CInt(OBJ.ToDec(ViewDetails.GetRowCellValue(ViewDetails.FocusedRowHandle, "DocumentType"), Nothing)),
                .SelectedQaidID = CLng(QaidNumber),
                .MinimizeBox = False
            }
            Frm.Show(Me)
        End If
    End Sub

    Private Sub BtnSaveClassification_Click(sender As Object, e As EventArgs) Handles BtnSaveClassification.Click
        If ViewDetails.FocusedRowHandle < 0 Then
            XtraMessageBox.Show("حدد سطر القيد المطلوب تصنيفه.")
            Exit Sub
        End If
        ' Rejects both no selection (-1) and any index with no matching code in MovementCodes.
        If MovementType.SelectedIndex < 0 OrElse MovementType.SelectedIndex >= MovementCodes.Length Then
            XtraMessageBox.Show("حدد نوع حركة حقوق الملكية.")
            Exit Sub
        End If

        Dim ErrorText As String = SilaFinancialStatementsService.SaveEquityMovementClassification(Convert.ToInt64(OBJ.ToDec(ViewDetails.GetRowCellValue(ViewDetails.FocusedRowHandle, "IDNumber"), Nothing)),
                                                                   MovementCodes(MovementType.SelectedIndex),
                                                                   MovementNote.Text)
        ' The service reports failure as message text; any non-blank text is shown as a warning
        ' and the flag stays unchanged.
        If ErrorText.Trim() <> "" Then
            XtraMessageBox.Show(ErrorText, "تصنيف حركة حقوق الملكية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' Only ever set to True here and never reset, so it reports whether at least one save
        ' succeeded while the form was open.
        ClassificationChanged = True
        XtraMessageBox.Show("تم حفظ تصنيف حركة حقوق الملكية.", "تصنيف حركة حقوق الملكية", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

End Class
