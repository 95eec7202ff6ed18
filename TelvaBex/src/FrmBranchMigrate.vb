' Lets a permitted user copy branch assignments onto documents that have no branch, by mapping
' each cost center to a branch, previewing, then executing or undoing the last run. Load checks
' schema, permissions and that branches exist, then fills the branch lookup and the mapping grid.
' Preview stores a key built from the mapping and date range plus the row count it found. Execute
' re-runs the preview whenever that key no longer matches, asks for confirmation, runs the
' migration, and clears the key so the next execution previews again. Undo reverses only the most
' recent run.
Imports System.Globalization

Public Class FrmBranchMigrate

    ''' <summary>
    ''' Passed through Cs() on every database call, so a value set before the form loads applies to
    ''' all of its queries.
    ''' </summary>
    Public Property ConnectionString As String = ""

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Sets centering on the view's header, row and footer appearances, then on each column's
    ''' header and cell appearance. This way every column is centered even if it has its own
    ''' appearance settings. Columns added after this call are not affected.
    ''' </summary>
    Private Shared Sub CenterColumns(view As DevExpress.XtraGrid.Views.Grid.GridView)
        For Each appearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {view.Appearance.HeaderPanel, view.Appearance.Row, view.Appearance.FooterPanel}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
        For Each column As DevExpress.XtraGrid.Columns.GridColumn In view.Columns
            For Each appearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {column.AppearanceHeader, column.AppearanceCell}
                appearance.Options.UseTextOptions = True
                appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            Next
        Next
    End Sub

    Private Shared Sub ConfigureGroup(group As DevExpress.XtraEditors.GroupControl, name As String, caption As String)
        group.Name = name
        group.Text = caption
        group.Padding = New System.Windows.Forms.Padding(2)
        ' A new Font is created on each call and assigned to the caption appearance; UseFont must
        ' be True or the caption keeps its default font.
        group.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    Private Shared Sub ConfigureLabel(label As DevExpress.XtraEditors.LabelControl, name As String, text As String)
        label.Name = name
        label.Text = text
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.Margin = New System.Windows.Forms.Padding(3)
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        ' Labels are right-aligned (Far) and fill their cell, so each label sits against the
        ' editor that follows it in the layout.
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.Options.UseTextOptions = True
    End Sub

    Private Shared Sub ConfigureDate(editor As DevExpress.XtraEditors.DateEdit, name As String, prompt As String)
        editor.Name = name
        editor.Dock = System.Windows.Forms.DockStyle.Fill
        editor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        editor.Properties.AutoHeight = False
        editor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        editor.Properties.Appearance.Options.UseTextOptions = True
        ' Starting with Nothing and allowing null input lets the editor stay empty and show the
        ' prompt. PeriodFrom/PeriodTo then return no value, which means the range is left open on
        ' that side.
        editor.EditValue = Nothing
        editor.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        editor.Properties.NullValuePrompt = prompt
        ' The mask, display format and edit format all use yyyy-MM-dd, so typed, shown and edited
        ' text stay in one format.
        editor.Properties.Mask.EditMask = "yyyy-MM-dd"
        editor.Properties.Mask.UseMaskAsDisplayFormat = True
        editor.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        editor.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        editor.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        editor.Properties.EditFormat.FormatString = "yyyy-MM-dd"
    End Sub

    Private Shared Sub ConfigureIconCommand(button As DevExpress.XtraEditors.SimpleButton, name As String, hint As String, resources As System.ComponentModel.ComponentResourceManager)
        button.Name = name
        button.AccessibleName = hint
        button.ToolTip = hint
        button.Dock = System.Windows.Forms.DockStyle.Right
        button.Size = New System.Drawing.Size(51, 41)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        ' The SVG is looked up in resources under the control name plus ".ImageOptions.SvgImage",
        ' so the name argument must match the resource key. The CType cast fails if that resource
        ' exists but is not an SvgImage.
        button.ImageOptions.SvgImage = CType(resources.GetObject(name & ".ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        button.TabStop = False
    End Sub

    Private Function Cs() As String
        Return VelratoFinancialStatementsSchemaService.ResolveConnectionString(ConnectionString)
    End Function

    ''' <summary>
    ''' Shared, so it needs no form instance. Access needs the branch permission, the right to see
    ''' all branches, and the edit-transactions permission. Any exception thrown by the checks is
    ''' treated as no access.
    ''' </summary>
    Public Shared Function CanUse() As Boolean
        Try
            Return SilaPermissionEvaluator.CanExecuteLegacyField("BarBranch", False) _
                AndAlso SilaBranchSession.CanSeeAllBranches() _
                AndAlso SilaPermissionEvaluator.CanExecuteLegacyField("ChEditHaraka", False)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The checks run in order: schema ready, then permissions, then at least one branch. The first
    ''' failure throws into the Catch, which shows the error and closes the form.
    ''' </summary>
    Private Sub MigrateLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            If Not VelratoBranchService.SchemaReady(Cs()) Then
                Throw New InvalidOperationException("يلزم تطبيق تحديث قاعدة الشركة لإتاحة الفروع.")
            End If
            If Not CanUse() Then
                Throw New UnauthorizedAccessException("عذرًا... هذه الأداة للمدير أو لمن يملك «الفروع» و«إظهار مستندات كل الفروع» و«تعديل الحركات».")
            End If
            Dim branches As DataTable = VelratoBranchService.ReadBranches(Cs(), True)
            If branches.Rows.Count = 0 Then
                Throw New InvalidOperationException("أنشئ الفروع أولًا من «الفروع».")
            End If
            BranchLookup.DataSource = branches
            MappingGrid.DataSource = LoadMapping(branches)
            PreviewGrid.DataSource = SilaBranchReportsService.NewPreviewTable()
            ShowLastRun()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmBranchMigrate.MigrateLoad", Me, ex.Message, MessageBoxIcon.Exclamation)
            ' Queues Close to run after the Load handler returns, instead of closing the form from
            ' inside its own Load event.
            BeginInvoke(New System.Windows.Forms.MethodInvoker(AddressOf Me.Close))
        End Try
    End Sub

    ''' <summary>
    ''' Reads cost centers that are not marked deleted and adds a BranchID column. Each cost center
    ''' is pre-filled with the first branch whose DefaultTreeCostID equals its ID. Example: if
    ''' branch 2 has DefaultTreeCostID 7, the row for cost center 7 gets BranchID 2. Cost centers
    ''' that no branch points at keep DBNull.
    ''' </summary>
    Private Function LoadMapping(branches As DataTable) As DataTable
        Dim table As DataTable = VelratoReadOnlyDataLoader.ExecuteDataTable(
            "SELECT TreeCostID, ISNULL(TreeCostNo,N'') AS TreeCostNo, ISNULL(TreeCostName,N'') AS TreeCostName FROM TblTreeCost WHERE ISNULL(Del,0)=0 ORDER BY TreeCostID", 30)
        table.Columns.Add("BranchID", GetType(Long))
        For Each cost As DataRow In table.Rows
            Dim costID As Long = Convert.ToInt64(cost("TreeCostID"), CultureInfo.InvariantCulture)
            For Each branch As DataRow In branches.Rows
                If Not IsDBNull(branch("DefaultTreeCostID")) AndAlso Convert.ToInt64(branch("DefaultTreeCostID"), CultureInfo.InvariantCulture) = costID Then
                    cost("BranchID") = Convert.ToInt64(branch("BranchID"), CultureInfo.InvariantCulture)
                    Exit For
                End If
            Next
        Next

        ' Marks the pre-filled values as unchanged, so they count as the starting state and not as
        ' user edits.
        table.AcceptChanges()
        Return table
    End Function

    Private Function Mappings() As Dictionary(Of Long, Long)
        ' Commits any cell still being edited, and the current row, into the DataTable before it
        ' is read. Without this, the last selection made in the grid would be missed.
        MappingView.CloseEditor()
        MappingView.UpdateCurrentRow()

        Dim result As New Dictionary(Of Long, Long)()
        Dim table As DataTable = TryCast(MappingGrid.DataSource, DataTable)
        If table Is Nothing Then
            Return result
        End If

        For Each row As DataRow In table.Rows
            ' Rows with no branch chosen are skipped. BranchID values of zero or less are also
            ' ignored below, so only positive branch IDs become mappings.
            If row.RowState = DataRowState.Deleted OrElse IsDBNull(row("BranchID")) Then
                Continue For
            End If

            Dim branchID As Long = Convert.ToInt64(row("BranchID"), CultureInfo.InvariantCulture)
            If branchID > 0 Then
                ' Keyed by TreeCostID, so each cost center maps to at most one branch; a repeated
                ' TreeCostID would keep the last row's branch.
                result(Convert.ToInt64(row("TreeCostID"), CultureInfo.InvariantCulture)) = branchID
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Returns a value only when the editor holds a Date; an empty editor gives Nothing.
    ''' </summary>
    Private Function PeriodFrom() As Date?
        Return If(TypeOf DateFrom.EditValue Is Date, CDate(DateFrom.EditValue), CType(Nothing, Date?))
    End Function

    Private Function PeriodTo() As Date?
        Return If(TypeOf DateTo.EditValue Is Date, CDate(DateTo.EditValue), CType(Nothing, Date?))
    End Function

    ''' <summary>
    ''' Builds a key that identifies one preview, so ExecuteClick can tell whether the mapping or
    ''' dates changed since the preview. Pairs are sorted with ordinal order, so dictionary order
    ''' does not matter. Example: {5→2, 3→1} with only a From date gives "3&gt;1;5&gt;2|" followed
    ''' by the From date as yyyyMMdd, then "|". The result always contains at least "||", so it
    ''' never equals the empty _previewKey.
    ''' </summary>
    Private Function CurrentKey(map As Dictionary(Of Long, Long)) As String
        Dim parts As New List(Of String)()
        For Each item As KeyValuePair(Of Long, Long) In map
            parts.Add(item.Key.ToString(CultureInfo.InvariantCulture) & ">" & item.Value.ToString(CultureInfo.InvariantCulture))
        Next
        parts.Sort(StringComparer.Ordinal)
        Return String.Join(";", parts) & "|" & If(PeriodFrom().HasValue, PeriodFrom().Value.ToString("yyyyMMdd", CultureInfo.InvariantCulture), "") & "|" & If(PeriodTo().HasValue, PeriodTo().Value.ToString("yyyyMMdd", CultureInfo.InvariantCulture), "")
    End Function

    Private Sub PreviewClick(sender As Object, e As EventArgs) Handles BtnPreview.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            RunPreview()
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmBranchMigrate.PreviewClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Returns False only when no cost center has a branch, and sets a status message in that case.
    ''' A To date earlier than the From date throws instead, and the caller's Catch reports it. A
    ''' successful preview records the key and the row count that ExecuteClick relies on.
    ''' </summary>
    Private Function RunPreview() As Boolean
        Dim map As Dictionary(Of Long, Long) = Mappings()
        If map.Count = 0 Then
            StatusLabel.Text = "اختر فرعًا لمركز تكلفة واحد على الأقل."
            Return False
        End If

        If PeriodFrom().HasValue AndAlso PeriodTo().HasValue AndAlso CDate(PeriodTo().Value) < CDate(PeriodFrom().Value) Then
            Throw New ArgumentException("تاريخ النهاية قبل تاريخ البداية.")
        End If

        Dim preview As VelratoBranchMigrationPreview = SilaBranchReportsService.PreviewMigration(Cs(), map, PeriodFrom(), PeriodTo())
        PreviewGrid.DataSource = preview.ByBranch
        _previewKey = CurrentKey(map)
        _previewRows = preview.TotalRows

        ' The mixed-journal part of the message is added only when that count is above zero.
        StatusLabel.Text = "المعاينة: " & preview.TotalRows.ToString("#,##0", CultureInfo.InvariantCulture) & " صفًا بلا فرع ستأخذ فرعها." _
            & If(preview.MixedJournals > 0, " " & preview.MixedJournals.ToString("#,##0", CultureInfo.InvariantCulture) & " قيدًا يمس فروعًا مختلفة لن يُنسخ ويبقى للفرع الرئيسي.", "") _
            & " اضغط «تنفيذ» (F10) للمتابعة."
        Return True
    End Function

    Private Sub ExecuteClick(sender As Object, e As EventArgs) Handles BtnExecute.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim map As Dictionary(Of Long, Long) = Mappings()
            ' If the mapping or dates changed since the last preview, or no preview has run yet,
            ' the preview runs again first. Execution stops if that preview finds no mapping; if
            ' it throws, the Catch reports it.
            If _previewKey <> CurrentKey(map) AndAlso Not RunPreview() Then
                Return
            End If

            ' A preview count of zero means there is nothing to write, so the confirmation dialog
            ' is never shown.
            If _previewRows = 0 Then
                StatusLabel.Text = "لا توجد مستندات بلا فرع تطابق الربط والفترة؛ لا شيء للنسخ."
                Return
            End If

            ' Restores the normal cursor while the confirmation dialog waits for the user, then
            ' sets the wait cursor again once the user confirms.
            Me.Cursor = Cursors.Default
            Dim confirmation As String = "سيُكتب الفرع على " & _previewRows.ToString("#,##0", CultureInfo.InvariantCulture) _
                & " صفًا من المستندات القديمة التي بلا فرع، بعد نسخة احتياطية كاملة للقاعدة." & vbCrLf _
                & "لا يتغير أي مبلغ أو حساب أو مركز تكلفة، ويمكن التراجع عن العملية لاحقًا." & vbCrLf & vbCrLf _
                & "هل تريد المتابعة؟"
            If DevExpress.XtraEditors.XtraMessageBox.Show(Me, confirmation, Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                Return
            End If

            Me.Cursor = Cursors.WaitCursor
            StatusLabel.Text = "جارٍ أخذ نسخة احتياطية ثم النسخ..."
            ' Refresh repaints the label immediately, so the progress text is visible while the
            ' migration call blocks the UI thread.
            StatusLabel.Refresh()
            Dim result As VelratoBranchMigrationResult = SilaBranchReportsService.ExecuteMigration(Cs(), map, PeriodFrom(), PeriodTo(), MedicalClinicalSql.UserNo(), "")
            ' Invalidates cached branch scope after documents gain branches, then records the run
            ' ID, row count and backup path in the user history.
            VelratoBranchScope.Invalidate()
            TelvaBexModule.SetUserHistory(0, result.RunID, "نسخ الفرع من مراكز التكلفة", "نسخ الفرع على [ " & result.RowsAffected & " ] صفًا، العملية [ " & result.RunID & " ]،" & " النسخة الاحتياطية [ " & result.BackupPath & " ] عند الساعة: " & Now & " ")

            ' Clearing the key forces the next Execute to preview again, so a stale row count is
            ' not reused against data the run has just changed.
            _previewKey = ""
            PreviewGrid.DataSource = SilaBranchReportsService.NewPreviewTable()
            StatusLabel.Text = "تم: كُتب الفرع على " & result.RowsAffected.ToString("#,##0", CultureInfo.InvariantCulture) & " صفًا (العملية " & result.RunID.ToString(CultureInfo.InvariantCulture) & "). النسخة الاحتياطية: " & result.BackupPath
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmBranchMigrate.ExecuteClick", Me, "لم يُنسخ شيء: " & ex.Message, MessageBoxIcon.Exclamation, "")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub UndoClick(sender As Object, e As EventArgs) Handles BtnUndo.Click
        Try
            ' Only the most recent run is offered for undo. Its RunID and RowsAffected are shown
            ' in the confirmation before anything changes.
            Dim last As DataTable = SilaBranchReportsService.LastRun(Cs())
            If last.Rows.Count = 0 Then
                StatusLabel.Text = "لا توجد عملية نسخ للتراجع عنها."
                Return
            End If

            Dim runID As Long = Convert.ToInt64(last.Rows(0)("RunID"), CultureInfo.InvariantCulture)
            Dim rows As Long = Convert.ToInt64(last.Rows(0)("RowsAffected"), CultureInfo.InvariantCulture)
            If DevExpress.XtraEditors.XtraMessageBox.Show(Me, "التراجع عن عملية النسخ رقم " & runID.ToString(CultureInfo.InvariantCulture) & " (" & rows.ToString("#,##0", CultureInfo.InvariantCulture) & " صفًا)؟ تعود تلك المستندات بلا فرع، أي للفرع الرئيسي.", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                Return
            End If

            Me.Cursor = Cursors.WaitCursor
            ' Returns the number of rows set back to no branch; that count is logged and shown
            ' instead of the stored RowsAffected.
            Dim restored As Long = SilaBranchReportsService.UndoMigration(Cs(), runID, MedicalClinicalSql.UserNo())
            VelratoBranchScope.Invalidate()
            TelvaBexModule.SetUserHistory(0, runID, "تراجع عن نسخ الفرع", "التراجع عن عملية نسخ الفرع [ " & runID & " ] وإعادة [ " & restored & " ] صفًا بلا فرع عند الساعة: " & Now & " ")

            ' Undo changes which rows have no branch, so the stored preview is discarded and the
            ' next Execute previews again.
            _previewKey = ""
            StatusLabel.Text = "تم التراجع: عاد " & restored.ToString("#,##0", CultureInfo.InvariantCulture) & " صفًا بلا فرع."
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmBranchMigrate.UndoClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Shows the latest run's ID, date and row count when one exists. If there is no run, or
    ''' anything in the read or formatting fails, the current status text is left as it was.
    ''' </summary>
    Private Sub ShowLastRun()
        Try
            Dim last As DataTable = SilaBranchReportsService.LastRun(Cs())
            If last.Rows.Count = 0 Then
                Return
            End If
            StatusLabel.Text = "آخر عملية نسخ: رقم " & Convert.ToString(last.Rows(0)("RunID"), CultureInfo.InvariantCulture) _
                & " بتاريخ " & Convert.ToDateTime(last.Rows(0)("SaveDate"), CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) _
                & " (" & Convert.ToInt64(last.Rows(0)("RowsAffected"), CultureInfo.InvariantCulture).ToString("#,##0", CultureInfo.InvariantCulture) & " صفًا). يمكن التراجع عنها (F11)."
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' F5, F10 and F11 call the same handlers as the Preview, Execute and Undo buttons, so the
    ''' keyboard gets the same checks and confirmations. Escape closes the form.
    ''' </summary>
    Private Sub MigrateKeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.F5
                PreviewClick(sender, EventArgs.Empty)
                e.Handled = True
            Case Keys.F10
                ExecuteClick(sender, EventArgs.Empty)
                e.Handled = True
            Case Keys.F11
                UndoClick(sender, EventArgs.Empty)
                e.Handled = True
            Case Keys.Escape
                Me.Close()
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Mapping/date key of the last successful preview; empty means no valid preview exists.
    ''' </summary>
    Private _previewKey As String = ""
    ''' <summary>
    ''' Rows the last preview would update; ExecuteClick uses it for the zero check and the
    ''' confirmation text.
    ''' </summary>
    Private _previewRows As Long

End Class
