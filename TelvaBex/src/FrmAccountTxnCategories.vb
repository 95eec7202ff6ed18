' Lets a user maintain a list of transaction categories in an editable grid, with each category
' paired with one leaf account. The grid is backed by a local DataTable. Once rights are checked
' on Shown, the table is filled from the category service. New rows, account picks and edits stay
' local until Save sends each added or modified row to the service one at a time and then reloads.
' Delete asks for confirmation before removing a stored category through the service, but drops an
' unsaved row locally. The rights object is set on Shown and passed to every save and delete call.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports DevExpress.Data
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports ZaldaTor.UI
Imports ZaldaTor.Modules

Public Class FrmAccountTxnCategories

    ''' <summary>
    ''' Bound to the grid for the form's lifetime; its row states decide which rows Save sends.
    ''' </summary>
    Private _table As DataTable
    ''' <summary>
    ''' Stays Nothing until the Shown handler succeeds.
    ''' </summary>
    Private _rights As TelvaBex.SilaAccountTxnRights

    Public Sub New()
        InitializeComponent()
        ' Column order must match the positional Rows.Add calls in LoadCategories and NewClick.
        _table = New DataTable("Categories")
        _table.Columns.Add("CategoryID", GetType(Long))
        _table.Columns.Add("CategoryName", GetType(String))
        _table.Columns.Add("TreeID", GetType(Long))
        _table.Columns.Add("TreeName", GetType(String))
        _table.Columns.Add("SortOrder", GetType(Integer))
        Grid.DataSource = _table
    End Sub

    Private Sub FormShown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            _rights = TelvaBex.SilaAccountTxnRights.FromCurrentSession()
            ' Throwing here routes a missing right into the Catch, which reports it and closes the
            ' form before anything loads.
            If Not _rights.CanManageCategories Then _
                Throw New UnauthorizedAccessException("ليس لديك صلاحية تعريف التصنيفات؛ تُعرَّف بصلاحية دليل الحسابات.")
            LoadCategories()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmAccountTxnCategories.FormShown", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            Close()
        End Try
    End Sub

    Private Sub LoadCategories()
        Using SaveStatus.BeginLoading()
            ' The same table instance is cleared and refilled, so the grid binding stays intact
            ' and a reload replaces rows instead of appending them.
            _table.Rows.Clear()
            Dim Source As DataTable = TelvaBex.SilaAccountTransactionService.LoadCategories(OBJ.SQLconn.ConnectionString)
            For Each row As DataRow In Source.Rows
                _table.Rows.Add(row("CategoryID"), row("CategoryName"), row("TreeID"),
                                row("TreeName"), row("SortOrder"))
            Next
            ' Marks every loaded row Unchanged, so Save later sees only rows the user added or
            ' edited.
            _table.AcceptChanges()
            StatusLabel.Text = "التصنيفات: " & _table.Rows.Count.ToString("n0", CultureInfo.CurrentCulture) _
                             & ". اكتب اسم التصنيف واختر حسابه المقابل ثم «حفظ»."
        End Using
        SaveStatus.ReportLoaded()
    End Sub

    Private Sub NewClick(sender As Object, e As EventArgs) Handles BtnNew.Click
        View.CloseEditor()
        ' An ID of 0 means no stored category and a TreeID of 0 means no account. The sort order
        ' is computed before the add, so a table of 5 rows gives the new row 6.
        _table.Rows.Add(CLng(0), "", CLng(0), "", _table.Rows.Count + 1)
        ' Focuses the new last row and opens its name cell, so the user can type straight away.
        View.FocusedRowHandle = View.RowCount - 1
        View.FocusedColumn = View.Columns.ColumnByFieldName("CategoryName")
        View.ShowEditor()
    End Sub

    Private Sub RepoAccountButton(sender As Object, e As ButtonPressedEventArgs) Handles RepoAccount.ButtonClick
        Dim CurrentRow As DataRow = View.GetFocusedDataRow()
        If CurrentRow Is Nothing Then Return
        ' Commits any open cell editor before values are written directly into the row.
        View.CloseEditor()
        If e.Button.Kind = ButtonPredefines.Delete Then
            ' A cleared account with a blank name is skipped on Save; with a name present, Save
            ' stops at that row.
            CurrentRow("TreeID") = CLng(0)
            CurrentRow("TreeName") = ""
            Return
        End If

        Using Picker As New FrmSearchTree()
            Picker.RequireLeafAccount = True
            Picker.ChildOnly = True
            Picker.ShowDialog(Me)
            ' Closing the picker without a choice leaves TreeID at 0 and the row untouched.
            If Picker.TreeID = 0 Then Return
            CurrentRow("TreeID") = Picker.TreeID
            ' Collapses whitespace runs, so "Cash  \n Box " is stored as "Cash Box".
            CurrentRow("TreeName") = Regex.Replace(If(Picker.TreeName, ""), "\s+", " ").Trim()
        End Using
    End Sub

    Private Sub SaveClick(sender As Object, e As EventArgs) Handles BtnSave.Click
        Dim operation As SilaSaveStatusOperation = Nothing
        Try
            View.CloseEditor()
            ' Pushes pending grid edits into the DataRow so its RowState reflects them before rows
            ' are filtered.
            View.UpdateCurrentRow()
            Dim saved As Integer = 0
            Dim connectionString As String = OBJ.SQLconn.ConnectionString
            Dim userID As Long = CLng(OBJ.ToDec(User, Nothing))
            operation = SaveStatus.BeginOperation()
            ' The rows are materialized first, so calling AcceptChanges inside the loop cannot
            ' change which rows are visited.
            For Each r As DataRow In (From x As DataRow In _table.Rows
                            Where x.RowState = DataRowState.Added OrElse x.RowState = DataRowState.Modified).ToList()
                Dim name As String = Convert.ToString(r("CategoryName"), CultureInfo.InvariantCulture).Trim()
                ' A row with a blank name and no account is ignored rather than treated as an
                ' error; the reload after a completed save drops it.
                If name = "" AndAlso Convert.ToInt64(r("TreeID"), CultureInfo.InvariantCulture) = 0 Then Continue For
                ' A named row without an account stops the whole save here. Rows earlier in this
                ' pass were already sent and took their stored IDs as unchanged rows, so the next
                ' save does not send them again; the grid is not reloaded.
                If Convert.ToInt64(r("TreeID"), CultureInfo.InvariantCulture) = 0 Then
                    StatusLabel.Text = "اختر الحساب المقابل للتصنيف «" & name & "»."
                    Return
                End If
                ' The returned ID replaces the row's ID, so a new row is not sent again as new.
                r("CategoryID") = TelvaBex.SilaAccountTransactionService.SaveCategory(connectionString,
                    Convert.ToInt64(r("CategoryID"), CultureInfo.InvariantCulture), name,
                    Convert.ToInt64(r("TreeID"), CultureInfo.InvariantCulture),
                    Convert.ToInt32(r("SortOrder"), CultureInfo.InvariantCulture), userID, _rights)
                r.AcceptChanges()
                saved += 1
            Next
            SaveStatus.ReportSaved(operation, "تم الحفظ")
            ' Reloading reorders rows by the stored data, and the status text set during the load
            ' is then replaced by the saved count.
            LoadCategories()
            StatusLabel.Text = "حُفظ " & saved.ToString("n0", CultureInfo.CurrentCulture) & " تصنيف."
        Catch ex As Exception
            ' Rows sent before the failure may already be stored, so the outcome is reported as
            ' unknown rather than failed.
            If operation IsNot Nothing Then SaveStatus.ReportSaveUnknown(operation)
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmAccountTxnCategories.SaveClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub DeleteClick(sender As Object, e As EventArgs) Handles BtnDelete.Click
        Dim CurrentRow As DataRow = View.GetFocusedDataRow()
        If CurrentRow Is Nothing Then Return
        Try
            View.CloseEditor()
            Dim id As Long = Convert.ToInt64(CurrentRow("CategoryID"), CultureInfo.InvariantCulture)
            ' A row with an ID of 0 was never stored, so it is removed without confirmation or a
            ' service call.
            If id > 0 Then
                If XtraMessageBox.Show(Me,
                       "حذف التصنيف «" & Convert.ToString(CurrentRow("CategoryName"), CultureInfo.InvariantCulture) _
                       & "»؟ السطور المؤكَّدة به لا تتغير.", Text, MessageBoxButtons.YesNo, _
                       MessageBoxIcon.Question) <> DialogResult.Yes Then Return
                TelvaBex.SilaAccountTransactionService.DeleteCategory(OBJ.SQLconn.ConnectionString, id, CLng(OBJ.ToDec(User, Nothing)), _rights)
            End If
            ' Remove, rather than Delete, leaves no Deleted row behind for Save to process.
            _table.Rows.Remove(CurrentRow)
            StatusLabel.Text = "حُذف التصنيف."
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmAccountTxnCategories.DeleteClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub FrmAccountTxnCategories_KeyDown(sender As Object, e As KeyEventArgs) _
        Handles Me.KeyDown
        ' Only a bare Escape closes the form, and only when the helper allows it.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            Close()
        End If
    End Sub

End Class
