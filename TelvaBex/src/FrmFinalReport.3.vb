' Supports the final-statement tabs of the report form: keyboard routing, number display on the
' five statement grids, balance preparation, printing the selected tab, and drill-down from grid
' rows. The selected page of XtraTabControl1 decides which grid is printed, which title goes into
' the printed header and what the preview's default file name is. The filter controls (FromDate,
' ToDate, TreeCostID, ProjectID, BranchID) feed both the header text and the top-margin choice.
' Number display attachments live in _finalNumberGrids. Each rebuild disposes the old ones before
' attaching new ones, so the hooks never pile up on a view.
Imports System.Data.SqlClient
Imports DevExpress.Utils
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting

Partial Public Class FrmFinalReport
    Inherits DevExpress.XtraEditors.XtraForm
    ''' <summary>
    ''' EnsureReportShell runs first so that _shell exists before any key reaches it. When the shell
    ''' reports it handled the key for the active control, True is returned and the key is consumed.
    ''' Otherwise the form's normal key processing continues.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        EnsureReportShell()
        If _shell.HandleCommandKey(keyData, ActiveControl) Then Return True
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
    ''' <summary>
    ''' Disposing and clearing the previous attachments first makes repeated calls idempotent rather
    ''' than layering a second set of display hooks on each view. A Nothing snapshot therefore
    ''' leaves all five grids with no number hooks at all.
    ''' </summary>
    Private Sub ConfigureFinalReportNumbers(ByVal snapshot As VelratoNumberFormat.Snapshot)
        For Each attachment As IDisposable In _finalNumberGrids
            attachment.Dispose()
        Next
        _finalNumberGrids.Clear()
        If snapshot Is Nothing Then Return

        ' The two arrays are paired by index: GridView1 gets "Motajara", GridView5 gets "Aldakhl".
        ' The loop bound comes from views, so adding a grid without a matching prefix at the same
        ' position would fail with an index error.
        Dim views() As GridView = {GridView1, GridView2, GridView3, GridView4, GridView5}
        Dim prefixes() As String = {"Motajara", "Arbah", "Mezania", "Tashgeel", "Aldakhl"}
        For i As Integer = 0 To views.Length - 1
            AttachFinalReportNumberView(views(i), prefixes(i), snapshot)
        Next
    End Sub

    ''' <summary>
    ''' For a prefix such as "Arbah", hides the alias columns "__Number_ArbahMa" and
    ''' "__Number_ArbahDa". It then registers the fields "ArbahMa" and "ArbahDa" as amounts. The
    ''' returned attachment is stored in _finalNumberGrids so the next ConfigureFinalReportNumbers
    ''' call can dispose it.
    ''' </summary>
    Private Sub AttachFinalReportNumberView(ByVal view As GridView,
                                            ByVal prefix As String,
                                            ByVal snapshot As VelratoNumberFormat.Snapshot)
        VelratoNumberOutputOnly.HideAliases(view,
                                         "__Number_" & prefix & "Ma",
                                         "__Number_" & prefix & "Da")
        ' The connection string is passed as a lambda, so it is read when the hook calls it rather
        ' than at attach time. The field map uses ordinal comparison, so keys must match the
        ' column field names exactly, including case. The last lambda reads the raw value by
        ' list-source row index, not by the visible row handle, so sorting or grouping in the view
        ' does not shift which value is read.
        _finalNumberGrids.Add(VelratoNumberDisplayHooks.AttachGridCaptured(
            Me,
            view,
            snapshot.CapturedConnection,
            Function() OBJ.SQLconn.ConnectionString,
            New Dictionary(Of String, VelratoNumberKind)(StringComparer.Ordinal) From {
                {prefix & "Ma", VelratoNumberKind.Amount},
                {prefix & "Da", VelratoNumberKind.Amount}
            },
            snapshot,
            Nothing,
            Function(args As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) view.GetListSourceRowCellValue(args.ListSourceRowIndex, args.Column)))
    End Sub

    ''' <summary>
    ''' Leaf accounts are the TreeID values that never appear as any row's TreeParentID. When none
    ''' are found, a message is shown but the method still goes on to reset balances and run an
    ''' empty recalculation.
    ''' </summary>
    Private Sub PrepareFinalAccountBalances(ByVal database As SilaDataAccess, ByVal refreshInventory As Boolean)
        Dim leaves As DataTable = database.GetDataTable("SELECT TreeID FROM TblTree WHERE TreeID NOT IN (SELECT TreeParentID FROM TblTree)")
        If leaves Is Nothing OrElse leaves.Rows.Count = 0 Then
            ShowMessage("خـطـأ فـي تـعـديـل رصـيد الـحسـاب", "خـطـأ")
        End If

        ' Every account's TreeMelsavel is zeroed before recalculation, so only the chunked refresh
        ' below puts balances back. The error from this reset is reported only after the
        ' DocumentWait batch has run, so that batch executes whether or not the reset failed.
        Dim err As String = database.SqlCommand("UPDATE TblTree SET TreeMelsavel=0", False)
        database.SqlCommandBatch(New String() {
            "UPDATE TblFatora SET DocumentWait=1 WHERE DocumentWait IS NULL",
            "UPDATE TblEsal SET DocumentWait=1 WHERE DocumentWait IS NULL",
            "UPDATE TblQaid SET DocumentWait=1 WHERE DocumentWait IS NULL",
            "UPDATE TblQaidNo SET DocumentWait=1 WHERE DocumentWait IS NULL"})
        If err <> "" Then
            ShowMessage("خـطـأ فـي تـعـديـل رصـيد الـحسـاب" & vbCrLf & err, "خـطـأ")
        End If

        ' The leaf IDs pass through ToDec before CLng. The recalculation then runs with this
        ' database's own connection string, not the shared OBJ connection.
        Dim leafIds As New List(Of Long)
        If leaves IsNot Nothing Then
            For Each leaf As DataRow In leaves.Rows
                leafIds.Add(CLng(database.ToDec(leaf("TreeID"))))
            Next
        End If
        RefreshAccountsOneFormulaChunked(leafIds, database.SQLconn.ConnectionString)

        ' Inventory is refreshed only on request. IsItemUpdated is set before FrmItem recalculates
        ' item balances and then item costs, both called with 0.
        If refreshInventory Then
            IsItemUpdated = True
            FrmItem.RefreshItemMelsavel(0)
            FrmItem.RefreshItemCost(0)
        End If
    End Sub
    ''' <summary>
    ''' Zeroes MelsavelFirstMa and MelsavelFirstDa on every TblTree row in one statement. A
    ''' non-blank result in ERR is shown through ShowOpaqueFailure with the statement's error
    ''' appended, and the method exits.
    ''' </summary>
    Private Sub ClearFinalAccountOpeningBalances()
        ERR = OBJ.SqlCommand("UPDATE TblTree SET MelsavelFirstMa=0, MelsavelFirstDa=0 ", False)

        If ERR.Trim <> "" Then
            Dim strMsg As String = "يـوجد خـطـأ في مسـح أرصدة أول المدة من البطاقات"
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", strMsg & vbCrLf & ERR, "FrmFinalReport.BtnSearch_Click", Me, MessageBoxIcon.Exclamation)
            Exit Sub
        End If


    End Sub
    ''' <summary>
    ''' Builds the printed header from the cached TblInfo title followed by two line breaks, then a
    ''' title chosen by the selected tab. Cost-center and project lines are added only when their
    ''' IDs are nonzero. A branch suffix comes from SilaDimensionUi. If no known tab is selected,
    ''' only the stored title is drawn.
    ''' </summary>
    Sub Link_CreateMarginalHeaderArea(ByVal sender As Object, ByVal e As DevExpress.XtraPrinting.CreateAreaEventArgs)
        Dim HeaderString As String = Convert.ToString(VelratoReadOnlyDataLoader.GetCachedScalar("TblInfo.Titel", "SELECT Titel FROM TblInfo", 30)) & vbCrLf & vbCrLf

        If XtraTabControl1.SelectedTabPage.Name = PageMotajara.Name Then
            HeaderString &= " حساب المتاجرة عن الفترة "


            ' The period range is added only when both dates are set. With FromDate filled and
            ' ToDate empty, the header shows the period title with no dates.
            If FromDate.EditValue <> Nothing And ToDate.EditValue <> Nothing Then
                HeaderString &= " من تاريخ: " & Format(FromDate.EditValue, "yyyy-MM-dd") & "  إلى تاريخ: " & Format(ToDate.EditValue, "yyyy-MM-dd") & " "
            End If


            If OBJ.ToDec(TreeCostID.Text) <> 0 Then
                HeaderString &= vbCrLf & vbCrLf & " مركز التكلفة: " & TreeCostName.Text.Trim
            End If
            If SilaDimensionTags.ToId(ProjectID.Text) <> 0 Then
                HeaderString &= vbCrLf & " المشروع: " & ProjectName.Text.Trim
            End If
            HeaderString &= SilaDimensionUi.BranchTitleSuffix(BranchID, BranchName, vbCrLf & " الفرع: ")

        ElseIf XtraTabControl1.SelectedTabPage.Name = PageArbah.Name Then
            HeaderString &= " حساب الأرباح والخسائر عن الفترة "


            If FromDate.EditValue <> Nothing And ToDate.EditValue <> Nothing Then
                HeaderString &= " من تاريخ: " & Format(FromDate.EditValue, "yyyy-MM-dd") & "  إلى تاريخ: " & Format(ToDate.EditValue, "yyyy-MM-dd") & " "
            End If


            If OBJ.ToDec(TreeCostID.Text) <> 0 Then
                HeaderString &= vbCrLf & vbCrLf & " مركز التكلفة: " & TreeCostName.Text.Trim
            End If
            If SilaDimensionTags.ToId(ProjectID.Text) <> 0 Then
                HeaderString &= vbCrLf & " المشروع: " & ProjectName.Text.Trim
            End If
            HeaderString &= SilaDimensionUi.BranchTitleSuffix(BranchID, BranchName, vbCrLf & " الفرع: ")

        ElseIf XtraTabControl1.SelectedTabPage.Name = PageMezania.Name Then
            HeaderString &= " الـمـيزانيــة العمومية "

            ' The balance-sheet header shows a single date. It uses ToDate when set and falls back
            ' to today's date, so it never omits the date the way the period tabs can.
            If ToDate.EditValue <> Nothing Then
                HeaderString &= " في تاريخ: " & Format(ToDate.EditValue, "yyyy-MM-dd") & " "
            Else
                HeaderString &= " في تاريخ: " & Format(Now, "yyyy-MM-dd") & " "
            End If

            If OBJ.ToDec(TreeCostID.Text) <> 0 Then
                HeaderString &= vbCrLf & vbCrLf & " مركز التكلفة: " & TreeCostName.Text.Trim
            End If
            If SilaDimensionTags.ToId(ProjectID.Text) <> 0 Then
                HeaderString &= vbCrLf & " المشروع: " & ProjectName.Text.Trim
            End If
            HeaderString &= SilaDimensionUi.BranchTitleSuffix(BranchID, BranchName, vbCrLf & " الفرع: ")

        ElseIf XtraTabControl1.SelectedTabPage.Name = PageTashgeel.Name Then
            HeaderString &= " حساب التشغيل عن الفترة "


            If FromDate.EditValue <> Nothing And ToDate.EditValue <> Nothing Then
                HeaderString &= " من تاريخ: " & Format(FromDate.EditValue, "yyyy-MM-dd") & "  إلى تاريخ: " & Format(ToDate.EditValue, "yyyy-MM-dd") & " "
            End If


            If OBJ.ToDec(TreeCostID.Text) <> 0 Then
                HeaderString &= vbCrLf & vbCrLf & " مركز التكلفة: " & TreeCostName.Text.Trim
            End If
            If SilaDimensionTags.ToId(ProjectID.Text) <> 0 Then
                HeaderString &= vbCrLf & " المشروع: " & ProjectName.Text.Trim
            End If
            HeaderString &= SilaDimensionUi.BranchTitleSuffix(BranchID, BranchName, vbCrLf & " الفرع: ")

        ElseIf XtraTabControl1.SelectedTabPage.Name = PageMolakhesAldakhl.Name Then
            HeaderString &= " حساب ملخص الدخل عن الفترة "


            If FromDate.EditValue <> Nothing And ToDate.EditValue <> Nothing Then
                HeaderString &= " من تاريخ: " & Format(FromDate.EditValue, "yyyy-MM-dd") & "  إلى تاريخ: " & Format(ToDate.EditValue, "yyyy-MM-dd") & " "
            End If


            If OBJ.ToDec(TreeCostID.Text) <> 0 Then
                HeaderString &= vbCrLf & vbCrLf & " مركز التكلفة: " & TreeCostName.Text.Trim
            End If
            If SilaDimensionTags.ToId(ProjectID.Text) <> 0 Then
                HeaderString &= vbCrLf & " المشروع: " & ProjectName.Text.Trim
            End If
            HeaderString &= SilaDimensionUi.BranchTitleSuffix(BranchID, BranchName, vbCrLf & " الفرع: ")
        End If

        ' The drawing rectangle is 150 high, the same as the default top margin in
        ' btn_print_Click. That margin grows to 200 when cost-center or project lines are added.
        ' Text is centered, bold, 16-point Segoe UI.
        Dim Heading As TextBrick = e.Graph.DrawString(HeaderString, Color.Black, New RectangleF(10, 10, 1000, 150), BorderSide.None)
        Heading.Font = New System.Drawing.Font("Segoe UI", 16, FontStyle.Bold)
        Heading.StringFormat = New BrickStringFormat(StringAlignment.Center)
    End Sub


    ''' <summary>
    ''' TryPrintFinalAccountStatement gets the first chance to print. Only when it returns False is
    ''' a grid preview built. The link's component is the grid of the selected tab, and it stays
    ''' unset if no known tab is selected.
    ''' </summary>
    Private Sub btn_print_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        If TryPrintFinalAccountStatement() Then Return

        Dim ps As PrintingSystem = New PrintingSystem()
        Dim link As PrintableComponentLink = New PrintableComponentLink(ps)
        ps.Links.Add(link)

        If XtraTabControl1.SelectedTabPage.Name = PageMotajara.Name Then
            link.Component = GridControl1
        End If

        If XtraTabControl1.SelectedTabPage.Name = PageArbah.Name Then
            link.Component = GridControl2
        End If

        If XtraTabControl1.SelectedTabPage.Name = PageMezania.Name Then
            link.Component = GridControl3
        End If

        If XtraTabControl1.SelectedTabPage.Name = PageTashgeel.Name Then
            link.Component = GridControl4
        End If

        If XtraTabControl1.SelectedTabPage.Name = PageMolakhesAldakhl.Name Then
            link.Component = GridControl5
        End If

        SilaGridPrint.PrepareRightToLeft(link)
        AddHandler link.CreateMarginalHeaderArea, AddressOf Link_CreateMarginalHeaderArea

        link.Landscape = True

        link.Margins.Bottom = 5
        ' The extra 50 units of top margin are reserved only for the cost-center and project
        ' lines. A branch filter alone keeps the 150 margin even though its line is also added to
        ' the header.
        If OBJ.ToDec(TreeCostID.Text) <> 0 OrElse SilaDimensionTags.ToId(ProjectID.Text) <> 0 Then
            link.Margins.Top = 200
        Else
            link.Margins.Top = 150
        End If
        link.Margins.Left = 5
        link.Margins.Right = 5

        link.RightToLeftLayout = True


        Dim StrName As String = ""
        If XtraTabControl1.SelectedTabPage.Name = PageMotajara.Name Then
            StrName &= " حساب المتاجرة "
        ElseIf XtraTabControl1.SelectedTabPage.Name = PageArbah.Name Then
            StrName &= " حساب الأرباح والخسائر "
        ElseIf XtraTabControl1.SelectedTabPage.Name = PageMezania.Name Then
            StrName &= " الـمـيزانيــة العمومية "
        ElseIf XtraTabControl1.SelectedTabPage.Name = PageTashgeel.Name Then
            StrName &= " حساب التشغيل "
        ElseIf XtraTabControl1.SelectedTabPage.Name = PageMolakhesAldakhl.Name Then
            StrName &= " حساب ملخص الدخل "
        End If

        ' The preview's default export file name is the selected tab's title. For an unknown tab
        ' it is an empty string.
        ps.ExportOptions.PrintPreview.DefaultFileName = StrName

        ' The standard page header content is cleared so the only heading printed is the one drawn
        ' by Link_CreateMarginalHeaderArea.
        Dim header As PageHeaderFooter = TryCast(link.PageHeaderFooter, PageHeaderFooter)
        header.Header.Content.Clear()
        ' The document must be created before the preview opens. The link and printing system are
        ' disposed only after the modal preview dialog closes.
        link.CreateDocument()
        link.ShowPreviewDialog()
        link.Dispose()
        ps.Dispose()
    End Sub



    ''' <summary>
    ''' A focused-row TreeID of 0 is ignored. The value 999999999 opens ShowFinalInventoryBalance
    ''' instead of an account window. Any other ID opens FrmTreeHaraka for that account.
    ''' </summary>
    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        If OBJ.ToDec(GridView1.GetFocusedRowCellValue(G_MotajaraTreeID)) = 0 Then Exit Sub

        If OBJ.ToDec(GridView1.GetFocusedRowCellValue(G_MotajaraTreeID)) = 999999999 Then
            ShowFinalInventoryBalance()
            Exit Sub
        End If

        Dim GetTreeID As Object = OBJ.ToDec(GridView1.GetFocusedRowCellValue(G_MotajaraTreeID))
        If GetTreeID = 0 Then Exit Sub
        Dim Frm As New FrmTreeHaraka

        ' The match compares the new, unused instance's Name and Text with each open form, not its
        ' account. If a FrmTreeHaraka with the same caption is already open, that window is
        ' restored and brought to the front by toggling TopMost. It keeps its current account,
        ' because SelectedTreeID is assigned only after this loop.
        For Each OpenTabs As Form In My.Application.OpenForms
            If OpenTabs.Name = Frm.Name And Frm.Text = OpenTabs.Text Then
                OpenTabs.WindowState = FormWindowState.Normal
                OpenTabs.TopMost = True
                OpenTabs.TopMost = False
                Frm.Dispose()
                Exit Sub
            End If
        Next
        Frm.SelectedTreeID = GetTreeID
        Frm.MinimizeBox = False
        Frm.Show(Me)
    End Sub

    ''' <summary>
    ''' Works like the GridView1 drill-down but without the 999999999 check. Any exception is
    ''' reported through ShowFailureWithSeverity, tagged with this handler's name.
    ''' </summary>
    Private Sub GridView2_DoubleClick(sender As Object, e As EventArgs) Handles GridView2.DoubleClick
        If OBJ.ToDec(GridView2.GetFocusedRowCellValue(G_ArbahTreeID)) = 0 Then Exit Sub
        Try


            Dim GetTreeID As Object = OBJ.ToDec(GridView2.GetFocusedRowCellValue(G_ArbahTreeID))
            If GetTreeID = 0 Then Exit Sub

            Dim Frm As New FrmTreeHaraka

            For Each OpenTabs As Form In My.Application.OpenForms
                If OpenTabs.Name = Frm.Name And Frm.Text = OpenTabs.Text Then
                    OpenTabs.WindowState = FormWindowState.Normal
                    OpenTabs.TopMost = True
                    OpenTabs.TopMost = False
                    Frm.Dispose()
                    Exit Sub
                End If
            Next
            Frm.SelectedTreeID = GetTreeID
            Frm.MinimizeBox = False
            Frm.Show(Me)


        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmFinalReport.GridView2_DoubleClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try

    End Sub

    ''' <summary>
    ''' Balance sheet rows open account balances in FrmTreeMelsavel. There is no open-window check, so
    ''' each double-click opens a new window.
    ''' </summary>
    Private Sub GridView3_DoubleClick(sender As Object, e As EventArgs) Handles GridView3.DoubleClick
        If OBJ.ToDec(GridView3.GetFocusedRowCellValue(G_MezaniaTreeID)) = 0 Then Exit Sub

        ' The same 999999999 TreeID that GridView1 checks routes balance-sheet rows to
        ' ShowFinalInventoryBalance instead of an account window.
        If OBJ.ToDec(GridView3.GetFocusedRowCellValue(G_MezaniaTreeID)) = 999999999 Then
            ShowFinalInventoryBalance()
            Exit Sub
        End If

        Dim Frm As New FrmTreeMelsavel
        Frm.SelectedTreeID = OBJ.ToDec(GridView3.GetFocusedRowCellValue(G_MezaniaTreeID))
        Frm.MinimizeBox = False
        Frm.Show(Me)
    End Sub
    ''' <summary>
    ''' Mirrors the GridView2 handler, using colTashgelTreeID. It has the same window-reuse check
    ''' and reports errors tagged with this handler's name.
    ''' </summary>
    Private Sub GridView4_DoubleClick(sender As Object, e As EventArgs) Handles GridView4.DoubleClick
        If OBJ.ToDec(GridView4.GetFocusedRowCellValue(colTashgelTreeID)) = 0 Then Exit Sub
        Try


            Dim GetTreeID As Object = OBJ.ToDec(GridView4.GetFocusedRowCellValue(colTashgelTreeID))
            If GetTreeID = 0 Then Exit Sub

            Dim Frm As New FrmTreeHaraka
            For Each OpenTabs As Form In My.Application.OpenForms
                If OpenTabs.Name = Frm.Name And Frm.Text = OpenTabs.Text Then
                    OpenTabs.WindowState = FormWindowState.Normal
                    OpenTabs.TopMost = True
                    OpenTabs.TopMost = False
                    Frm.Dispose()
                    Exit Sub
                End If
            Next
            Frm.SelectedTreeID = GetTreeID
            Frm.MinimizeBox = False
            Frm.Show(Me)



        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmFinalReport.GridView4_DoubleClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

End Class
