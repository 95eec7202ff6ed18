' Handles two kinds of grid edit on a document line: a change to a dimension column and a change
' to a line price. For a dimension edit, the new value is written to TblFatoraHaraka, and the four
' dimensions are read back and multiplied into a quantity. The difference between that quantity
' and the grid's current quantity goes to SetKmiaCoreAsync, and a history entry is then recorded.
' A price edit calls SetSar through RunTrackedUserItemEntryAsync.
Imports System.CodeDom
Imports System.ComponentModel.DataAnnotations
Imports DevExpress.Charts.Model
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Drawing.Imaging
Imports TwainDotNet
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports System.Threading.Tasks
Imports DevExpress.XtraExport
Imports DevExpress.XtraGrid
Imports DevExpress.XtraScheduler.Localization
Imports DevExpress.DocumentView
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.Utils.DPI
Imports DevExpress.XtraEditors
Imports DevExpress.Spreadsheet.Functions.TextAndData

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Function UpdateGridDimensionFromUserAsync(useAsyncIO As Boolean, TempItemID As Long, TempIDNumber As Long, ColFieldName As String, ColCaption As String, OldDimensionValue As Decimal, NewDimensionValue As Decimal, TempItemName As String) As Task

        ' Nothing is written when BlockMarbleGeometryMutation returns True for this row.
        If BlockMarbleGeometryMutation(TempIDNumber) Then Exit Function

        ERR = Await RunItemEntrySqlCommandAsync(useAsyncIO,
            "UPDATE TblFatoraHaraka SET " & ColFieldName & "=" & OBJ.ToDec(NewDimensionValue) & " WHERE IDNumber=" & TempIDNumber
        )
        ' When FormType_Number is 10, the same column is also written on the row with the next
        ' IDNumber, and both error texts are joined in ERR.
        If FormType_Number = 10 Then
            ERR = ERR & Await RunItemEntrySqlCommandAsync(useAsyncIO,
            "UPDATE TblFatoraHaraka SET " & ColFieldName & "=" & OBJ.ToDec(NewDimensionValue) & " WHERE IDNumber=" & TempIDNumber + 1
        )
        End If


        ' A failed write only shows a message, and the method still goes on to reread the row and
        ' recompute the quantity.
        If ERR.Trim <> "" Then
            ShowWriterRefusal("FrmFatora.UpdateGridDimensionFromUserAsync", ERR, "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.")
        End If

        Dim TempSql As String = "SELECT Altol, Alard, Alertefa, Aladad FROM TblFatoraHaraka  WHERE IDNumber=" & TempIDNumber
        Dim TempDt As DataTable = Await GetItemEntryDataTableAsync(useAsyncIO, TempSql)
        ' The read is tried one more time if it returns Nothing or no rows.
        If IsNothing(TempDt) OrElse TempDt.Rows.Count = 0 Then TempDt = Await GetItemEntryDataTableAsync(useAsyncIO, TempSql)
        Dim NewTol As Object = OBJ.ToDec(0, "0.000")
        Dim NewArd As Object = OBJ.ToDec(0, "0.000")
        Dim NewEfa As Object = OBJ.ToDec(0, "0.000")
        Dim NewAdad As Object = OBJ.ToDec(0, "0.000")
        If Not IsNothing(TempDt) AndAlso TempDt.Rows.Count > 0 Then
            NewTol = OBJ.ToDec(TempDt.Rows(0)("Altol"), "0.000")
            NewArd = OBJ.ToDec(TempDt.Rows(0)("Alard"), "0.000")
            NewEfa = OBJ.ToDec(TempDt.Rows(0)("Alertefa"), "0.000")
            NewAdad = OBJ.ToDec(TempDt.Rows(0)("Aladad"), "0.000")
        Else

            ' If both reads fail, the dimensions come from the display text of the focused grid
            ' row.
            NewTol = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colAltol), "0.000")
            NewArd = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colAlard), "0.000")
            NewEfa = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colAlertefa), "0.000")
            NewAdad = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colAladad), "0.000")

        End If

        ' Zero dimensions become 1 so they do not zero the product. For example, length 2, width
        ' 3, height 0 and count 0 give 2*3*1*1 = 6, and all four at zero give 1.
        If NewTol = 0 And NewArd = 0 And NewEfa = 0 And NewAdad = 0 Then NewAdad = 1
        If NewTol = 0 Then NewTol = 1
        If NewArd = 0 Then NewArd = 1
        If NewEfa = 0 Then NewEfa = 1
        If NewAdad = 0 Then NewAdad = 1

        Dim KmiaCore As Object = NewTol * NewArd * NewEfa * NewAdad

        Dim FatoraKmia As Object = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colFatoraKmia))
        ' A delta is passed rather than the total. With a product of 6 and a current FatoraKmia of
        ' 4, SetKmiaCoreAsync receives 2.
        If KmiaCore > 0 Then Await SetKmiaCoreAsync(useAsyncIO, TempItemID, TempIDNumber, KmiaCore - FatoraKmia, NewDimensionValue, False, ColFieldName, OldDimensionValue)

        Dim TempChanges As Object = "تعديل " & ColCaption & " للصنف: " & " [ " & TempItemID & " - " & TempItemName & " ] " & " في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ] " & " من: [ " & OldDimensionValue & " ] إلى: [ " & NewDimensionValue & " ] " & " عند الساعة: " & Now & " "
        SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تعديل أبعاد الصنف", TempChanges)


    End Function

    ''' <summary>
    ''' Because this is an Async Sub, callers cannot await the price update.
    ''' </summary>
    Private Async Sub DispatchGridLinePriceUpdate(TempIDNumber As Long, NewCurrSar As Decimal, TempUnitKmia As Decimal, Optional offerSameItemPrice As Boolean = False)
        Await RunTrackedUserItemEntryAsync(
            Function()
                ' SetSar runs synchronously inside the lambda, which then returns a completed
                ' task.
                SetSar(TempIDNumber, NewCurrSar, TempUnitKmia, False, True, False, offerSameItemPrice)
                Return Task.CompletedTask
            End Function
        )
    End Sub

End Class
