' Handles deleting, creating, printing and loading work orders, picking the tree record, project
' and cost center, and colouring list rows by order state. Loading is done in one place,
' GarmetraAmalID_KeyDown, which the delete handler and the grid double-click both call after they
' set the ID. SkipEvent is raised around loads so that change handlers on the form stay quiet
' while fields are filled. SaveStatus.BeginLoading scopes each bulk fill, and the matching
' ReportNew or ReportLoaded call comes only after that scope closes. Document type 7777 ties
' together the load query, the new-record default and the archive link.
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraPrinting
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraReports.UI
Imports TelvaBex.PrivaFen
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports System.Data.SqlClient
Imports DevExpress.Internal.WinApi
Imports System.Drawing.Printing
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.Utils

Partial Public Class FrmGarmetraAmal
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click

        ' An ID that ToDec reads as 0 means no order is loaded, so there is nothing to delete.
        If OBJ.ToDec(GarmetraAmalID.Text) = 0 Then Exit Sub

        ' The permission check runs only when UserDr is set. With UserDr Nothing, the delete goes
        ' on without it.
        If IsNothing(UserDr) = False AndAlso SilaPermissionEvaluator.CanExecuteResource("workorders.order", "Delete", True) = False Then
            XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' An order that any TblQaid row refers to is refused before the user is even asked to
        ' confirm.
        If OBJ.CheckRecordExsist("SELECT TOP(1) GarmetraAmalID FROM TblQaid  WHERE GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text)) Then
            XtraMessageBox.Show("لا يمـكن حـذف أمر العمل لأن لديـه حـركـة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If XtraMessageBox.Show("هـل تريد تأكيد حذف الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.No Then Exit Sub

        ' The delete SQL is built first. The branch-mode gate may still cancel, and in that case
        ' it puts the text to show into transactionContext.
        Dim DeleteTransaction = VelratoWorkOrderCardService.DeleteSql(User, Now, OBJ.ToDec(GarmetraAmalID.Text))
        Dim transactionContext As String = String.Empty
        If Not SilaBranchMode.BeginWorkOrderDelete(OBJ.ToDec(GarmetraAmalID.Text), transactionContext) Then
            SilaBranchMode.ShowNote(Me, transactionContext)
            Return
        End If

        ' An empty ERR means the command succeeded. Any other text is the failure detail.
        ERR = OBJ.SqlCommand(DeleteTransaction)
        If ERR <> "" Then
            ' On failure the handler exits before writing history or reloading, so the form still
            ' shows the order as it was.
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حذف السجل" & vbCrLf & ERR, "FrmGarmetraAmal.BtnDelete_Click", Me, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' The history entry is written after the SQL succeeds and before the reload, while
        ' GarmetraAmalName still holds the name of the order that was removed.
        SetUserHistory(0, 0, "حذف أمر عمل", "حذف أمر العمل [ " & OBJ.ToDec(GarmetraAmalID.Text) & " - " & GarmetraAmalName.Text.Trim() & " ]  عند الساعة: " & Now & " ")
        ' Reloading the same ID re-queries the database, so the form reflects the record's state
        ' after the delete. When Del is 1, that includes the deleted-document label.
        GarmetraAmalID_KeyDown(Nothing, Nothing)

    End Sub

    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        ' A previously loaded deleted order leaves the deleted-document look applied, so it is
        ' cleared before the fields are reset.
        SilaDeletedDocumentUi.Apply(Me, False)
        DeletedDocumentLable.Visible = False
        ' The loading scope closes before ReportNew, so the new-record state is reported only once
        ' every default below is in place.
        Using SaveStatus.BeginLoading()
            OBJ.ClearControls(Me, "CLEAR")
            SilaDimensionUi.ResetDocumentBranch(BranchID, BranchName)
            SaveUser.Text = DBNull.Value.ToString
            SaveDate.Text = DBNull.Value.ToString
            SaveTime.Text = DBNull.Value.ToString
            ' 7777 matches the DocumentType filter in the load query and the archive call, so a
            ' saved new record can be found again by ID.
            DocumentType.Text = 7777
            DefultCurrName1.Text = SysCurrName
            DefultCurrName2.Text = SysCurrName
            DocumentDate.EditValue = Now
            GarmetraAmalState.SelectedIndex = 0
            XtraTabControl1.SelectedTabPage = XtraTabPageAmalCost
            ' The default allocation basis index comes from the program settings row.
            AsasAltahmel.SelectedIndex = OBJ.ToDec(ProgDr("AsasAltahmel"))
            GarmetraAmalTahmelValue.Text = "0.000"
            ' FillGrid runs before FillTreeFromGroupGrid, so the tree is rebuilt from the freshly
            ' filled grid data.
            FillGrid()
            FillTreeFromGroupGrid()
            GarmetraAmalType.SelectedIndex = 0
            ItemName.Select()
            ' Leaving SkipEvent False lets change handlers react to the user's own edits again.
            SkipEvent = False
        End Using
        SaveStatus.ReportNew()
    End Sub

    ''' <summary>
    ''' Builds the print header. AddGridFilter copies GridView1's current filter, so the printout
    ''' states which rows were included.
    ''' </summary>
    Private Function BuildPrintFrame() As VelratoReportFrameInfo
        Dim frame As New VelratoReportFrameInfo With {
            .Title = "أوامر العمل",
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now
        }
        frame.AddGridFilter(GridView1)
        Return frame
    End Function

    ''' <summary>
    ''' Prints GridControl1 through a throwaway PrintingSystem shown in the shared FrmReport viewer.
    ''' The viewer's DocumentSource is detached before Link and PS are disposed, so the reused
    ''' viewer never points at a disposed document.
    ''' </summary>
    Private Sub BtnGarmetraAmalReport_Click(sender As Object, e As EventArgs) Handles BtnGarmetraAmalReport.Click
        Dim PS As New PrintingSystem()
        Dim Link As New PrintableComponentLink(PS)
        PS.Links.Add(Link)

        Link.Component = Me.GridControl1

        ' Right-to-left preparation and the frame are applied before CreateDocument, so they are
        ' part of the generated pages.
        SilaGridPrint.PrepareRightToLeft(Link)
        Link.RightToLeftLayout = True
        VelratoReportFrame.Apply(Link, BuildPrintFrame())

        PS.ExportOptions.PrintPreview.DefaultFileName = "أوامر العمل"
        FrmReport.docViewer.DocumentSource = Link
        FrmReport.docViewer.Refresh()
        Link.CreateDocument()
        FrmReport.docViewer.Refresh()
        FrmReport.DocumentTitel = Me.Text
        FrmReport.DocumentNo = ""
        FrmReport.HesabNum = ""
        FrmReport.reciver_number = ""

        FrmReport.ShowDialog()
        FrmReport.docViewer.DocumentSource = Nothing
        Link.Dispose()
        PS.Dispose()

        ' History is written only after the preview dialog closes.
        SetUserHistory(0, 0, "طباعة أوامر العمل", "طباعة قائمة أوامر العمل  عند الساعة: " & Now & " ")

    End Sub

    ''' <summary>
    ''' While no order is loaded, the state selector is forced back to the first entry and locked,
    ''' so an unsaved record cannot carry another state.
    ''' </summary>
    Private Sub GarmetraAmalID_TextChanged(sender As Object, e As EventArgs) Handles GarmetraAmalID.TextChanged

        If OBJ.ToDec(GarmetraAmalID.Text) = 0 Then
            GarmetraAmalState.SelectedIndex = 0
            GarmetraAmalState.Enabled = False
        Else
            GarmetraAmalState.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Central loader for the order whose ID is in GarmetraAmalID. StatusReported remembers whether
    ''' the query succeeded, so ReportLoaded is called only for a good load.
    ''' </summary>
    Private Sub GarmetraAmalID_KeyDown(sender As Object, e As KeyEventArgs) Handles GarmetraAmalID.KeyDown
        SkipEvent = True
        Dim StatusReported As Boolean
        Using SaveStatus.BeginLoading()
            ' The subselects add display names for the tree, cost center, project and store.
            ' DocumentType=7777 keeps other document kinds with the same ID out.
            Dim SQL = "SELECT *, (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID) AS TreeName, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID) AS TreeCostName, (SELECT ProjectName FROM TblProject WHERE ProjectID=a.ProjectID) AS ProjectName, (SELECT StoreName FROM TblStore WHERE StoreID=a.StoreID) AS StoreName  FROM TblGarmetraAmal a LEFT JOIN TblItem b ON a.ItemID=b.ItemID LEFT JOIN TblUnity c ON a.UnitID=c.UnitID WHERE GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text) & " AND DocumentType=7777"
            ' Later steps read QaidID_GarmetraAmalCost, TreeID, GarmetraAmalType and Del from the
            ' form, so they depend on this call having filled those controls.
            ERR = OBJ.GetDataRowByQuery(SQL, Me)
            StatusReported = (ERR = "")
            ' After an error the remaining steps still run against whatever the controls now hold.
            ' Only ReportLoaded is withheld.
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmGarmetraAmal.GarmetraAmalID_KeyDown", Me, MessageBoxIcon.Error)
            End If
            ' Once the cost entry in QaidID_GarmetraAmalCost exists and is not deleted, the load value
            ' is locked. Otherwise the order's basis decides, as when the basis is picked.
            If OBJ.CheckRecordExsist("SELECT QaidID FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(QaidID_GarmetraAmalCost.Text) & " AND Del<>1") Then
                GarmetraAmalTahmelValue.ReadOnly = True
            Else
                ' With no live cost entry, the basis handler is called directly so that it decides
                ' whether the load value can be edited.
                AsasAltahmel_SelectedIndexChanged(Nothing, Nothing)
            End If
            ' SkipEvent is cleared here, partway through, so the balance, mobile and tree refresh
            ' below run with events enabled.
            SkipEvent = False
            TreeMelsavel.Text = WorkOrderBranchBalanceText()
            'استرجاع بيانات الجوال والرمز
            Dim TreeMobileQuery As String = "SELECT ContCode + CASE WHEN LEFT(MobileNo, 1) = '0' THEN SUBSTRING(MobileNo, 2, LEN(MobileNo) - 1) ELSE MobileNo END AS MobileNo FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text)
            MobileNo.Text = OBJ.GetValue(TreeMobileQuery, "MobileNo")
            'تحديد امكانية تعديل امر العمل
            If GarmetraAmalType.SelectedIndex = 0 Then
                Dim FatoraQuery As String = "SELECT TOP(1) a.FatoraID FROM TblFatora a JOIN TblSheet s ON a.DocumentType=s.SheetID  WHERE a.GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text) & " AND s.DocumentType=16 AND a.Del<>1 ORDER BY a.FatoraID DESC"
                Dim FatoraID = OBJ.ToDec(OBJ.GetValue(FatoraQuery, "FatoraID"))
                If FatoraID <> 0 Then
                    GroupEntaj.Enabled = False
                Else
                    GroupEntaj.Enabled = True
                End If

            End If

            SetUserHistory(0, 0, "عرض بيانات أمر عمل", "عرض بيانات أمر العمل: [ " & OBJ.ToDec(GarmetraAmalID.Text) & " - " & GarmetraAmalName.Text.Trim() & " ]  عند الساعة: " & Now & " ")
            FillTreeFromGroupGrid()
            ' A Del value of 1 marks a deleted order. The label and the read-only look follow that
            ' value, and both are reset to normal otherwise.
            DeletedDocumentLable.Visible = (OBJ.ToDec(Del.Text) = 1)
            SilaDeletedDocumentUi.Apply(Me, OBJ.ToDec(Del.Text) = 1)
        End Using
        ' Reported outside the loading scope, matching BtnNew_Click's order.
        If StatusReported Then SaveStatus.ReportLoaded()
    End Sub

    ''' <summary>
    ''' The cost tab is usable only once an order ID exists, the same condition TextChanged uses for
    ''' the state selector.
    ''' </summary>
    Private Sub GarmetraAmalID_EditValueChanged(sender As Object, e As EventArgs) Handles GarmetraAmalID.EditValueChanged
        If OBJ.ToDec(GarmetraAmalID.Text) = 0 Then
            XtraTabPageAmalCost.Enabled = False
        Else
            XtraTabPageAmalCost.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Opens the clicked order, but only when the hit is on a row or cell. Header and empty-area
    ''' double-clicks do nothing.
    ''' </summary>
    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick

        Dim ee As DXMouseEventArgs = TryCast(e, DXMouseEventArgs)
        Dim View As GridView = TryCast(sender, GridView)
        Dim Info As GridHitInfo = View.CalcHitInfo(ee.Location)
        If Info.InRow OrElse Info.InRowCell Then
            If OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colGarmetraAmalID)) <> 0 Then
                Dim D As Object
                D = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colGarmetraAmalID))
                SkipEvent = True
                ' The form is cleared before the new ID is set, so no field from the previous
                ' order survives into the load. Setting the ID also fires its TextChanged and
                ' EditValueChanged handlers.
                OBJ.ClearControls(Me, "CLEAR")
                GarmetraAmalID.Text = D
                GarmetraAmalID_KeyDown(Nothing, Nothing)
                SkipEvent = False
            End If
        End If


    End Sub

    ''' <summary>
    ''' Archive documents are keyed by document type 7777 and the order ID, so nothing opens for an
    ''' order with no ID.
    ''' </summary>
    Private Sub BtnArsheef_Click(sender As Object, e As EventArgs) Handles BtnArsheef.Click
        Dim FamilyID = OBJ.ToDec(GarmetraAmalID.Text)
        If FamilyID <> 0 Then
            SilaArchiveLauncher.Open(Me, 7777, FamilyID, "أمر عمل", "", False, "إضـافـة مـسـتند | أمر عمل رقم : " & FamilyID)
        End If
    End Sub

    Private Sub TreeName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles TreeName.ButtonClick
        ' The delete button is marked so that the Click which follows is swallowed in
        ' TreeName_Click. The fields are then cleared through the Delete-key path.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If
        Dim F As New FrmSearchTree
        ' Excludes any tree row that is the parent of another, so only leaf entries can be chosen.
        F.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
        F.ChildOnly = False
        F.SelectedTreeCostID = OBJ.ToDec(TreeCostID.Text)
        ' When the TreeType setting is 1, the search grid opens grouped by tree type.
        If ProgDr("TreeType") = 1 Then
            F.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        End If
        F.RememberStateKey = "FrmGarmetraAmal|Tree"
        F.ShowDialog()
        ' A TreeID of 0 means the dialog closed without a choice, and the current selection stays.
        If F.TreeID <> 0 Then
            TreeID.Text = F.TreeID
            TreeName.Text = F.TreeName
            TreeMelsavel.Text = WorkOrderBranchBalanceText()
            'استرجاع بيانات الجوال والرمز
            Dim TreeMobileQuery As String = "SELECT ContCode + CASE WHEN LEFT(MobileNo, 1) = '0' THEN SUBSTRING(MobileNo, 2, LEN(MobileNo) - 1) ELSE MobileNo END AS MobileNo FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text)
            MobileNo.Text = OBJ.GetValue(TreeMobileQuery, "MobileNo")
        End If
    End Sub

    Private Sub TreeName_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeName.KeyDown
        ' Opens the picker on Up or Down, or on Enter with empty text when the StopAutoSelectUnity
        ' setting is 1.
        If (ProgDr("StopAutoSelectUnity") = 1 AndAlso e.KeyCode = Keys.Enter And TreeName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeName_ButtonClick(Nothing, Nothing)
            Exit Sub
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' In Standard style, Backspace and Delete edit the text normally. Only in the
            ' non-typing styles do they clear the whole selection and its dependent balance and
            ' mobile fields.
            If TreeName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                TreeName.Text = ""
                TreeID.Text = ""
                TreeMelsavel.Text = ""
                MobileNo.Text = ""
            End If
        End If
    End Sub

    Private Sub TreeName_Click(sender As Object, e As EventArgs) Handles TreeName.Click
        ' Returns early when this click is the tail of a delete-button press already handled in
        ' the ButtonClick handler.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        If TreeName.Properties.TextEditStyle <> TextEditStyles.Standard Then
            TreeName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub ProjectName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles ProjectName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ProjectName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If
        ' The cost-center controls go to the picker together with the project, so choosing a
        ' project can also set them.
        If ProjectName.ReadOnly = False AndAlso ProjectName.Enabled Then SilaDimensionUi.PickProjectAndItem(ProjectID, ProjectName, ProjectItemID, New Control() {TreeCostID, TreeCostName})

    End Sub

    Private Sub ProjectName_KeyDown(sender As Object, e As KeyEventArgs) Handles ProjectName.KeyDown
        If e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
            ProjectName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Delete Then
            If ProjectName.ReadOnly = False AndAlso ProjectName.Enabled Then SilaDimensionUi.ClearProject(ProjectID, ProjectName, ProjectItemID)
        End If
    End Sub

    Private Sub ProjectName_Click(sender As Object, e As EventArgs) Handles ProjectName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        ProjectName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub TreeCostName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles TreeCostName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeCostName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If
        If TreeCostName.ReadOnly = False Then
            Dim Name As String = TreeCostName.Text.Trim()
            Dim FN As New FrmTreeCost
            FN.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
            FN.ShowDialog()
            ' A ReturnedNo of 0 means nothing was chosen, and the current cost center stays.
            If FN.ReturnedNo <> 0 Then
                TreeCostID.Text = FN.ReturnedNo
                TreeCostName.Text = FN.ReturnedName
                TreeCostName.Text.Trim()
            End If
        End If
    End Sub

    Private Sub TreeCostName_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeCostName.KeyDown
        If (ProgDr("StopAutoSelectUnity") = 1 AndAlso e.KeyCode = Keys.Enter And TreeCostName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeCostName_ButtonClick(Nothing, Nothing)
            Exit Sub
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If TreeCostName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                TreeCostName.Text = ""
                TreeCostID.Text = ""
            End If
        End If
    End Sub

    Private Sub TreeCostName_Click(sender As Object, e As EventArgs) Handles TreeCostName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        If TreeCostName.Properties.TextEditStyle <> TextEditStyles.Standard Then TreeCostName_ButtonClick(Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' Colours each data row by its state value: 3 gets translucent light coral, 2 gets sea green,
    ''' 1 gets translucent orange. Each coloured branch exits after the theme helper adjusts the
    ''' appearance. Any other value keeps the default colour, with BackColor2 made equal to
    ''' BackColor.
    ''' </summary>
    Private Sub GridView1_RowStyle(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles GridView1.RowStyle
        ' Group rows and other negative handles have no order state, so they are skipped.
        If GridView1.RowCount = 0 Or e.RowHandle < 0 Then Exit Sub

        Dim Row = OBJ.ToDec(GridView1.GetRowCellDisplayText(e.RowHandle, colGarmetraAmalState))
        If Row = 3 Then
            e.Appearance.BackColor = System.Drawing.Color.FromArgb(150, System.Drawing.Color.LightCoral)
            VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
            Exit Sub
        Else
            e.Appearance.BackColor2 = e.Appearance.BackColor
        End If

        If Row = 2 Then
            e.Appearance.BackColor = System.Drawing.Color.MediumSeaGreen
            VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
            Exit Sub
        Else
            e.Appearance.BackColor2 = e.Appearance.BackColor
        End If

        If Row = 1 Then
            e.Appearance.BackColor = System.Drawing.Color.FromArgb(150, System.Drawing.Color.Orange)
            VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
            Exit Sub
        Else
            e.Appearance.BackColor2 = e.Appearance.BackColor
        End If

        If Row = 0 Then
            e.Appearance.BackColor2 = e.Appearance.BackColor
        End If

    End Sub

End Class
