' Shows a caller-supplied table of item cost differences in a grid, sums it, and returns OK only
' after the user confirms. The caller must set PreviewData before the form loads. Load binds the
' grid and then calls UpdateSummary, which enables the apply button only when at least one row can
' be applied.
Imports DevExpress.XtraEditors

Public Class FrmItemCostRepairPreview

    Public Property PreviewData As DataTable

    Private Sub FrmItemCostRepairPreview_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        GridControl1.DataSource = PreviewData
        UpdateSummary()
    End Sub

    Private Sub UpdateSummary()
        ' If PreviewData is Nothing, every count stays zero and the apply button ends up disabled.
        Dim RowsCount As Integer = If(PreviewData Is Nothing, 0, PreviewData.Rows.Count)
        Dim ApplicableCount As Integer = 0
        Dim TotalDifference As Decimal = 0D

        If PreviewData IsNot Nothing Then
            For Each Row As DataRow In PreviewData.Rows
                ' Null values are skipped, so rows with CanApply set to True, Null and False count
                ' as 1.
                If Row("CanApply") IsNot DBNull.Value AndAlso CBool(Row("CanApply")) Then
                    ApplicableCount += 1
                End If
                If Row("Difference") IsNot DBNull.Value Then
                    ' Differences keep their sign, so the total is a net figure: 5 and -2 give
                    ' 3.000.
                    TotalDifference += Convert.ToDecimal(Row("Difference"))
                End If
            Next
        End If

        LblRows.Text = "الفروقات المعروضة: " & RowsCount
        LblApplicable.Text = "القابل للتصحيح: " & ApplicableCount
        LblDifference.Text = "صافي فرق التكلفة: " & TotalDifference.ToString("n3")
        BtnApply.Enabled = ApplicableCount > 0
    End Sub

    Private Sub BtnApply_Click(sender As Object, e As EventArgs) Handles BtnApply.Click
        If XtraMessageBox.Show("سيتم إعادة التحقق ثم تحديث تكلفة بطاقة الصنف فقط، دون تعديل أي حركة تاريخية. هل تريد الاستمرار؟",
                               "تأكيد تصحيح التكلفة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes Then
            DialogResult = DialogResult.OK
            Close()
        End If
    End Sub

    Private Sub FrmItemCostRepairPreview_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Escape is ignored while any modifier key is held, and VelratoEscClose.ShouldClose must
        ' also agree before the form closes as Cancel.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            DialogResult = DialogResult.Cancel
            Close()
        End If
    End Sub
End Class
