' Shows a store search dialog and, if a store is picked, writes its StoreID to destStoreID and
' returns True; otherwise returns False.
Imports System.Data.SqlTypes
Imports DevExpress.Utils
Imports DevExpress.Data
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Function PickMemoDestinationStore(ByVal caption As String, ByVal applyBranchScope As Boolean, ByRef destStoreID As Long) As Boolean
        Dim F As New FrmSearch
        ' WHERE 1=1 lets the branch condition be appended as-is; without branch scope only a space
        ' is added.
        F.Query = "SELECT StoreID AS i, StoreID AS no, StoreName AS name FROM TblStore WHERE 1=1" & If(applyBranchScope, DocumentStoreCondition(), " ") & " "
        F.GridView1.Columns.ColumnByName("colName").Caption = caption
        Try
            F.ShowDialog()
            ' Zero means nothing was chosen, so destStoreID keeps its incoming value.
            If F.ReturnedNo = 0 Then Return False
            destStoreID = CLng(OBJ.ToDec(F.ReturnedNo, Nothing))
        Finally
            ' Runs on both returns, so the dialog is disposed even when cancelled.
            F.Dispose()
        End Try
        Return True
    End Function

End Class
