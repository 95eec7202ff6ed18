' Lists journal rows tied to a project and totals their debits and credits. The rows can be
' narrowed by project, project item, account, cost centre, branch and period. On load the form
' checks the schema and the user's permission, applies the dimension layout filters and copies any
' Initial* values into the filter editors; if a project was preset it queues a search. SearchClick
' reads the rows through VelratoProjectStatementService.ReadMovement and binds them to the grid,
' while StatementClick and PrintClick reuse the same filter editors for a project statement
' preview or a grid printout. A lazily created SilaReportShellBinder owns the filter drawer and
' command keys, and supplies filter captions to the print frame.
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Grid

''' <summary>
''' شاشة حركة المشاريع: قيود معتمدة مُوسومة بمشروع ظاهرة بحسابها ومستندها ومشروعها،
''' مع كشف المشروع (إيرادات/تكاليف/ربح/موازنة) بدل الرصيد التراكمي.
''' </summary>
Public Class FrmProjectHaraka
    ''' <summary>
    ''' Every use goes through Cs, which passes it to ResolveConnectionString, so set it before the
    ''' form loads.
    ''' </summary>
    Public Property ConnectionString As String = ""
    ''' <summary>
    ''' Initial* values are read only in MovementLoad and must be set before the form is shown. A
    ''' project ID above zero fills the project filter and starts a search automatically.
    ''' </summary>
    Public Property InitialProjectID As Long
    Public Property InitialProjectName As String = ""
    ''' <summary>
    ''' Only the date part is used; MovementLoad applies .Date, so any time of day is dropped.
    ''' </summary>
    Public Property InitialPeriodFrom As Date?
    Public Property InitialPeriodTo As Date?
    ''' <summary>
    ''' Applied only when InitialProjectID is also above zero and the project-item column is visible
    ''' in the layout.
    ''' </summary>
    Public Property InitialProjectItemID As Long
    Public Property InitialProjectItemName As String = ""

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Sets the group's name, caption, padding of 2 and a bold 9.5pt caption font. UseFont must be
    ''' True or DevExpress ignores the appearance font.
    ''' </summary>
    Private Shared Sub ConfigureGroup(ByVal group As DevExpress.XtraEditors.GroupControl, ByVal name As String, ByVal caption As String)
        group.Name = name
        group.Text = caption
        group.Padding = New System.Windows.Forms.Padding(2)
        group.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    ''' <summary>
    ''' Docks the label to fill its cell, centres it vertically and aligns it Far horizontally.
    ''' UseTextOptions turns those alignments on.
    ''' </summary>
    Private Shared Sub ConfigureLabel(ByVal label As DevExpress.XtraEditors.LabelControl, ByVal name As String, ByVal text As String)
        label.Name = name
        label.Text = text
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.Margin = New System.Windows.Forms.Padding(3)
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.Options.UseTextOptions = True
    End Sub

    ''' <summary>
    ''' Applies the shared fill docking and margins to any editor. Editors derived from TextEdit,
    ''' which include ComboBoxEdit and DateEdit, also get AutoHeight off so they follow the cell
    ''' height, plus centred text.
    ''' </summary>
    Private Shared Sub ConfigureEditor(ByVal editor As DevExpress.XtraEditors.BaseEdit, ByVal name As String)
        editor.Name = name
        editor.Dock = System.Windows.Forms.DockStyle.Fill
        editor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)

        Dim text = TryCast(editor, DevExpress.XtraEditors.TextEdit)
        If text IsNot Nothing Then
            text.Properties.AutoHeight = False
            text.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            text.Properties.Appearance.Options.UseTextOptions = True
        End If
    End Sub

    ''' <summary>
    ''' Replaces the default buttons with Delete followed by Combo and disables typing, so the value
    ''' only comes from the picker handlers below. The Delete button is the one that
    ''' VelratoComboBoxEditDeleteSupport.IsDeleteButton detects.
    ''' </summary>
    Private Shared Sub ConfigurePicker(ByVal editor As DevExpress.XtraEditors.ComboBoxEdit, ByVal name As String, ByVal hint As String)
        ConfigureEditor(editor, name)
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() _
        {
            New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete),
            New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)
        })
        editor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        editor.ToolTip = hint
    End Sub

    ''' <summary>
    ''' Hidden read-only editors hold the numeric IDs as text; SilaDimensionTags.ToId turns them
    ''' back into numbers when filtering.
    ''' </summary>
    Private Shared Sub ConfigureHiddenId(ByVal editor As DevExpress.XtraEditors.TextEdit, ByVal name As String)
        editor.Name = name
        editor.Visible = False
        editor.TabStop = False
        editor.Properties.ReadOnly = True
    End Sub

    ''' <summary>
    ''' Starts empty and allows null, so a blank date leaves that end of the period open. PeriodFrom
    ''' and PeriodTo return Nothing in that case.
    ''' </summary>
    Private Shared Sub ConfigureDate(ByVal editor As DevExpress.XtraEditors.DateEdit, ByVal name As String, ByVal prompt As String)
        ConfigureEditor(editor, name)
        editor.EditValue = Nothing
        editor.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        editor.Properties.NullValuePrompt = prompt
        editor.Properties.Mask.EditMask = "yyyy-MM-dd"
        editor.Properties.Mask.UseMaskAsDisplayFormat = True
        editor.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        editor.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        editor.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        editor.Properties.EditFormat.FormatString = "yyyy-MM-dd"
    End Sub

    ''' <summary>
    ''' The SVG image is looked up under the key name &amp; ".ImageOptions.SvgImage", so the
    ''' resource must be stored under the control's name. TabStop is off, so the button is reached
    ''' by mouse or shortcut only.
    ''' </summary>
    Private Shared Sub ConfigureIconCommand(ByVal button As DevExpress.XtraEditors.SimpleButton, ByVal name As String, ByVal hint As String, ByVal resources As System.ComponentModel.ComponentResourceManager)
        button.Name = name
        button.AccessibleName = hint
        button.ToolTip = hint
        button.Dock = System.Windows.Forms.DockStyle.Right
        button.Size = New System.Drawing.Size(51, 41)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        button.ImageOptions.SvgImage = CType(resources.GetObject(name & ".ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        button.TabStop = False
    End Sub

    Private Function Cs() As String
        Return VelratoFinancialStatementsSchemaService.ResolveConnectionString(ConnectionString)
    End Function

    ''' <summary>
    ''' Runs EnsureReportShell first so the shell exists even if a check below fails. Any exception
    ''' reports the error and then closes the form.
    ''' </summary>
    Private Sub MovementLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        EnsureReportShell()
        Try
            If Not SilaProjectService.SchemaReady(Cs()) Then
                Throw New InvalidOperationException("يلزم تطبيق تحديث قاعدة الشركة لإتاحة المشاريع.")
            End If
            If Not SilaPermissionEvaluator.CanExecuteLegacyField("BarProjectHaraka") Then
                Throw New UnauthorizedAccessException("عذرًا... ليس لديك صلاحية «حركة المشاريع».")
            End If

            ' The cost-centre layout filter runs before the grid column is adjusted, and only the
            ' cost-centre column is passed to ApplyDimensionColumns.
            SilaReportDimensions.ApplyCostCenterLayoutFilter(TreeCostID, TreeCostName, ReportLayoutTreeCostName)
            Dim costColumn = View.Columns.ColumnByName("colTreeCostName")
            If costColumn IsNot Nothing Then
                SilaReportDimensions.ApplyDimensionColumns(View, {costColumn}, Nothing, Nothing, Nothing)
            End If

            SilaDimensionUi.ApplyBranchLayoutFilter(BranchID, BranchName, ReportLayoutBranchName)
            SilaDimensionUi.ResetReportBranch(BranchID, BranchName)
            ' The returned flag drives both the grid column's visibility and whether a preset
            ' project item is accepted.
            Dim projectItemVisible = SilaDimensionUi.ApplyProjectItemLayoutFilter(ProjectID, ProjectItemID, ProjectItemName, ReportLayoutProjectItemName)
            Dim projectItemColumn = View.Columns.ColumnByName("colProjectItemName")
            If projectItemColumn IsNot Nothing Then projectItemColumn.Visible = projectItemVisible

            If InitialPeriodFrom.HasValue Then DateFrom.EditValue = InitialPeriodFrom.Value.Date
            If InitialPeriodTo.HasValue Then DateTo.EditValue = InitialPeriodTo.Value.Date
            If InitialProjectID > 0 Then
                ' Invariant culture keeps the digits parseable by ToId regardless of the user's
                ' locale.
                ProjectID.Text = InitialProjectID.ToString(Globalization.CultureInfo.InvariantCulture)
                ProjectName.Text = InitialProjectName
                If InitialProjectItemID > 0 AndAlso projectItemVisible Then
                    ProjectItemID.Text = InitialProjectItemID.ToString(Globalization.CultureInfo.InvariantCulture)
                    ProjectItemName.Text = InitialProjectItemName
                End If
                ' BeginInvoke defers the search until the load handler has returned, so it runs on
                ' a form that has finished loading.
                BeginInvoke(New MethodInvoker(Sub() SearchClick(Me, EventArgs.Empty)))
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmProjectHaraka.MovementLoad", Me, ex.Message, MessageBoxIcon.Exclamation)
            ' Closing is posted rather than called directly, so the form closes after Load
            ' completes.
            BeginInvoke(New MethodInvoker(AddressOf Close))
        End Try
    End Sub

    ''' <summary>
    ''' Stays Nothing until EnsureReportShell runs. Load, ProcessCmdKey and BuildPrintFrame each
    ''' call EnsureReportShell first, so whichever runs first creates it.
    ''' </summary>
    Private _shell As SilaReportShellBinder

    Private Sub EnsureReportShell()
        If _shell IsNot Nothing Then Return
        _shell = New SilaReportShellBinder(Me, ReportFilterRoot, ReportDrawerRoot, ReportAdvancedSummary, ReportFilterDrawer, BtnReportFilters, BtnPinReportFilters, ReportDrawerLayout, ReportFilterLayout, BtnSearch, CommandPanel, Nothing, Nothing, Nothing, Nothing)
        ' Ties the shell to the grid's binding via CommitOnBind.
        _shell.CommitOnBind(Grid)
    End Sub

    ''' <summary>
    ''' Keys go to the shell first. When it handles one, returning True consumes the key, so base
    ''' processing never sees it.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        EnsureReportShell()
        If _shell.HandleCommandKey(keyData, ActiveControl) Then Return True

        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Anything other than a Date, including Nothing, yields Nothing, which the readers treat as no
    ''' lower bound; PeriodTo works the same way for the upper bound.
    ''' </summary>
    Private Function PeriodFrom() As Date?
        If TypeOf DateFrom.EditValue Is Date Then Return CDate(DateFrom.EditValue)
        Return Nothing
    End Function

    Private Function PeriodTo() As Date?
        If TypeOf DateTo.EditValue Is Date Then Return CDate(DateTo.EditValue)
        Return Nothing
    End Function

    Private Sub SearchClick(sender As Object, e As EventArgs) Handles BtnSearch.Click
        Try
            Cursor = Cursors.WaitCursor
            ' The range is rejected only when both ends are set and the end is earlier. Equal
            ' dates or a single open end pass; for example, From on the 10th and To on the 1st
            ' throws here.
            If PeriodFrom().HasValue AndAlso PeriodTo().HasValue AndAlso PeriodTo().Value < PeriodFrom().Value Then
                Throw New ArgumentException("تاريخ النهاية قبل تاريخ البداية.")
            End If
            Dim source = VelratoDocumentClassificationRuntime.DisplaySource(Cs())
            ' Each ID comes from its hidden editor via ToId. The branch filter is built against
            ' the column name "n.BranchID".
            Dim data = VelratoProjectStatementService.ReadMovement(source, SilaDimensionTags.ToId(ProjectID.Text), PeriodFrom(), PeriodTo(), SilaDimensionTags.ToId(TreeID.Text), SilaDimensionTags.ToId(TreeCostID.Text), 20000, VelratoBranchScope.ReportFilter("n.BranchID", BranchID.Text), SilaDimensionTags.ToId(ProjectItemID.Text))
            Grid.DataSource = data
            Dim debit As Decimal = 0
            Dim credit As Decimal = 0
            ' The totals are summed from the returned table rather than read back from the grid.
            ' For example, two rows with debit 100/0 and credit 0/100 show 2 lines, 100 debit and
            ' 100 credit.
            For Each row As DataRow In data.Rows
                debit += Convert.ToDecimal(row("Debit"), Globalization.CultureInfo.InvariantCulture)
                credit += Convert.ToDecimal(row("Credit"), Globalization.CultureInfo.InvariantCulture)
            Next
            StatusLabel.Text = "عدد السطور: " & data.Rows.Count.ToString(Globalization.CultureInfo.InvariantCulture) & " — مدين " & VelratoProjectStatementService.Amount(debit) & " ، دائن " & VelratoProjectStatementService.Amount(credit) & "."
            ' The history entry is written only when the read and totals succeed.
            SetUserHistory(0, 0, "عرض تقرير", "عرض [ " & Me.Text & " ]  عند الساعة: " & Now & " ")
        Catch ex As Exception
            ' The short message stays in the status label after the detailed dialog closes; the
            ' Finally block always restores the cursor.
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmProjectHaraka.SearchClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Requires a project, since ToId giving 0 means none is chosen. Only the project and the
    ''' period reach the statement; the account, cost centre, branch and item filters do not.
    ''' </summary>
    Private Sub StatementClick(sender As Object, e As EventArgs) Handles BtnStatement.Click
        Dim projectIdValue = SilaDimensionTags.ToId(ProjectID.Text)
        If projectIdValue = 0 Then
            StatusLabel.Text = "اختر مشروعًا أولًا لعرض كشفه."
            ProjectName.Select()
            Return
        End If
        Try
            Cursor = Cursors.WaitCursor
            SilaProjectStatementPrinter.ShowPreview(Me, Cs(), projectIdValue, PeriodFrom(), PeriodTo())
            SetUserHistory(0, 0, "طباعة كشف مشروع", "كشف المشروع [ " & ProjectName.Text.Trim() & " ] عند الساعة: " & Now & " ")
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmProjectHaraka.StatementClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Prints the grid as it currently stands, including any grid-level filter. Failures only
    ''' update the status label and never open the error dialog.
    ''' </summary>
    Private Sub PrintClick(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Try
            Using ps As New DevExpress.XtraPrinting.PrintingSystem()
            Using pcl As New DevExpress.XtraPrinting.PrintableComponentLink(ps)
            ps.Links.Add(pcl)
            pcl.Component = Grid

            ' Right-to-left preparation is set on the link before the frame is applied and the
            ' document is built.
            SilaGridPrint.PrepareRightToLeft(pcl)
            pcl.RightToLeftLayout = True

            VelratoReportFrame.Apply(pcl, BuildPrintFrame())

            ps.ExportOptions.PrintPreview.DefaultFileName = "حركة المشاريع"
            ' The document is built before the viewer receives it. The Using blocks dispose the
            ' viewer, link and printing system once the modal preview closes.
            pcl.CreateDocument()
            Using oFrmReport As New FrmReport()
                oFrmReport.docViewer.DocumentSource = pcl
                oFrmReport.docViewer.Refresh()
                oFrmReport.DocumentTitel = "حركة المشاريع"
                oFrmReport.ShowDialog(Me)
            End Using
            End Using
            End Using
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmProjectHaraka.PrintClick", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Calls EnsureReportShell because the filter captions come from _shell.
    ''' </summary>
    Private Function BuildPrintFrame() As VelratoReportFrameInfo
        EnsureReportShell()
        Dim frame As New VelratoReportFrameInfo() With {.Title = "حركة المشاريع", .BranchId = BranchID.Text, .PrintedBy = Convert.ToString(TelvaBexModule.UserCaption), .PrintedAt = Now}
        frame.AddPeriod(PeriodFrom(), PeriodTo())
        ' The applied filter title is used when present, otherwise the current filters are
        ' captured. The two date captions are excluded because AddPeriod has already added the
        ' period.
        frame.AddFiltersExcept(If(_shell.AppliedFilterTitle, _shell.CaptureFilters()), "من تاريخ", "إلى تاريخ")
        frame.AddFilter("المشروع", ProjectName.Text)
        frame.AddFilter("الفرع", SilaDimensionUi.BranchTitleSuffix(BranchID, BranchName, "").Trim())
        frame.AddGridFilter(Grid)
        Return frame
    End Function

    ''' <summary>
    ''' The delete button clears the project through ClearProject and flags the sender, so the Click
    ''' that follows is swallowed in ProjectClick instead of reopening the picker. Any other button
    ''' opens the project picker.
    ''' </summary>
    Private Sub ProjectButton(sender As Object, e As ButtonPressedEventArgs) Handles ProjectName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            SilaDimensionUi.ClearProject(ProjectID, ProjectName, Nothing)
        Else
            SilaDimensionUi.PickProject(ProjectID, ProjectName)
        End If
    End Sub

    ''' <summary>
    ''' A plain click on the editor body routes through ProjectButton with Nothing as the event
    ''' arguments.
    ''' </summary>
    Private Sub ProjectClick(sender As Object, e As EventArgs) Handles ProjectName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        ProjectButton(sender, Nothing)
    End Sub

    ''' <summary>
    ''' Clearing the item works without a project, but picking one requires a project because
    ''' PickProjectItem receives the project ID editor.
    ''' </summary>
    Private Sub ProjectItemButton(sender As Object, e As ButtonPressedEventArgs) Handles ProjectItemName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ProjectItemID.Text = ""
            ProjectItemName.Text = ""
            Return
        End If

        If SilaDimensionTags.ToId(ProjectID.Text) = 0 Then
            StatusLabel.Text = "اختر المشروع أولًا ثم بنده."
            ProjectName.Select()
            Return
        End If
        SilaDimensionUi.PickProjectItem(ProjectID, ProjectItemID, ProjectItemName)
    End Sub

    Private Sub ProjectItemClick(sender As Object, e As EventArgs) Handles ProjectItemName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        ProjectItemButton(sender, Nothing)
    End Sub

    Private Sub TreeButton(sender As Object, e As ButtonPressedEventArgs) Handles TreeName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeID.Text = ""
            TreeName.Text = ""
            Return
        End If

        ' ChildOnly False together with the General sub-ledger role configures the account search.
        ' A TreeID of 0 returned from the dialog leaves the current account unchanged.
        Using oFrmSearchTree As New FrmSearchTree()
            oFrmSearchTree.ChildOnly = False
            oFrmSearchTree.SubLedgerRole = VelratoSubLedgerPickRole.General
            oFrmSearchTree.ShowDialog(Me)
            If oFrmSearchTree.TreeID = 0 Then Return
            TreeID.Text = oFrmSearchTree.TreeID.ToString(Globalization.CultureInfo.InvariantCulture)
            TreeName.Text = oFrmSearchTree.TreeName
        End Using
    End Sub

    Private Sub TreeClick(sender As Object, e As EventArgs) Handles TreeName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        TreeButton(sender, Nothing)
    End Sub

    Private Sub CostButton(sender As Object, e As ButtonPressedEventArgs) Handles TreeCostName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeCostID.Text = ""
            TreeCostName.Text = ""
            Return
        End If

        ' A ReturnedNo of 0 from the cost-centre dialog leaves the current selection untouched.
        Using oFrmTreeCost As New FrmTreeCost()
            oFrmTreeCost.FormBorderStyle = FormBorderStyle.FixedToolWindow
            oFrmTreeCost.ShowDialog(Me)
            If oFrmTreeCost.ReturnedNo = 0 Then Return
            TreeCostID.Text = oFrmTreeCost.ReturnedNo.ToString(Globalization.CultureInfo.InvariantCulture)
            TreeCostName.Text = oFrmTreeCost.ReturnedName
        End Using
    End Sub

    Private Sub CostClick(sender As Object, e As EventArgs) Handles TreeCostName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        CostButton(sender, Nothing)
    End Sub

    ''' <summary>
    ''' F5 searches, F8 opens the statement, F12 prints and Escape closes. Each shortcut calls the
    ''' same handler as its button, so the same checks apply.
    ''' </summary>
    Private Sub MovementKeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.F5
                SearchClick(sender, EventArgs.Empty)
                e.Handled = True
            Case Keys.F8
                StatementClick(sender, EventArgs.Empty)
                e.Handled = True
            Case Keys.F12
                PrintClick(sender, EventArgs.Empty)
                e.Handled = True
            Case Keys.Escape
                Close()
                e.Handled = True
        End Select
    End Sub
End Class
