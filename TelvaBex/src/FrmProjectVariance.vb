' Compares planned against actual spending for the items of one project over an optional date
' range and branch, shows the rows in a DevExpress grid, and can print them or open a movement
' form for the focused item. Load checks the schema and the permission, wires the project and
' branch pickers, applies any initial project and period from the public properties, and queues a
' search when a project was given. SearchClick fetches rows from SilaProjectItemService, converts
' them with ToTable and writes totals to the status label; VarianceRowStyle then tints rows by
' status. A lazily created SilaReportShellBinder in _shell drives the filter drawer and command
' keys and supplies filter captions for the print header.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows.Forms

Partial Public Class FrmProjectVariance
    ''' <summary>
    ''' Created on first need by EnsureReportShell, which Load, ProcessCmdKey and BuildPrintFrame
    ''' all call, so it exists whichever of them runs first.
    ''' </summary>
    Private _shell As SilaReportShellBinder
    ''' <summary>
    ''' Never used directly for queries: Cs() resolves it each time, and it is handed unchanged to
    ''' the movement form.
    ''' </summary>
    Public Property ConnectionString As String = ""

    ''' <summary>
    ''' Read only during Load, so it must be set before the form is shown; a value above zero fills
    ''' the project fields and triggers an automatic search.
    ''' </summary>
    Public Property InitialProjectID As Long
    Public Property InitialProjectName As String = ""
    ''' <summary>
    ''' Only the date part is copied into the editor; left empty, the editor stays empty and that
    ''' side of the period is open.
    ''' </summary>
    Public Property InitialPeriodFrom As Date?
    Public Property InitialPeriodTo As Date?

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' UseFont must be switched on, or the bold caption font assigned just before it is ignored.
    ''' </summary>
    Private Shared Sub ConfigureGroup(group As DevExpress.XtraEditors.GroupControl, name As String, caption As String)
        group.Name = name
        group.Text = caption
        group.Padding = New Padding(2)
        group.AppearanceCaption.Font = New Font("Segoe UI", 9.5F, FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    ''' <summary>
    ''' AutoSizeMode None lets docking decide the size, and UseTextOptions is required for the
    ''' vertical and far alignments to take effect.
    ''' </summary>
    Private Shared Sub ConfigureLabel(label As DevExpress.XtraEditors.LabelControl, name As String, text As String)
        label.Name = name
        label.Text = text
        label.Dock = DockStyle.Fill
        label.Margin = New Padding(3)
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.Options.UseTextOptions = True
    End Sub

    ''' <summary>
    ''' Only TextEdit-derived editors reach the inner branch; turning off AutoHeight lets them
    ''' stretch to the full height of their docked cell instead of keeping their natural height.
    ''' </summary>
    Private Shared Sub ConfigureEditor(editor As DevExpress.XtraEditors.BaseEdit, name As String)
        editor.Name = name
        editor.Dock = DockStyle.Fill
        editor.Margin = New Padding(3, 4, 3, 4)
        Dim textEditor = TryCast(editor, DevExpress.XtraEditors.TextEdit)
        If textEditor IsNot Nothing Then
            textEditor.Properties.AutoHeight = False
            textEditor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            textEditor.Properties.Appearance.Options.UseTextOptions = True
        End If
    End Sub

    ''' <summary>
    ''' Applies the common editor layout first, then replaces every existing button with two
    ''' predefined ones and blocks typing, so the value can change only through the buttons.
    ''' </summary>
    Private Shared Sub ConfigurePicker(editor As DevExpress.XtraEditors.ComboBoxEdit, name As String, hint As String)
        ConfigureEditor(editor, name)
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(CType(-5, DevExpress.XtraEditors.Controls.ButtonPredefines)), New DevExpress.XtraEditors.Controls.EditorButton(CType(2, DevExpress.XtraEditors.Controls.ButtonPredefines))})
        editor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        editor.ToolTip = hint
    End Sub

    ''' <summary>
    ''' Keeps an id out of sight and out of the tab order; ReadOnly stops user edits but not values
    ''' assigned from code.
    ''' </summary>
    Private Shared Sub ConfigureHiddenId(editor As DevExpress.XtraEditors.TextEdit, name As String)
        editor.Name = name
        editor.Visible = False
        editor.TabStop = False
        editor.Properties.ReadOnly = True
    End Sub

    ''' <summary>
    ''' Starts empty and accepts null, showing the prompt while empty; the mask, display format and
    ''' edit format share one pattern so typed and shown text always match.
    ''' </summary>
    Private Shared Sub ConfigureDate(editor As DevExpress.XtraEditors.DateEdit, name As String, prompt As String)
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
    ''' The SVG is looked up under the button name plus ".ImageOptions.SvgImage", so the name passed
    ''' in must match the resource key.
    ''' </summary>
    Private Shared Sub ConfigureIconCommand(button As DevExpress.XtraEditors.SimpleButton, name As String, hint As String, resources As System.ComponentModel.ComponentResourceManager)
        button.Name = name
        button.AccessibleName = hint
        button.ToolTip = hint
        button.Dock = DockStyle.Right
        button.Size = New Size(51, 41)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.ImageOptions.Location = CType(2, DevExpress.XtraEditors.ImageLocation)
        button.ImageOptions.SvgImage = CType(resources.GetObject(name & ".ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        button.TabStop = False
    End Sub

    Private Function Cs() As String
        Return VelratoFinancialStatementsSchemaService.ResolveConnectionString(ConnectionString)
    End Function

    ''' <summary>
    ''' The shell is built before the checks so it exists even when a check fails; each failed check
    ''' throws into the Catch, which reports the error and then closes the form.
    ''' </summary>
    Private Sub VarianceLoad(sender As Object, e As EventArgs) Handles Me.Load
        EnsureReportShell()

        Try
            ' The schema check runs before the permission check, so a database lacking the update
            ' reports that first.
            If Not SilaProjectItemService.SchemaReady(Cs()) Then Throw New InvalidOperationException("يلزم تطبيق تحديث قاعدة الشركة لإتاحة بنود المشاريع؛ أعد تسجيل الدخول.")
            If Not SilaPermissionEvaluator.CanExecuteLegacyField("BarProjectVariance", False) Then Throw New UnauthorizedAccessException("عذرًا... ليس لديك صلاحية «انحرافات المشاريع».")
            SilaDimensionUi.WireProjectFilter(ProjectID, ProjectName, Nothing)
            SilaDimensionUi.ApplyBranchLayoutFilter(BranchID, BranchName, ReportLayoutBranchName)
            SilaDimensionUi.ResetReportBranch(BranchID, BranchName)
            If InitialPeriodFrom.HasValue Then DateFrom.EditValue = InitialPeriodFrom.Value.Date
            If InitialPeriodTo.HasValue Then DateTo.EditValue = InitialPeriodTo.Value.Date
            If InitialProjectID > 0 Then
                ProjectID.Text = InitialProjectID.ToString(CultureInfo.InvariantCulture)
                ProjectName.Text = InitialProjectName
                ' Queued on the message loop rather than called, so the search runs after Load
                ' returns, with the project and dates set above already in the editors.
                BeginInvoke(New MethodInvoker(
                    Sub()
                        SearchClick(Me, EventArgs.Empty)
                    End Sub))
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmProjectVariance.VarianceLoad", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            ' Closing is queued so it happens after the Load handler finishes instead of inside
            ' it.
            Me.BeginInvoke(New System.Windows.Forms.MethodInvoker(AddressOf Me.Close))
        End Try
    End Sub


    ''' <summary>
    ''' Safe to call repeatedly; only the first call builds the binder and attaches it to the grid.
    ''' </summary>
    Private Sub EnsureReportShell()
        If _shell Is Nothing Then
            _shell = New SilaReportShellBinder(Me, ReportFilterRoot, ReportDrawerRoot, ReportAdvancedSummary, ReportFilterDrawer, BtnReportFilters, BtnPinReportFilters, ReportDrawerLayout, ReportFilterLayout, BtnSearch, CommandPanel, Nothing, Nothing, Nothing, Nothing)
            _shell.CommitOnBind(Me.Grid)
        End If
    End Sub

    ''' <summary>
    ''' The shell gets the first chance at every command key; when it reports the key handled, True
    ''' stops the default processing.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        EnsureReportShell()
        If _shell.HandleCommandKey(keyData, ActiveControl) Then Return True
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Yields Nothing unless the editor holds a Date, so an empty editor means no lower bound;
    ''' PeriodTo does the same for the upper bound.
    ''' </summary>
    Private Function PeriodFrom() As Date?
        Return If(TypeOf DateFrom.EditValue Is Date, CType(DateFrom.EditValue, Date), CType(Nothing, Date?))
    End Function

    Private Function PeriodTo() As Date?
        Return If(TypeOf DateTo.EditValue Is Date, CType(DateTo.EditValue, Date), CType(Nothing, Date?))
    End Function

    Private Sub SearchClick(sender As Object, e As EventArgs) Handles BtnSearch.Click
        Try
            Cursor = Cursors.WaitCursor
            ' Zero means no project was picked; the method shows a hint, focuses the project name
            ' and returns, and the Finally still restores the cursor.
            Dim project = SilaDimensionTags.ToId(ProjectID.Text)
            If project = 0 Then
                StatusLabel.Text = "اختر مشروعًا أولًا."
                ProjectName.Select()
                Exit Sub
            End If
            ' Checked only when both ends are set and equal dates pass; an end before the start
            ' throws, and the Catch below shows the message.
            If PeriodFrom() IsNot Nothing AndAlso PeriodTo() IsNot Nothing AndAlso PeriodTo().Value < PeriodFrom().Value Then Throw New ArgumentException("تاريخ النهاية قبل تاريخ البداية.")
            Dim incDrafts = IncludeDrafts.Checked

            ' The same PeriodFrom and PeriodTo values are reused by DraftsLine, so the drafts note
            ' always describes the searched period.
            Dim rows = SilaProjectItemService.BuildVariance(Cs(), project, PeriodFrom(), PeriodTo(), SilaDimensionTags.ToId(BranchID.Text), incDrafts, True)
            Grid.DataSource = ToTable(rows)

            ' The totals come from the returned rows, not the grid, so a grid filter does not
            ' change the status line.
            Dim planned As Decimal = 0, actual As Decimal = 0, overCount = 0
            For Each r In rows
                planned += r.Planned
                actual += r.Actual
                If r.Status = SilaProjectItemStatus.Over Then overCount += 1
            Next

            ' The unposted-lines note is looked up only when drafts are excluded, and is appended
            ' to both the empty and the non-empty message.
            Dim draftsNote = If(incDrafts, "", DraftsLine(project))
            If rows.Count = 0 Then
                StatusLabel.Text = "لا بنود لهذا المشروع ولا صرف عليه في الفترة. أضف البنود من بطاقة المشروع ← «بنود المشروع»." & draftsNote
            Else
                ' Percent of plan spent, rounded to one decimal away from zero; planned 2000 and
                ' actual 1500 give 75.0, and a plan of zero leaves the percent out instead of
                ' dividing by zero.
                Dim pct = If(planned > 0, " (" & VelratoProjectStatementService.Percent(Math.Round(actual / planned * 100D, 1, MidpointRounding.AwayFromZero)).Trim() & ")", "")
                StatusLabel.Text = "البنود: " & rows.Count.ToString(CultureInfo.InvariantCulture) &
                                    " — المخطط " & VelratoProjectStatementService.Amount(planned) & "، الفعلي " & VelratoProjectStatementService.Amount(actual) & pct &
                                    If(overCount > 0, " — بنود تجاوزت المخطط: " & overCount.ToString(CultureInfo.InvariantCulture), "") & "." & draftsNote
            End If
            ' Logged only when the search completes; the no-project exit and any thrown error skip
            ' it.
            TelvaBexModule.SetUserHistory(0, 0, "عرض تقرير", "عرض [ " & Me.Text & " ] للمشروع [ " & ProjectName.Text.Trim() & " ] عند الساعة: " & Now & " ")
        Catch ex As Exception
            ' The status label gets the short customer message while the dialog carries the full
            ' exception.
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmProjectVariance.SearchClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string when the count is zero or less, so concatenating it changes nothing.
    ''' </summary>
    Private Function DraftsLine(project As Long) As String
        Dim n = SilaProjectItemService.DraftLineCount(Cs(), project, PeriodFrom(), PeriodTo())
        If n <= 0 Then Return ""
        Return " لديك " & n.ToString(CultureInfo.InvariantCulture) &
               " سطر قيد غير مرحّل على هذا المشروع؛ رحّلها أو فعّل «شمول القيود غير المرحّلة» في الفلاتر."
    End Function

    ''' <summary>
    ''' Column names must match those read back by VarianceRowStyle and ItemMovementClick ("Status",
    ''' "ProjectItemID", "ItemName").
    ''' </summary>
    Private Shared Function ToTable(rows As IEnumerable(Of VelratoProjectItemVariance)) As DataTable
        Dim table As New DataTable("ProjectVariance")
        table.Columns.Add("ProjectItemID", GetType(Long))
        table.Columns.Add("ItemNo", GetType(String))
        table.Columns.Add("ItemName", GetType(String))
        table.Columns.Add("Planned", GetType(Decimal))
        table.Columns.Add("Actual", GetType(Decimal))
        table.Columns.Add("Remaining", GetType(Decimal))
        table.Columns.Add("Percent", GetType(Decimal))
        table.Columns.Add("Variance", GetType(Decimal))
        table.Columns.Add("Status", GetType(Integer))
        table.Columns.Add("StatusName", GetType(String))
        For Each r In rows
            ' A missing percent becomes DBNull so the grid shows a blank cell, and rows with item
            ' id 0 show a dash instead of a status name.
            table.Rows.Add(r.ProjectItemID, r.ItemNo, r.ItemName, r.Planned, r.Actual, r.Remaining, If(r.Percent Is Nothing, CObj(DBNull.Value), r.Percent.Value), r.Variance, CInt(r.Status), If(r.ProjectItemID = 0, "—", r.StatusName))
        Next
        Return table
    End Function

    ''' <summary>
    ''' Negative row handles (group and special rows) are skipped; only Half, ThreeQuarters and Over
    ''' are tinted, with warning at 0.12 and 0.28 and danger at 0.3, and every other status keeps
    ''' the default look.
    ''' </summary>
    Private Sub VarianceRowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles View.RowCellStyle
        If e.RowHandle < 0 Then Exit Sub
        Dim val = View.GetRowCellValue(e.RowHandle, "Status")
        If val Is Nothing OrElse IsDBNull(val) Then Exit Sub

        Dim tone As Color, intensity As Single
        Select Case CType(Convert.ToInt32(val, CultureInfo.InvariantCulture), SilaProjectItemStatus)
            Case SilaProjectItemStatus.Half
                tone = VelratoWorkspaceThemeHelper.WarningColor : intensity = 0.12F
            Case SilaProjectItemStatus.ThreeQuarters
                tone = VelratoWorkspaceThemeHelper.WarningColor : intensity = 0.28F
            Case SilaProjectItemStatus.Over
                tone = VelratoWorkspaceThemeHelper.DangerColor : intensity = 0.3F
            Case Else
                Exit Sub
        End Select
        ' The window color is blended toward the tone by the intensity, and the text color is then
        ' derived from that tint.
        Dim tint = VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, tone, intensity)
        e.Appearance.BackColor = tint
        e.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(tint)
    End Sub

    ''' <summary>
    ''' Needs a project; with no focused row the item id stays 0 and the name empty, so the movement
    ''' form opens for the whole project.
    ''' </summary>
    Private Sub ItemMovementClick(sender As Object, e As EventArgs) Handles BtnItemMovement.Click
        Dim project = SilaDimensionTags.ToId(ProjectID.Text)
        If project = 0 Then StatusLabel.Text = "اختر مشروعًا أولًا." : Exit Sub

        Dim rowIndex = View.FocusedRowHandle
        Dim itemId As Long = 0
        Dim itemName As String = ""
        If rowIndex >= 0 Then
            itemId = SilaDimensionTags.ToId(View.GetRowCellValue(rowIndex, "ProjectItemID"))
            itemName = Convert.ToString(View.GetRowCellValue(rowIndex, "ItemName"), CultureInfo.InvariantCulture)
        End If

        Dim frm = New FrmProjectHaraka With {
            .ConnectionString = ConnectionString,
            .InitialProjectID = project,
            .InitialProjectName = ProjectName.Text,
            .InitialProjectItemID = itemId
        }
        ' The item name is passed only with a real item id, so a row without an item never sends a
        ' stale name.
        frm.InitialProjectItemName = If(itemId > 0, itemName, "")
        frm.InitialPeriodFrom = PeriodFrom()
        frm.InitialPeriodTo = PeriodTo()
        VelratoFormPlacement.CenterOnOwner(frm, Me, False)
        ' Shown owned but non-modal, so this report stays usable while the movement form is open.
        frm.Show(Me)
    End Sub

    ''' <summary>
    ''' Requires a prior search; the printing system and link stay alive until the preview dialog
    ''' closes, and the print is logged only after it closes.
    ''' </summary>
    Private Sub PrintClick(sender As Object, e As EventArgs) Handles BtnPrint.Click
        If Grid.DataSource Is Nothing Then StatusLabel.Text = "اعرض الانحرافات أولًا بـ «بحث»." : Exit Sub
        Try
            Using printingSystem1 As New DevExpress.XtraPrinting.PrintingSystem()
            Using printableComponentLink1 As New DevExpress.XtraPrinting.PrintableComponentLink(printingSystem1)
            printingSystem1.Links.Add(printableComponentLink1)
            printableComponentLink1.Component = Grid
            printableComponentLink1.RightToLeftLayout = True
            printingSystem1.ExportOptions.PrintPreview.DefaultFileName = "انحرافات المشاريع"
            SilaGridPrint.PrepareRightToLeft(printableComponentLink1)
            VelratoReportFrame.Apply(printableComponentLink1, BuildPrintFrame())
            ' The document is built after the right-to-left setup and the frame are applied, so
            ' the header and layout are part of the output.
            printableComponentLink1.CreateDocument()
            Using printReport As New FrmReport
                printReport.docViewer.DocumentSource = printableComponentLink1
                printReport.docViewer.Refresh()
                printReport.DocumentTitel = "انحرافات المشاريع"
                printReport.ShowDialog(Me)
            End Using
            TelvaBexModule.SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ] للمشروع [ " & ProjectName.Text.Trim() & " ] عند الساعة: " & Now & " ")
            End Using
            End Using
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmProjectVariance.PrintClick", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Ensures the shell exists because its filter captions feed the header; AppliedFilterTitle is
    ''' preferred and CaptureFilters is used only when it is Nothing.
    ''' </summary>
    Private Function BuildPrintFrame() As VelratoReportFrameInfo
        EnsureReportShell()

        Dim frame As New VelratoReportFrameInfo With {
            .Title = "انحرافات بنود المشروع",
            .BranchId = BranchID.Text,
            .PrintedBy = Convert.ToString(TelvaBexModule.UserCaption),
            .PrintedAt = Now
        }
        frame.AddPeriod(PeriodFrom(), PeriodTo())
        ' The two date captions are excluded because AddPeriod above already prints the period.
        frame.AddFiltersExcept(If(_shell.AppliedFilterTitle, _shell.CaptureFilters()), New String() {"من تاريخ", "إلى تاريخ"})
        frame.AddFilter("المشروع", ProjectName.Text)
        frame.AddFilter("الفرع", SilaDimensionUi.BranchTitleSuffix(BranchID, BranchName, "").Trim())
        frame.AddGridFilter(Grid)
        Return frame
    End Function

    ''' <summary>
    ''' The delete button clears both the id and the name and marks the click so ProjectClick can
    ''' ignore it; any other button opens the picker.
    ''' </summary>
    Private Sub ProjectButton(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ProjectName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            SilaDimensionUi.ClearProject(ProjectID, ProjectName, Nothing)
            Exit Sub
        End If

        SilaDimensionUi.PickProject(ProjectID, ProjectName, New Control() {})
    End Sub

    Private Sub ProjectClick(sender As Object, e As EventArgs) Handles ProjectName.Click
        ' Swallows the click that follows a delete-button press, so clearing the project does not
        ' immediately reopen the picker.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Exit Sub
        End If

        ProjectButton(sender, Nothing)
    End Sub

    ''' <summary>
    ''' F5 searches, F8 opens item movement, F12 prints and Escape closes, each reusing the button
    ''' handlers so the same checks apply.
    ''' </summary>
    Private Sub VarianceKeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.F5
                SearchClick(sender, EventArgs.Empty)
                e.Handled = True
            Case Keys.F8
                ItemMovementClick(sender, EventArgs.Empty)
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
