' Shows cash-flow detail rows in a grid and opens a FrmQaidMaly form for the focused row's QaidID,
' by button or double-click. Callers set Details and DetailsTitle before the form loads.
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base

Public Class FrmCashFlowDetails

    Public Property Details As DataTable
    Public Property DetailsTitle As String

    Private Sub FrmCashFlowDetails_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Not String.IsNullOrWhiteSpace(DetailsTitle) Then
            Text = "تفاصيل التدفقات النقدية - " + DetailsTitle.Trim()
        End If

        ' With no Details set, the grid binds to the table CreateDetailsTable returns instead, so
        ' it still gets a data source.
        GridControlDetails.DataSource = If(Details, VelratoCashFlowService.CreateDetailsTable())
        SilaReportDimensions.ApplyDimensionColumns(GridViewDetails, New GridColumn() {colTreeCostName}, Nothing, Nothing, Nothing)
    End Sub

    Private Sub OpenFocusedQaid()
        Dim LngRowHandle As Integer = GridViewDetails.FocusedRowHandle
        ' Negative handles mean no data row is focused, such as an empty grid, so nothing opens.
        If LngRowHandle < 0 Then Exit Sub

        Dim LngQaidID As Object = OBJ.ToDec(GridViewDetails.GetRowCellValue(LngRowHandle, colQaidID), Nothing)
        ' A row whose ID equals zero has no entry to open.
        If LngQaidID = 0 Then Exit Sub

        Dim FrmQaid = New FrmQaidMaly With {.DocumentType_Sheet = CInt(OBJ.ToDec(GridViewDetails.GetRowCellValue(LngRowHandle, colDocumentType), Nothing)),
            .SelectedQaidID = CLng(LngQaidID), .MinimizeBox = False}
        ' Show(Me) opens the form modelessly, owned by this window.
        FrmQaid.Show(Me)
    End Sub

    Private Sub BtnOpenQaid_Click(sender As Object, e As EventArgs) Handles BtnOpenQaid.Click
        OpenFocusedQaid()
    End Sub

    Private Sub GridViewDetails_DoubleClick(sender As Object, e As EventArgs) Handles GridViewDetails.DoubleClick
        OpenFocusedQaid()
    End Sub

End Class
