' Handles two actions on the expiry grid form: double-clicking either expiry-date editor resets
' the search range and reruns the search, and the barcode menu item opens a barcode dialog filled
' from the grid. The barcode handler uses the focused row for single-label text and the selected
' rows for multi-label printing, so the dialog's layout depends on the selection count at click
' time. Any exception is shown in the shared error dialog.
Imports DevExpress.XtraBars
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports Microsoft.SqlServer.Management.Smo
Imports Newtonsoft.Json.Linq
Imports System.Drawing.Printing
Imports System.Data.OleDb
Imports System.Web.Util
Imports System.Drawing.Text
Imports DevExpress.XtraEditors.StyleFormatConditions
Imports System.Web.UI.WebControls
Imports PrivaFen


Partial Public Class FrmMakhzonMelsavel
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub FromSlahiaDate_ToSlahiaDate_DoubleClick(sender As Object, e As EventArgs) Handles FromSlahiaDate.DoubleClick, ToSlahiaDate.DoubleClick

        ' The date is built from its parts in the Gregorian calendar, so it is January 1 whatever
        ' the current culture.
        FromSlahiaDate.EditValue = New Date(Now.Year, 1, 1)
        ' The range ends 30 days after today, so items expiring in the coming month are included;
        ' clicked on 10 March, the range runs from 1 January to 9 April.
        ToSlahiaDate.EditValue = Now.Date.AddDays(30)
        ' Passing Nothing for both arguments runs the search with the new range, as if the search
        ' button had been pressed.
        BtnSearch_Click(Nothing, Nothing)

    End Sub

    Private Sub BarBarcodeCreator_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarBarcodeCreator.ItemClick
        Try
            ' If the focused row's item ID converts to zero, there is nothing to print, so the
            ' handler stops before building any text or opening the dialog.
            If OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID), Nothing) = 0 Then Exit Sub

            Dim ItemName As String = GridView1.GetFocusedRowCellDisplayText(colItemName).ToString.Trim
            Dim Barcode As String = GridView1.GetFocusedRowCellDisplayText(colDefultItemBarcode).ToString.Trim
            Dim Txt2 As String = ""
            Dim SlahiaDate As String = GridView1.GetFocusedRowCellDisplayText(colSlahiaDate).ToString.Trim

            Txt2 = "سعر البيع: " & VelratoNumberDisplayHooks.LegacyCellText(GridView1, GridView1.FocusedRowHandle, colItemSar).ToString.Trim
            ' The expiry line is added only when the expiry column is visible and the row has a
            ' date, so hiding the column keeps the date off the label.
            If GridView1.Columns.ColumnByName(colSlahiaDate.Name).Visible AndAlso SlahiaDate <> "" Then
                Txt2 += vbCrLf & "تاريخ الصلاحية: " & GridView1.GetFocusedRowCellDisplayText(colSlahiaDate).ToString.Trim
            End If
            Using Frm As New FrmBarcodeCreator
            Frm.MinimizeBox = False
            Frm.MaximizeBox = False
            ' With exactly one selected row, the single-label layout is used, and the title and
            ' texts are set only when the row has a barcode. With no selection, neither branch
            ' runs and the dialog opens with its defaults.
            If GridView1.SelectedRowsCount = 1 Then

                Frm.GridControl1.Visible = True
                Frm.GroupControl1.Visible = True
                Frm.GridControl2.Visible = False

                If Barcode <> "" Then

                    Frm.TempBarcode = Barcode
                    Dim Tit As String = ""
                    Dim Dt As DataTable = OBJ.GetDataTable("SELECT * FROM TblInfo")
                    If Not IsNothing(Dt) Then
                        If Dt.Rows.Count > 0 Then
                            Tit = Dt.Rows(0).Item("Titel").ToString
                        End If
                    End If
                    Frm.TempTitel = Tit
                    Frm.TempText1 = ItemName
                    Frm.TempText2 = Txt2

                End If
            Else
                If GridView1.SelectedRowsCount > 1 Then


                    Frm.GridControl1.Visible = False
                    Frm.GroupControl1.Visible = False
                    Frm.GridControl2.Visible = True
                    Frm.ISMultiCode = True
                    Frm.ISMakhzonMelsavel = True
                    Frm.TempDT = OBJ.GetDtFromGridView(GridView1)

                    For Each RowHandel As Integer In GridView1.GetSelectedRows
                        ' Negative handles are group rows, which carry no item, so they are
                        ' skipped.
                        If RowHandel < 0 Then Continue For
                        Dim IDNumber As Long = OBJ.ToDec(GridView1.GetRowCellValue(RowHandel, colIDNumber), Nothing)
                        Frm.IDNumberList.Add(IDNumber)
                    Next

                End If
            End If

            Frm.ShowDialog(Me)
            End Using
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmMakhzonMelsavel.BarBarcodeCreator_ItemClick", Me, ex.Message, System.Windows.Forms.MessageBoxIcon.Exclamation, "")
        End Try

    End Sub
End Class
