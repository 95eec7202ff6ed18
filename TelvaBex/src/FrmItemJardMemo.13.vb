' Handlers for a memo form's cost-tree picker, item-category filter, Excel paste import and
' approval launch. The cost-tree and import paths write their results into the form's text fields
' and then await ReloadRowsAsync to refresh the rows. The category path reapplies the dimension
' filters instead. The filter is reapplied only while IsLoading is false. The import runs three
' checks in order: usable sheet items, pending saves flushed, and a session. Any failed check
' stops it before the dialog opens.
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports Newtonsoft.Json.Linq

Imports DevExpress.DataAccess.Sql
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrinting.Preview

Partial Public Class FrmItemJardMemo
    Inherits DevExpress.XtraEditors.XtraForm

#Region "External smart fillers"
    Private Async Sub TreeCostName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles TreeCostName.ButtonClick
        ' The delete button is handled as a Delete key press, so clearing follows the same path as
        ' the keyboard.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeCostName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        If (Not TreeCostName.Enabled) Then Exit Sub
        Dim f As New FrmTreeCost()
        f.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
        f.ShowDialog()
        ' A ReturnedNo of zero means nothing was chosen, so the current selection and rows are
        ' kept.
        If f.ReturnedNo <> 0 Then
            TreeCostID.Text = CStr(f.ReturnedNo)
            TreeCostName.Text = f.ReturnedName
            Await ReloadRowsAsync()
        End If
    End Sub

    Private Async Sub TreeCostName_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeCostName.KeyDown
        If (e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down) Then
            TreeCostName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Delete) AndAlso TreeCostName.Properties.TextEditStyle <> TextEditStyles.Standard Then
            TreeCostID.Text = ""
            TreeCostName.Text = ""
            SessionID.Text = ""
            Await ReloadRowsAsync()
        End If
    End Sub

    Private Async Sub JardItemCategoryFilter_ButtonClick(sender As Object, e As ButtonPressedEventArgs) _
    Handles JardItemCategoryFilter.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            JardItemCategoryFilter.Text = ""
            SelectedJardFilterCategoryID = Nothing
            ' Clearing drops the loaded scope as well as the ID, so the next filter pass has no
            ' category restriction.
            _categoryScope = Nothing
            If IsLoading Then Exit Sub
            ApplyDimensionFilters()
            Exit Sub
        End If
        Dim sel = FrmItemCategoryTreeSelector.SelectCategory( _
            Me, OBJ.SQLconn.ConnectionString, SelectedJardFilterCategoryID, _
            True, "JardMemoFilter", False, 0L)
        If Not sel.WasSelected Then Exit Sub
        Dim screenCategoryID = sel.CategoryID
        Try
            ' The scope is loaded on a worker thread. The new ID and path are stored only after it
            ' succeeds, so a failed load keeps the previous filter.
            _categoryScope = Await Task.Run(Function() SilaItemJardMemoService.LoadCategoryScope(screenCategoryID))
        Catch ex As Exception
            SetStatus("تعذر قراءة الفئة: " & ShortReason(ex))
            Exit Sub
        End Try
        SelectedJardFilterCategoryID = sel.CategoryID
        JardItemCategoryFilter.Text = sel.DisplayPath
        If Not IsLoading Then ApplyDimensionFilters()
    End Sub
#End Region

#Region "Excel import"
    Private Async Sub PasteExcelAsync()
        Try
            If Not CanUseSheetItems(True) Then Exit Sub
            If Not Await FlushSavesAsync() Then Exit Sub
            If Not EnsureSession() Then Exit Sub
            Dim host = New VelratoImportHostContext With {
                .SessionID = OBJ.ToDec(SessionID.Text, Nothing),
                .StoreID = OBJ.ToDec(StoreID.Text, Nothing),
                .DocumentType_Sheet = OBJ.ToDec(SheetID.Text, Nothing),
                .TreeCostID = OBJ.ToDec(TreeCostID.Text, Nothing),
                .CanCreateItems = IsNothing(UserDr) OrElse OBJ.ToDec(UserDr("BarItem"), Nothing) <> 0
            }
            Using fin As New FrmSmartImport(New SilaItemJardMemoImportProfile(), host)
                fin.ShowDialog(Me)
            End Using
            ' The lookup store ID is set to -1 after the import dialog closes, before the rows are
            ' reloaded.
            _lookupStoreID = -1
            Await ReloadRowsAsync()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItemJardMemo.BtnPasteExcel_Click", Me, ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Sub

#End Region

    Private Async Sub RunApprove()
        ' An Async Sub wrapper lets the approval start from event code without the caller awaiting
        ' it.
        Await ApproveCoreAsync()
    End Sub
End Class
