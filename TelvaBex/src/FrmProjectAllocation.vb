' Lets the user list existing documents by kind, date range, cost centre and project tag, tick
' rows in the grid, and then write a chosen project (and project item) onto them or remove it.
' Load checks that the company database supports projects and that the user holds the allocation
' permission, and closes the form if either fails. Search turns the filter controls into a filter
' object, reads a table from the allocation service and binds it to the grid. Assign and clear
' both go through ApplyProject, which turns the selected rows into items, asks for confirmation,
' checks the permission again, writes, logs the action and then reruns the search. The picker
' handlers keep hidden ID text boxes in step with the visible name editors, which the filter,
' assignment and print frame then read.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmProjectAllocation

    ''' <summary>
    ''' Cs resolves this on every call, so a caller can set it after construction and before Load
    ''' and the change still takes effect.
    ''' </summary>
    Public Property ConnectionString As String

    ''' <summary>
    ''' Bulk assigns a project to, or removes it from, a set of existing
    ''' documents. Amounts and accounts are not changed.
    ''' </summary>
    Public Sub New()
        ' Set before InitializeComponent so the property holds an empty string rather than Nothing
        ' unless a caller assigns something else.
        ConnectionString = ""
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Nothing is cached here, so each service call resolves the connection string from the
    ''' property's current value.
    ''' </summary>
    Private Function Cs() As String
        Return VelratoFinancialStatementsSchemaService.ResolveConnectionString(ConnectionString)
    End Function

    Private Sub AllocationLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Starts the kind selector at its first entry; CurrentFilter still clamps a -1 index to 0
        ' in case the selection is cleared later.
        DocumentKind.SelectedIndex = 0

        ' Both checks throw so that one catch shows the message and closes the form; Exit Sub
        ' skips wiring the cost-centre filter for a form that is closing.
        Try
            If Not SilaProjectService.SchemaReady(Cs()) Then
                Throw New InvalidOperationException("يلزم تطبيق تحديث قاعدة الشركة لإتاحة المشاريع.")
            End If
            If Not SilaPermissionEvaluator.CanExecuteLegacyField("BarProjectAllocation", False) Then
                Throw New UnauthorizedAccessException("عذرًا... ليس لديك صلاحية «تخصيص المشاريع».")
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmProjectAllocation.AllocationLoad", Me, ex.Message, MessageBoxIcon.Warning)
            ' Queues Close so it runs after the Load handler has returned, instead of closing the
            ' form from inside its own Load event.
            Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))
            Exit Sub
        End Try

        ' Cost-centre row filter.
        SilaReportDimensions.WireCostCenterFilter(TreeCostID, TreeCostName, TreeCostNameLabel)
        ' ColumnByName returns Nothing when the grid has no column with that name, so the
        ' dimension setup is skipped instead of failing.
        Dim costColumn As GridColumn = View.Columns.ColumnByName("colTreeCostName")
        If costColumn IsNot Nothing Then
            SilaReportDimensions.ApplyDimensionColumns(View, New GridColumn() {costColumn})
        End If
    End Sub

    ' ------------------------------------------------------------------------
    ' Filters
    ' ------------------------------------------------------------------------

    Private Function CurrentFilter() As VelratoProjectAllocationFilter
        ' The cost-centre ID comes from the hidden text box that CostPickerButton fills, turned
        ' into a number by ToId.
        Dim filter As New VelratoProjectAllocationFilter() With {
            .Kind = Math.Max(0, DocumentKind.SelectedIndex),
            .TreeCostID = SilaDimensionTags.ToId(TreeCostID.Text)
        }
        ' A date bound is set only when the editor holds an actual Date; any other value leaves
        ' that side of the range open.
        If DateFrom.EditValue IsNot Nothing AndAlso TypeOf DateFrom.EditValue Is Date Then
            filter.DateFrom = CDate(DateFrom.EditValue)
        End If
        If DateTo.EditValue IsNot Nothing AndAlso TypeOf DateTo.EditValue Is Date Then
            filter.DateTo = CDate(DateTo.EditValue)
        End If
        ' Untagged-only takes precedence and asks for documents with project 0; otherwise a picked
        ' project (ID above 0) filters on that project, and with neither, ProjectFilter is not set
        ' here.
        If UntaggedOnly.Checked Then
            filter.ProjectFilter = 0
        ElseIf SilaDimensionTags.ToId(FilterProjectID.Text) > 0 Then
            filter.ProjectFilter = SilaDimensionTags.ToId(FilterProjectID.Text)
        End If
        Return filter
    End Function

    Private Sub SearchClick(sender As Object, e As EventArgs) Handles BtnSearch.Click
        Try
            Cursor = Cursors.WaitCursor
            Dim filter As VelratoProjectAllocationFilter = CurrentFilter()
            ' Checked before the database is queried: a range from the 10th to the 5th throws,
            ' while equal dates pass.
            If filter.DateFrom.HasValue AndAlso filter.DateTo.HasValue AndAlso filter.DateTo.Value < filter.DateFrom.Value Then
                Throw New ArgumentException("تاريخ النهاية قبل تاريخ البداية.")
            End If

            Dim documents As DataTable = SilaProjectAllocationService.ReadDocuments(Cs(), filter)
            ' Rebinding and clearing the selection keeps rows ticked in the previous result from
            ' carrying over, and UpdateSelection refreshes the count label to match.
            Grid.DataSource = documents
            View.ClearSelection()
            UpdateSelection()
            ' Reaching MaxRows is taken to mean the result was cut off; if MaxRows were 500 and
            ' 500 rows came back, the label asks the user to narrow the period.
            StatusLabel.Text = If(documents.Rows.Count >= filter.MaxRows,
                "عُرض أحدث " & documents.Rows.Count.ToString(System.Globalization.CultureInfo.InvariantCulture) & " مستند؛ ضيّق الفترة لعرض الباقي.",
                "عدد المستندات: " & documents.Rows.Count.ToString(System.Globalization.CultureInfo.InvariantCulture) & ". حدد المستندات بالمربعات ثم اختر المشروع.")
        Catch ex As Exception
            ' The status label shows a short customer message and the dialog shows the full
            ' details.
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmProjectAllocation.SearchClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        Finally
            ' Runs on success and on failure, so the wait cursor never stays on.
            Cursor = Cursors.Default
        End Try
    End Sub

    ' ------------------------------------------------------------------------
    ' Selection → assignment
    ' ------------------------------------------------------------------------

    Private Function SelectedItems() As List(Of SilaProjectAllocationItem)
        Dim selected As New List(Of SilaProjectAllocationItem)()
        ' GetSelectedRows returns row handles; negative handles belong to group rows in the grid,
        ' and GetDataRow may return Nothing, so only data rows become items.
        For Each rowIndex As Integer In View.GetSelectedRows()
            If rowIndex < 0 Then
                Continue For
            End If
            Dim row As DataRow = View.GetDataRow(rowIndex)
            If row Is Nothing Then
                Continue For
            End If
            ' Each item carries the Kind, DocumentID and DocumentType columns of the row, which
            ' together identify the document for Assign.
            selected.Add(New SilaProjectAllocationItem() With {
                .Kind = Convert.ToString(row("Kind"), System.Globalization.CultureInfo.InvariantCulture),
                .DocumentID = Convert.ToInt64(row("DocumentID"), System.Globalization.CultureInfo.InvariantCulture),
                .DocumentType = Convert.ToInt64(row("DocumentType"), System.Globalization.CultureInfo.InvariantCulture)
            })
        Next
        Return selected
    End Function

    Private Sub UpdateSelection()
        SelectionLabel.Text = "المحدد: " & View.SelectedRowsCount.ToString(System.Globalization.CultureInfo.InvariantCulture) & " مستند"
    End Sub

    Private Sub SelectionChanged(sender As Object, e As DevExpress.Data.SelectionChangedEventArgs) Handles View.SelectionChanged
        UpdateSelection()
    End Sub

    Private Sub AssignClick(sender As Object, e As EventArgs) Handles BtnAssign.Click
        ' An ID of 0 means no target project has been picked, so focus moves to the picker and
        ' nothing is written.
        Dim projectId As Long = SilaDimensionTags.ToId(TargetProjectID.Text)
        If projectId = 0 Then
            StatusLabel.Text = "اختر المشروع المطلوب أولًا."
            TargetProjectName.Select()
            Return
        End If
        ' The {0} placeholder in the question is filled with the number of selected documents in
        ' ApplyProject.
        ApplyProject(projectId, "سيُسند المشروع «" & TargetProjectName.Text.Trim() & "» إلى {0} مستند محدد، ويُكتب على سطور حركتها وقيودها. المبالغ والحسابات لا تتغير. هل تريد الاستمرار؟")
    End Sub

    Private Sub ClearClick(sender As Object, e As EventArgs) Handles BtnClear.Click
        ' Project 0 means removal, and ApplyProject also passes 0 as the project item in that
        ' case.
        ApplyProject(0, "سيُزال المشروع من {0} مستند محدد ومن سطور حركتها وقيودها. هل تريد الاستمرار؟")
    End Sub

    ''' <summary>
    ''' Order matters: selection, confirmation, permission, write, history log, refresh, and then
    ''' the status text, which is set last because the refresh overwrites StatusLabel.
    ''' </summary>
    Private Sub ApplyProject(projectId As Long, question As String)
        Dim items As List(Of SilaProjectAllocationItem) = SelectedItems()
        If items.Count = 0 Then
            StatusLabel.Text = "حدد مستندًا واحدًا على الأقل بالمربع في أول السطر."
            Return
        End If

        ' Any answer other than Yes cancels without touching the database.
        If XtraMessageBox.Show(Me, String.Format(System.Globalization.CultureInfo.InvariantCulture, question, items.Count), Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
            Return
        End If

        Try
            Cursor = Cursors.WaitCursor
            ' The permission is checked again at the moment of writing, not only when the form
            ' opened.
            If Not SilaPermissionEvaluator.CanExecuteLegacyField("BarProjectAllocation", False) Then
                Throw New UnauthorizedAccessException("عذرًا... ليس لديك صلاحية «تخصيص المشاريع».")
            End If

            ' The project item ID is sent only when assigning; Assign returns the number of
            ' documents updated, which the log and the status text both use.
            Dim updated As Integer = SilaProjectAllocationService.Assign(Cs(), items, projectId, If(projectId > 0, SilaDimensionTags.ToId(TargetProjectItemID.Text), 0))
            Dim action As String = If(projectId > 0, "تخصيص المشروع [ " & TargetProjectName.Text.Trim() & " ]", "إزالة المشروع")
            TelvaBexModule.SetUserHistory(0, 0, "تخصيص المشاريع", action & " لعدد " & updated.ToString(System.Globalization.CultureInfo.InvariantCulture) & " مستند عند الساعة: " & Now() & " ")
            ' Rerunning the search shows the new tags and clears the selection, so the same rows
            ' are not applied twice by accident.
            SearchClick(Me, EventArgs.Empty)
            StatusLabel.Text = If(projectId > 0,
                "أُسند المشروع إلى " & updated.ToString(System.Globalization.CultureInfo.InvariantCulture) & " مستند.",
                "أُزيل المشروع من " & updated.ToString(System.Globalization.CultureInfo.InvariantCulture) & " مستند.")
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmProjectAllocation.ApplyProject", Me, ex.Message, MessageBoxIcon.Warning, "")
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ' ------------------------------------------------------------------------
    ' Printing
    ' ------------------------------------------------------------------------

    Private Sub PrintClick(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Try
            ' A new printing system is built on each click, with the grid as the printed
            ' component, laid out right to left and wrapped in the report frame before
            ' CreateDocument builds the pages.
            Dim printingSystem As New DevExpress.XtraPrinting.PrintingSystem()
            Dim link As New DevExpress.XtraPrinting.PrintableComponentLink(printingSystem)
            printingSystem.Links.Add(link)
            link.Component = Grid

            SilaGridPrint.PrepareRightToLeft(link)
            link.RightToLeftLayout = True
            VelratoReportFrame.Apply(link, BuildPrintFrame())

            ' Default file name offered when the preview is exported.
            printingSystem.ExportOptions.PrintPreview.DefaultFileName = "تخصيص المشاريع"
            link.CreateDocument()

            Using frm As New FrmReport()
                frm.docViewer.DocumentSource = link
                frm.docViewer.Refresh()
                frm.DocumentTitel = "تخصيص المشاريع"
                frm.ShowDialog(Me)
            End Using
        Catch ex As Exception
            ' Print failures are reported only in the status label, without the details dialog
            ' that search and apply show.
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmProjectAllocation.PrintClick", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the filter editors as they are at print time, so the header shows the current controls
    ''' even if they changed since the last search.
    ''' </summary>
    Private Function BuildPrintFrame() As VelratoReportFrameInfo
        Dim frame As New VelratoReportFrameInfo() With {
            .Title = "مستندات المشاريع",
            .PrintedBy = Convert.ToString(TelvaBexModule.UserCaption),
            .PrintedAt = Now()
        }
        frame.AddFilter("نوع المستند", DocumentKind.Text)
        Dim periodFrom As Date? = Nothing
        Dim periodTo As Date? = Nothing
        If DateFrom.EditValue IsNot Nothing AndAlso TypeOf DateFrom.EditValue Is Date Then
            periodFrom = CDate(DateFrom.EditValue)
        End If
        If DateTo.EditValue IsNot Nothing AndAlso TypeOf DateTo.EditValue Is Date Then
            periodTo = CDate(DateTo.EditValue)
        End If
        ' A period is added only when at least one bound is set; a one-sided range passes Nothing
        ' for the open side.
        If periodFrom.HasValue OrElse periodTo.HasValue Then
            frame.AddPeriod(periodFrom, periodTo)
        End If
        ' Mirrors CurrentFilter: untagged-only is printed as a fixed label, otherwise whatever
        ' name the filter project editor shows.
        If UntaggedOnly.Checked Then
            frame.AddFilter("المشروع", "بلا مشروع")
        Else
            frame.AddFilter("المشروع", FilterProjectName.Text)
        End If
        frame.AddFilter("مركز التكلفة", TreeCostName.Text)
        ' Also prints any column filter the user has applied inside the grid itself.
        frame.AddGridFilter(Grid)
        Return frame
    End Function

    ' ------------------------------------------------------------------------
    ' Pickers
    ' ------------------------------------------------------------------------

    Private Sub ProjectPickerButton(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TargetProjectName.ButtonClick, FilterProjectName.ButtonClick
        ' One handler serves both project editors; the sender decides which hidden ID box is
        ' written, and only the target editor has an item box, so only it picks a project together
        ' with an item.
        Dim edit As DevExpress.XtraEditors.ComboBoxEdit = DirectCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        Dim idHolder As DevExpress.XtraEditors.TextEdit = If(edit Is TargetProjectName, TargetProjectID, FilterProjectID)
        Dim itemHolder As DevExpress.XtraEditors.TextEdit = If(edit Is TargetProjectName, TargetProjectItemID, Nothing)

        ' The delete button clears the ID, name and item, and is marked so that the Click event
        ' that follows is consumed by ProjectPickerClick and does not reopen the picker.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            SilaDimensionUi.ClearProject(idHolder, edit, itemHolder)
            Return
        End If
        If itemHolder IsNot Nothing Then
            SilaDimensionUi.PickProjectAndItem(idHolder, edit, itemHolder)
        Else
            SilaDimensionUi.PickProject(idHolder, edit)
        End If

        ' Picking a filter project unticks untagged-only; together with UntaggedChanged this keeps
        ' the two filters from both being set.
        If edit Is FilterProjectName AndAlso SilaDimensionTags.ToId(FilterProjectID.Text) > 0 Then
            UntaggedOnly.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Clicking the editor body opens the same picker, unless this click belongs to a delete-button
    ''' press already handled.
    ''' </summary>
    Private Sub ProjectPickerClick(sender As Object, e As EventArgs) Handles TargetProjectName.Click, FilterProjectName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Return
        End If
        ProjectPickerButton(sender, Nothing)
    End Sub

    ''' <summary>
    ''' Same delete-then-pick pattern as the project editors, but with the cost-centre tree dialog.
    ''' </summary>
    Private Sub CostPickerButton(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeCostName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeCostID.Text = ""
            TreeCostName.Text = ""
            Return
        End If
        Using frm As New FrmTreeCost()
            frm.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
            frm.ShowDialog(Me)
            ' ReturnedNo of 0 means the dialog closed without a choice, so the previous cost
            ' centre stays.
            If frm.ReturnedNo = 0 Then
                Return
            End If
            ' Stored as invariant text because CurrentFilter reads it back through ToId.
            TreeCostID.Text = frm.ReturnedNo.ToString(System.Globalization.CultureInfo.InvariantCulture)
            TreeCostName.Text = frm.ReturnedName
        End Using
    End Sub

    Private Sub CostPickerClick(sender As Object, e As EventArgs) Handles TreeCostName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Return
        End If
        CostPickerButton(sender, Nothing)
    End Sub

    ''' <summary>Selecting "untagged only" clears any chosen filter project.</summary>
    Private Sub UntaggedChanged(sender As Object, e As EventArgs) Handles UntaggedOnly.CheckedChanged
        If UntaggedOnly.Checked Then
            SilaDimensionUi.ClearProject(FilterProjectID, FilterProjectName, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' F5 searches, F10 assigns, F12 prints and Escape closes; removing a project has no shortcut
    ''' and needs the button.
    ''' </summary>
    Private Sub AllocationKeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.F5
                SearchClick(sender, EventArgs.Empty)
                e.Handled = True
            Case Keys.F10
                AssignClick(sender, EventArgs.Empty)
                e.Handled = True
            Case Keys.F12
                PrintClick(sender, EventArgs.Empty)
                e.Handled = True
            Case Keys.Escape
                Me.Close()
                e.Handled = True
        End Select
    End Sub

End Class
