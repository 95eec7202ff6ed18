' A query window: the typed SQL is trimmed and added to an in-memory history. Text that starts
' with the word SELECT is loaded into a read-only grid and formatted. Any other text runs as a
' command, with a database backup attempted first when automatic backups are enabled. Results in
' the grid can be printed through a report frame in FrmReport, or exported to XLSX or CSV. Export
' is enabled only after a grid fill that succeeds and returns rows. The IsUpdatingHistoryCombo
' flag stops the history combo from overwriting the editor while its items are being rebuilt.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrintingLinks
Imports System.IO

Public Class FrmQuery
    ''' <summary>
    ''' Cap on history entries. AddQueryToHistory drops the oldest entries past this count after
    ''' each insert.
    ''' </summary>
    Private Const MaxQueryHistoryItems As Integer = 20
    ''' <summary>
    ''' Every result column starts at this width, and best-fit is never allowed to leave a column
    ''' narrower than it.
    ''' </summary>
    Private Const ResultColumnMinWidth As Integer = 180
    Private ReadOnly QueryHistory As New List(Of String)
    ''' <summary>
    ''' Created on first use by GetResultMemoEdit and shared by every result column, so the grid's
    ''' repository holds only one instance.
    ''' </summary>
    Private ResultMemoEdit As RepositoryItemMemoEdit
    ''' <summary>
    ''' True only while RefreshQueryHistoryCombo repopulates the combo. The selection handler checks
    ''' it and ignores changes it raises during that time.
    ''' </summary>
    Private IsUpdatingHistoryCombo As Boolean

    Private Sub Frm_Query_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Stays disabled until a SELECT fills the grid with at least one row.
        BtnExport.Enabled = False


        'الصفوت
        '===================================================
        GridView1.OptionsBehavior.Editable = False
        GridView1.OptionsBehavior.ReadOnly = True
        ' Columns keep their own widths and overflow into the horizontal scrollbar instead of
        ' being squeezed to fit the grid.
        GridView1.OptionsView.ColumnAutoWidth = False
        GridView1.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Always
        GridView1.Appearance.Row.Font = New Font("Segoe UI", 10, FontStyle.Regular)
        GridView1.Appearance.HeaderPanel.Font = New Font("Segoe UI", 10, FontStyle.Bold)

        QueryText.Select()


    End Sub

    Private Sub btn_ok_Click(sender As Object, e As EventArgs) Handles btn_ok.Click
        ExecuteCurrentQuery()
    End Sub

    ''' <summary>
    ''' Runs the optional backup, then always runs the command. A backup that returns False or
    ''' throws only sets backupFailed and writes a trace warning; it never stops the command. The
    ''' command's string result is returned unchanged.
    ''' </summary>
    Friend Shared Function ExecuteWithOptionalBackup(backup As Func(Of Boolean),
                                                     executeCommand As Func(Of String),
                                                     ByRef backupFailed As Boolean) As String
        backupFailed = False
        If backup Is Nothing = False Then
            Try
                backupFailed = Not backup.Invoke()
            Catch
                backupFailed = True
            End Try
        End If

        If backupFailed Then System.Diagnostics.Trace.TraceWarning("SILA_QUERY_PREBACKUP_FAILED")
        Return executeCommand.Invoke()
    End Function

    Private Sub ExecuteCurrentQuery()
        ' A Nothing text becomes empty, and surrounding whitespace is removed so the SELECT prefix
        ' test sees the first keyword.
        Dim Query As String = NormalizeQueryText(QueryText.Text)

        If String.IsNullOrWhiteSpace(Query) Then
            XtraMessageBox.Show("الرجاء كتابة الاستعلام أولاً.", "Query", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            QueryText.Select()
            Return
        End If

        ' The query goes into history before it runs, so queries that fail are recalled too.
        AddQueryToHistory(Query)

        ' The toggle is set from the text itself, so the user's earlier toggle setting never picks
        ' the path. For example, "WITH t AS (...) SELECT ..." does not start with SELECT and takes
        ' the command path.
        If IsSelectQuery(Query) Then
            ShowInDataTable.IsOn = True
        Else
            ShowInDataTable.IsOn = False
            GridControl1.DataSource = Nothing
            BtnExport.Enabled = False
        End If

        If ShowInDataTable.IsOn = False Then
            Dim backupFailed As Boolean
            Dim preBackup As Func(Of Boolean) = Nothing
            ' When automatic backups are disabled, preBackup stays Nothing and
            ' ExecuteWithOptionalBackup skips the backup step.
            If VelratoBackupFolderService.IsAutomaticBackupDisabled() = False Then
                Dim BackupFile As String = ""
                Dim BackupError As String = ""
                preBackup = Function() VelratoBackupFolderService.CreateDatabaseBackup("BeforeQuery_", BackupFile, BackupError, Nothing, False)
            End If

            ERR = ExecuteWithOptionalBackup(preBackup, Function() OBJ.SqlCommand(Query, False), backupFailed)
            ' A failed backup is reported after either outcome. On success it also changes the
            ' message icon from Information to Warning.
            Dim backupWarning As String = If(backupFailed, "لم تنجح النسخة الاحتياطية السابقة للتنفيذ.", "")
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة." & If(backupWarning = "", "", vbCrLf & backupWarning), ERR, NameOf(FrmQuery) & ".ExecuteCurrentQuery", Me, MessageBoxIcon.Warning)
            Else
                XtraMessageBox.Show("تم تنفيذ الاستعلام." & If(backupWarning = "", "", vbCrLf & backupWarning), "Query", MessageBoxButtons.OK, If(backupWarning = "", MessageBoxIcon.Information, MessageBoxIcon.Warning))
            End If
        Else
            ' The old result is cleared before the fill, so a failed fill leaves an empty grid
            ' with export disabled.
            GridControl1.DataSource = Nothing
            BtnExport.Enabled = False
            ERR = OBJ.FillDataGrid(GridControl1, Query, True)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, NameOf(FrmQuery) & ".ExecuteCurrentQuery", Me, MessageBoxIcon.Warning)
            Else
                ApplyGridResultFormatting()
                ' A SELECT that returns no rows succeeds but leaves export off.
                BtnExport.Enabled = GridView1.RowCount > 0
            End If
        End If
    End Sub

    Private Sub btn_cancel_Click(sender As Object, e As EventArgs) Handles btn_cancel.Click
        Me.Close()
    End Sub

    Private Sub BtnClearQuery_Click(sender As Object, e As EventArgs) Handles BtnClearQuery.Click
        QueryText.Text = String.Empty
        QueryText.Select()
    End Sub

    Private Sub BtnExport_Click(sender As Object, e As EventArgs) Handles BtnExport.Click
        ExportGridData()
    End Sub

    Private Sub QueryHistoryCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles QueryHistoryCombo.SelectedIndexChanged
        If IsUpdatingHistoryCombo = True Then Exit Sub
        Dim SelectedQuery As String = Convert.ToString(QueryHistoryCombo.EditValue)
        ' Empty values, such as the Nothing set during a refresh, are not copied into the editor.
        If String.IsNullOrWhiteSpace(SelectedQuery) Then Exit Sub
        QueryText.Text = SelectedQuery
        QueryText.Select()
    End Sub

    Private Sub QueryText_KeyDown(sender As Object, e As KeyEventArgs) Handles QueryText.KeyDown
        ' Ctrl+A selects all editor text. SuppressKeyPress keeps the keystroke from also reaching
        ' the control.
        If e.Control = True AndAlso e.KeyCode = Keys.A Then
            QueryText.SelectAll()
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub FrmQuery_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' F5 and Ctrl+Enter run the same path as the OK button. F12 goes through the print
        ' button's handler via PerformClick.
        If e.KeyCode = Keys.F5 OrElse (e.Control = True AndAlso e.KeyCode = Keys.Enter) Then
            ExecuteCurrentQuery()
            e.Handled = True
            e.SuppressKeyPress = True
        ElseIf e.KeyCode = Keys.F12 Then
            BtnPrint.PerformClick()
            e.Handled = True
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub FrmQuery_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' History lives only as long as the form and is not kept after it closes.
        QueryHistory.Clear()
        QueryHistoryCombo.Properties.Items.Clear()
    End Sub

    ' ============================================================
    ' الطباعة
    ' ============================================================
    Private Function BuildPrintFrame() As VelratoReportFrameInfo
        ' Header data for the printout: a fixed title, the current user caption, the print time
        ' and the grid's active filter.
        Dim Frame As New VelratoReportFrameInfo()
        Frame.Title = "نتيجة نافذة الاستعلام"
        Frame.PrintedBy = Convert.ToString(UserCaption)
        Frame.PrintedAt = Now
        Frame.AddGridFilter(GridView1)
        Return Frame
    End Function

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        ' A new printing system and link are built on each print, with the link wrapping
        ' GridControl1 in right-to-left layout. The document is created after the link is assigned
        ' to the viewer, and the viewer is refreshed both before and after.
        Dim PS As New DevExpress.XtraPrinting.PrintingSystem()
        Dim LINK As New PrintableComponentLink(PS)
        PS.Links.Add(LINK)
        LINK.Component = GridControl1
        SilaGridPrint.PrepareRightToLeft(LINK)
        LINK.RightToLeftLayout = True
        VelratoReportFrame.Apply(LINK, BuildPrintFrame())
        PS.ExportOptions.PrintPreview.DefaultFileName = "تقرير نافذة الاستعلام"
        FrmReport.docViewer.DocumentSource = LINK
        FrmReport.docViewer.Refresh()
        LINK.CreateDocument()
        FrmReport.docViewer.Refresh()
        FrmReport.DocumentTitel = Me.Text
        FrmReport.DocumentNo = ""
        FrmReport.HesabNum = ""
        FrmReport.reciver_number = ""
        FrmReport.ShowDialog()
        ' The print is logged once the preview dialog closes, whether or not anything was actually
        ' printed.
        SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ نتيجة نافذة الاستعلام ]  عند الساعة: " & Now & " ")
    End Sub

    Private Function NormalizeQueryText(Query As String) As String
        If Query Is Nothing Then Return String.Empty
        Return Query.Trim()
    End Function

    Private Function IsSelectQuery(Query As String) As Boolean
        If String.IsNullOrWhiteSpace(Query) Then Return False
        If Query.StartsWith("SELECT", StringComparison.OrdinalIgnoreCase) = False Then Return False
        ' The text is exactly "SELECT" with nothing after it.
        If Query.Length = 6 Then Return True

        ' Word-boundary check on the seventh character. "SELECT *" and "select\n..." pass, while
        ' "SELECTED" or "SELECT_X" fail because a letter, digit or underscore follows.
        Dim NextChar As Char = Query.Chars(6)
        Return Char.IsLetterOrDigit(NextChar) = False AndAlso NextChar <> "_"c
    End Function

    Private Sub AddQueryToHistory(Query As String)
        If String.IsNullOrWhiteSpace(Query) Then Exit Sub

        ' Walks backwards so RemoveAt never shifts an unvisited entry. The comparison is ordinal,
        ' so queries that differ only in case stay as separate entries. Running A with history [B,
        ' A] gives [A, B].
        For Index As Integer = QueryHistory.Count - 1 To 0 Step -1
            If String.Equals(QueryHistory(Index), Query, StringComparison.Ordinal) Then
                QueryHistory.RemoveAt(Index)
            End If
        Next

        QueryHistory.Insert(0, Query)

        ' The newest entry is always at index 0, so trimming from the end removes the oldest.
        Do While QueryHistory.Count > MaxQueryHistoryItems
            QueryHistory.RemoveAt(QueryHistory.Count - 1)
        Loop

        RefreshQueryHistoryCombo()
    End Sub

    Private Sub RefreshQueryHistoryCombo()
        IsUpdatingHistoryCombo = True
        QueryHistoryCombo.Properties.Items.Clear()

        For Each HistoricQuery As String In QueryHistory
            QueryHistoryCombo.Properties.Items.Add(HistoricQuery)
        Next

        ' The combo is left with no selection, so choosing the same entry again still raises a
        ' change.
        QueryHistoryCombo.EditValue = Nothing
        IsUpdatingHistoryCombo = False
    End Sub

    Private Sub ApplyGridResultFormatting()
        ' Paired with EndUpdate in Finally, so the view is unlocked even if formatting throws
        ' partway.
        GridView1.BeginUpdate()
        Try
            GridView1.OptionsBehavior.Editable = False
            GridView1.OptionsBehavior.ReadOnly = True
            GridView1.OptionsSelection.EnableAppearanceFocusedCell = False
            GridView1.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
            GridView1.OptionsView.RowAutoHeight = True
            GridView1.OptionsView.ColumnAutoWidth = False
            GridView1.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Always

            ' The wrapping memo editor together with RowAutoHeight lets long values wrap into
            ' taller rows instead of being cut off at the column width.
            Dim ResultMemo As RepositoryItemMemoEdit = GetResultMemoEdit()
            For Each ResultColumn As DevExpress.XtraGrid.Columns.GridColumn In GridView1.Columns
                ResultColumn.MinWidth = ResultColumnMinWidth
                ResultColumn.Width = ResultColumnMinWidth
                ResultColumn.ColumnEdit = ResultMemo
                ResultColumn.OptionsColumn.AllowEdit = False
                ResultColumn.OptionsColumn.AllowFocus = False
                ResultColumn.OptionsColumn.ReadOnly = True
                ResultColumn.AppearanceHeader.Options.UseTextOptions = True
                ResultColumn.AppearanceCell.Options.UseTextOptions = True
                ResultColumn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                ResultColumn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
                ResultColumn.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
                ResultColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                ResultColumn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
                ResultColumn.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
            Next

            ' Best-fit can shrink columns below the floor; a short ID column fitted to 60 is
            ' restored to 180 by the loop below.
            GridView1.BestFitColumns()

            For Each ResultColumn As DevExpress.XtraGrid.Columns.GridColumn In GridView1.Columns
                If ResultColumn.Width < ResultColumnMinWidth Then
                    ResultColumn.Width = ResultColumnMinWidth
                End If
            Next
        Finally
            GridView1.EndUpdate()
        End Try
    End Sub

    Private Function GetResultMemoEdit() As RepositoryItemMemoEdit
        ' Registered with GridControl1.RepositoryItems only once; later calls return the same
        ' instance.
        If ResultMemoEdit Is Nothing Then
            ResultMemoEdit = New RepositoryItemMemoEdit()
            ResultMemoEdit.WordWrap = True
            ResultMemoEdit.ReadOnly = True
            GridControl1.RepositoryItems.Add(ResultMemoEdit)
        End If

        Return ResultMemoEdit
    End Function

    Private Sub ExportGridData()
        ' Also guards the keyboard and other callers, not only the button's enabled state.
        If GridControl1.DataSource Is Nothing OrElse GridView1.RowCount <= 0 Then
            XtraMessageBox.Show("لا توجد بيانات لتصديرها.", "Export", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Using SaveDialog As New SaveFileDialog()
            SaveDialog.Title = "تصدير البيانات"
            SaveDialog.Filter = "Excel Workbook (*.xlsx)|*.xlsx|CSV File (*.csv)|*.csv"
            SaveDialog.FileName = "QueryResult_" & Date.Now.ToString("yyyy-MM-dd_HH.mm.ss")
            SaveDialog.DefaultExt = "xlsx"
            SaveDialog.AddExtension = True
            SaveDialog.OverwritePrompt = True

            If SaveDialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub

            Dim FileName As String = SaveDialog.FileName
            ' Any other extension is replaced based on the chosen filter, whose index is 1-based.
            ' "data.txt" becomes "data.csv" under the CSV filter (index 2) and "data.xlsx" under
            ' any other index.
            Dim Extension As String = Path.GetExtension(FileName).ToLowerInvariant()
            If Extension <> ".xlsx" AndAlso Extension <> ".csv" Then
                FileName = Path.ChangeExtension(FileName, If(SaveDialog.FilterIndex = 2, ".csv", ".xlsx"))
                Extension = Path.GetExtension(FileName).ToLowerInvariant()
            End If

            Try
                ' The wait cursor is reset in Finally, so it also clears after a failed export.
                Cursor = Cursors.WaitCursor
                If Extension = ".csv" Then
                    ExportGridToCsv(FileName)
                Else
                    GridControl1.ExportToXlsx(FileName)
                End If
                XtraMessageBox.Show("تم تصدير البيانات بنجاح.", "Export", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmQuery.ExportGridData", Me, ex.Message, MessageBoxIcon.Warning, "")
            Finally
                Cursor = Cursors.Default
            End Try
        End Using
    End Sub

    Private Sub ExportGridToCsv(FileName As String)
        Dim ExportColumns As New List(Of DevExpress.XtraGrid.Columns.GridColumn)
        ' Columns are sorted by VisibleIndex, so the CSV column order matches the on-screen order.
        For Each ResultColumn As DevExpress.XtraGrid.Columns.GridColumn In GridView1.VisibleColumns
            If ResultColumn.Visible Then ExportColumns.Add(ResultColumn)
        Next

        ExportColumns.Sort(Function(LeftColumn, RightColumn) LeftColumn.VisibleIndex.CompareTo(RightColumn.VisibleIndex))

        ' UTF-8 with a byte-order mark lets spreadsheet programs detect the encoding of the Arabic
        ' text. The False argument overwrites any existing file.
        Using Writer As New StreamWriter(FileName, False, New System.Text.UTF8Encoding(True))
            Dim HeaderValues As New List(Of String)
            For Each ResultColumn As DevExpress.XtraGrid.Columns.GridColumn In ExportColumns
                HeaderValues.Add(EscapeCsvValue(ResultColumn.Caption))
            Next
            Writer.WriteLine(String.Join(",", HeaderValues.ToArray()))

            For RowIndex As Integer = 0 To GridView1.RowCount - 1
                ' Rows are visited in display order, so sorting and filtering are respected. Group
                ' rows are skipped, and cells are written as their formatted display text rather
                ' than raw values.
                Dim RowHandle As Integer = GridView1.GetVisibleRowHandle(RowIndex)
                If GridView1.IsDataRow(RowHandle) = False Then Continue For

                Dim RowValues As New List(Of String)
                For Each ResultColumn As DevExpress.XtraGrid.Columns.GridColumn In ExportColumns
                    RowValues.Add(EscapeCsvValue(GridView1.GetRowCellDisplayText(RowHandle, ResultColumn)))
                Next

                Writer.WriteLine(String.Join(",", RowValues.ToArray()))
            Next
        End Using
    End Sub

    Private Function EscapeCsvValue(Value As String) As String
        If Value Is Nothing Then Value = String.Empty
        ' Inner quotes are doubled, and the whole value is wrapped in quotes when it contains a
        ' comma, quote, CR or LF. For example, a"b,c becomes "a""b,c".
        Dim NormalizedValue As String = Value.Replace("""", """""")
        If NormalizedValue.IndexOfAny(New Char() {","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then
            Return """" & NormalizedValue & """"
        End If
        Return NormalizedValue
    End Function
End Class
