' Provides the filter pickers and the search action of the receipt report form. The cost-center,
' sheet and GarmetraAmal editors each open a modal search dialog. Each picker stores the chosen id
' in a companion field and the display text in the editor, and Backspace or Delete clears both. A
' change to TreeCostID reruns the search at once. BtnSearch_Click builds a WHERE suffix from every
' filter and loads TblEsal rows asynchronously inside a query scope of the report shell. It then
' binds the rows to GridControl1, fits the columns, refreshes the row-count handling and writes a
' history entry.
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraEditors
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraSpreadsheet

Partial Public Class FrmEsalHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The delete button reuses the KeyDown clearing path by sending it a synthetic Delete key.
    ''' Marking the click lets TreeCostName_Click consume the Click event raised by the same press,
    ''' so the picker does not reopen right after a clear. Otherwise FrmTreeCost opens modally.
    ''' </summary>
    Private Sub TreeCostName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles TreeCostName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeCostName_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Delete))
            Exit Sub
        End If
        If TreeCostName.ReadOnly = False Then
            Dim strS As String = TreeCostName.Text.Trim
            Dim frm As New FrmTreeCost
            frm.FormBorderStyle = FormBorderStyle.FixedToolWindow
            frm.ShowDialog()
            ' A ReturnedNo of 0 means nothing was chosen, and the current selection is left
            ' unchanged.
            If frm.ReturnedNo <> 0 Then
                ' Writing TreeCostID fires TreeCostID_TextChanged, so choosing a cost center
                ' reruns the search at once.
                TreeCostID.Text = frm.ReturnedNo
                TreeCostName.Text = frm.ReturnedName
                TreeCostName.Text.Trim()
            End If
            ' The dialog is disposed only after its return values have been copied.
            frm.Dispose()
        End If
    End Sub
    Private Sub TreeCostName_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeCostName.KeyDown
        ' Enter on an empty editor, Up or Down opens the picker instead of moving the caret or the
        ' selection.
        If ((e.KeyCode = Keys.Return) And (TreeCostName.Text.Trim = "")) Or (e.KeyCode = Keys.Up) Or (e.KeyCode = Keys.Down) Then
            TreeCostName_ButtonClick(Nothing, Nothing)
            Exit Sub
        End If
        If (e.KeyCode = Keys.Back) Or (e.KeyCode = Keys.Delete) Then
            ' Clearing happens only when the editor is not in Standard text style. In Standard
            ' style the keys edit the text normally. Emptying TreeCostID also reruns the search
            ' through its TextChanged handler.
            If TreeCostName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                TreeCostName.Text = ""
                TreeCostID.Text = ""
            End If
        End If
    End Sub

    Private Sub TreeCostName_Click(sender As Object, e As EventArgs) Handles TreeCostName.Click
        ' Swallows the Click that follows a delete-button press that was already handled in
        ' ButtonClick.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If TreeCostName.Properties.TextEditStyle <> TextEditStyles.Standard Then TreeCostName_ButtonClick(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Every change reruns the search, including a clear. If no sheet is chosen and the workspace
    ''' filter is off, BtnSearch_Click shows a message and opens the sheet picker instead.
    ''' </summary>
    Private Sub TreeCostID_TextChanged(sender As Object, e As EventArgs) Handles TreeCostID.TextChanged
        BtnSearch_Click(Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' Opens FrmSearch over TblSheet. The delete button is handled the same way as in the
    ''' cost-center picker.
    ''' </summary>
    Private Sub DocumentTypeName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles SheetName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            DocumentTypeName_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Delete))
            Exit Sub
        End If
        If SheetName.ReadOnly = False Then
            Dim StrU As String = ""

            ' A non-zero user only sees sheets linked through TblGroupAndSheet to that user's role
            ' groups. User 0 gets no such restriction.
            If OBJ.ToDec(User, Nothing) <> 0 Then
                StrU = " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo IN (" & VelratoWorkspaceAuthorizationService.RoleGroupNumbersSql(OBJ.ToDec(User, Nothing)) & "))"
            End If

            Dim frm As New FrmSearch()
            ' The fixed set of four document types applies unless the workspace filter is in use.
            ' In that case the workspace's own type list replaces it.
            Dim baseTypes As String = "(DocumentType=8 OR DocumentType=9 OR DocumentType=12 OR DocumentType=21)"
            If UsesWorkspaceSheetFilter() Then
                baseTypes = "DocumentType IN (" & GetWorkspaceDocumentTypeCsv() & ")"
            End If

            ' The columns are aliased to i, no, name and Col5 because FrmSearch reads those names.
            ' The branch-scope condition is appended before the ordering.
            frm.Query = "SELECT SheetID AS i, SheetID AS no, SheetName AS name, TblNoName AS Col5 FROM TblSheet WHERE " & baseTypes & " " & StrU & VelratoBranchScope.ViewBookCondition("BranchID") & " ORDER BY SheetName "
            frm.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"
            frm.Height = 400
            frm.ShowDialog()
            If frm.ReturnedNo <> 0 Then
                SheetID.Text = frm.ReturnedNo
                SheetName.Text = frm.ReturnedName
            End If
        End If
    End Sub
    Private Sub DocumentTypeName_KeyDown(sender As Object, e As KeyEventArgs) Handles SheetName.KeyDown
        ' Mirrors the cost-center key handling. Enter on an empty editor, Up or Down opens the
        ' sheet picker.
        If ((e.KeyCode = Keys.Return) And (SheetName.Text.Trim = "")) Or (e.KeyCode = Keys.Up) Or (e.KeyCode = Keys.Down) Then
            DocumentTypeName_ButtonClick(Nothing, Nothing)
            Exit Sub
        End If
        If (e.KeyCode = Keys.Back) Or (e.KeyCode = Keys.Delete) Then
            If SheetName.ReadOnly = False Then

                ' With the workspace filter, a clear leaves SheetID empty and shows a placeholder
                ' label rather than blank text. An empty SheetID is acceptable here because
                ' BtnSearch_Click only demands a sheet when the workspace filter is off.
                If UsesWorkspaceSheetFilter() Then
                    SheetID.Text = String.Empty
                    SheetName.Text = "كل الدفاتر المسموحة"
                Else
                    If SheetName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                        SheetID.Text = ""
                        SheetName.Text = ""
                    End If
                End If
            End If
        End If
    End Sub
    Private Sub DocumentTypeName_Click(sender As Object, e As EventArgs) Handles SheetName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If SheetName.Properties.TextEditStyle <> TextEditStyles.Standard Then DocumentTypeName_ButtonClick(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Opens FrmSearchGarmetraAmal. The selection fills three fields: the id, the state and the
    ''' combined display text.
    ''' </summary>
    Private Sub GarmetraAmalName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles GarmetraAmalName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            GarmetraAmalName_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Delete))
            Exit Sub
        End If
        If GarmetraAmalName.ReadOnly = False Then
            Dim frm As New FrmSearchGarmetraAmal
            frm.DocumentTypeNumber = 7777
            frm.ShowDialog()
            ' A TempGarmetraAmalID of 0 means the dialog was closed without a choice. Copying the
            ' state fires GarmetraAmalState_TextChanged, which recolors the editor.
            If frm.TempGarmetraAmalID <> 0 Then
                GarmetraAmalID.Text = (frm.TempGarmetraAmalID)
                GarmetraAmalState.Text = (frm.TempGarmetraAmalState)
                ' The displayed text joins the id and the name, for example "15 - name"; GarmetraAmalID
                ' keeps only the id.
                GarmetraAmalName.Text = (frm.TempGarmetraAmalID) & " - " & frm.TempGarmetraAmalName
            End If
        End If
    End Sub
    Private Sub GarmetraAmalName_KeyDown(sender As Object, e As KeyEventArgs) Handles GarmetraAmalName.KeyDown
        ' Unlike the other pickers, Enter does not open this one; only Up and Down do.
        If (e.KeyCode = Keys.Up) Or (e.KeyCode = Keys.Down) Then
            GarmetraAmalName_ButtonClick(Nothing, Nothing)
            Exit Sub
        End If
        If (e.KeyCode = Keys.Back) Or (e.KeyCode = Keys.Delete) Then
            If GarmetraAmalName.ReadOnly = False Then
                If GarmetraAmalName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                    GarmetraAmalID.Text = ""
                    GarmetraAmalState.Text = ""
                    GarmetraAmalName.Text = ""
                End If
            End If
        End If
    End Sub

    Private Sub GarmetraAmalName_Click(sender As Object, e As EventArgs) Handles GarmetraAmalName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If GarmetraAmalName.Properties.TextEditStyle <> TextEditStyles.Standard Then GarmetraAmalName_ButtonClick(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Maps the state to a background for GarmetraAmalName: 1 is orange, 2 is medium sea green and
    ''' 3 is light coral. Any value outside 0 to 3 leaves the current background as it is.
    ''' </summary>
    Private Sub GarmetraAmalState_TextChanged(sender As Object, e As EventArgs) Handles GarmetraAmalState.TextChanged
        Dim BackColor As Color
        If OBJ.ToDec(GarmetraAmalState.Text, Nothing) = 0 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(GarmetraAmalName, BackColor)
        ElseIf OBJ.ToDec(GarmetraAmalState.Text, Nothing) = 1 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(GarmetraAmalName, Color.Orange)
        ElseIf OBJ.ToDec(GarmetraAmalState.Text, Nothing) = 2 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(GarmetraAmalName, Color.MediumSeaGreen)
        ElseIf OBJ.ToDec(GarmetraAmalState.Text, Nothing) = 3 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(GarmetraAmalName, Color.LightCoral)
        End If

        If OBJ.ToDec(GarmetraAmalState.Text, Nothing) = 0 Then
            BackColor = GarmetraAmalName.BackColor
        End If
    End Sub

    ''' <summary>
    ''' Each wheel notch moves the focused row by one instead of scrolling the view. A positive
    ''' delta moves up. Focus is clamped at both ends, so with 5 rows and row 4 focused, wheeling
    ''' down keeps row 4. Marking the event handled suppresses the grid's own scrolling.
    ''' </summary>
    Private Sub GridView1_MouseWheel(sender As Object, e As MouseEventArgs) Handles GridView1.MouseWheel
        If GridView1.RowCount > 0 Then
            GridView1.Focus()
            Dim currentRow As Integer = GridView1.FocusedRowHandle
            If e.Delta > 0 Then
                If currentRow > 0 Then
                    GridView1.FocusedRowHandle = currentRow - 1
                End If
            Else
                If currentRow < GridView1.RowCount - 1 Then
                    GridView1.FocusedRowHandle = currentRow + 1
                End If
            End If
            DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True
        End If
    End Sub


    Private Async Sub BtnSearch_Click(sender As Object, e As EventArgs) Handles BtnSearch.Click
        ' Without the workspace filter a sheet is required. The user is warned, the sheet picker
        ' opens, and nothing is queried.
        If UsesWorkspaceSheetFilter() = False AndAlso OBJ.ToDec(SheetID.Text, Nothing) = 0 Then
            XtraMessageBox.Show("الرجـاء إختيار دفتر أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            DocumentTypeName_ButtonClick(Nothing, Nothing)
            Exit Sub
        End If

        EnsureReportShell()
        ' Scope.Commit is reached only after the rows have been bound. If the load or the bind
        ' throws, the scope is disposed without being committed.
        Using Scope = _shell.BeginQuery()

            ' Every fragment added to strsCostCenter begins with AND, so the fragments can be
            ' appended after the base filter in any combination.
            Dim strsCostCenter As String = ""
            If OBJ.ToDec(TreeCostID.Text, Nothing) <> 0 Then
                strsCostCenter = strsCostCenter & (" AND TreeCostID=" & (OBJ.ToDec(TreeCostID.Text, Nothing)))
            End If

            strsCostCenter &= SilaDimensionTags.ProjectCondition("a.ProjectID", ProjectID.Text)
            strsCostCenter &= VelratoBranchScope.ReportFilter("a.BranchID", BranchID.Text)

            ' Index 0 of EsalSaarchType limits the results to receipts saved by the current user.
            If EsalSaarchType.SelectedIndex = 0 Then
                strsCostCenter = strsCostCenter & (" AND a.SaveUser=" & User)
            End If
            ' An id of 0 means no bound, and each bound is inclusive. For example, From 10 with To
            ' 0 yields only EsalID>=10.
            If OBJ.ToDec(FromEsalID.Text, Nothing) <> 0 Then
                strsCostCenter = strsCostCenter & (" AND a.EsalID>=" & OBJ.ToDec(FromEsalID.Text, Nothing))
            End If
            If OBJ.ToDec(ToEsalID.Text, Nothing) <> 0 Then
                strsCostCenter = strsCostCenter & (" AND a.EsalID<=" & OBJ.ToDec(ToEsalID.Text, Nothing))
            End If
            ' The date range is applied only when both dates are set. Both ends are inclusive at
            ' day precision in yyyy-MM-dd form.
            If FromDate.EditValue <> Nothing And ToDate.EditValue <> Nothing Then
                strsCostCenter = strsCostCenter & (" AND DocumentDate BETWEEN'" & Format(FromDate.EditValue, "yyyy-MM-dd") & "' AND '" & Format(ToDate.EditValue, "yyyy-MM-dd") & "' ")
            End If
            If OBJ.ToDec(GarmetraAmalID.Text, Nothing) <> 0 Then
                strsCostCenter = strsCostCenter & (" AND GarmetraAmalID=" & (OBJ.ToDec(GarmetraAmalID.Text, Nothing)))
            End If
            ' The switch selects either non-deleted rows only or deleted rows only; the two sets
            ' are never shown together.
            If ShowDeleted.IsOn = False Then
                strsCostCenter = strsCostCenter & " AND a.Del<>1"
            ElseIf ShowDeleted.IsOn = True Then
                strsCostCenter = strsCostCenter & " AND a.Del=1"
            End If
            ' In the same way, waiting receipts are shown either exclusively or not at all.
            If ChWaitEsalOnly.IsOn = True Then
                strsCostCenter = strsCostCenter & " AND a.DocumentWait=1 "
            Else
                strsCostCenter = strsCostCenter & " AND a.DocumentWait<>1 "
            End If
            Dim WelvezoWhere As String = ""
            ' The Welvezo lookup and label columns are added only when the SystemEdit_Welvezo
            ' setting is 1. Each fragment ends with a comma because it is spliced into the select
            ' list ahead of DimensionsSql and the star.
            If ProgDr("SystemEdit_Welvezo") = 1 Then
                WelvezoWhere = " (Select WelvezoNaqlListName FROM TblWelvezoNaqlList WHERE WelvezoNaqlListID=a.WelvezoNaqlListID) As WelvezoNaqlListName," &
                " (Select WelvezoNaqlCityName FROM TblWelvezoNaqlCity WHERE WelvezoNaqlCityID=a.WelvezoNaqlCityID) As WelvezoNaqlCityName," &
                " (Select CASE WHEN a.WelvezoHajezType=0 THEN N'" & ChrW(1605) & ChrW(1603) & ChrW(1610) & ChrW(1587) & "' WHEN a.WelvezoHajezType=1 THEN N'" & ChrW(1587) & ChrW(1575) & ChrW(1574) & ChrW(1576) & "' ELSE N'' END) AS WelvezoHajezType," &
                " (Select CASE WHEN a.WelvezoAlsefa=0 THEN N'" & ChrW(1575) & ChrW(1601) & ChrW(1585) & ChrW(1575) & ChrW(1583) & "' WHEN a.WelvezoAlsefa=1 THEN N'" & ChrW(1588) & ChrW(1585) & ChrW(1603) & ChrW(1575) & ChrW(1578) & "' ELSE N'' END) AS WelvezoAlsefa," &
                " (Select CASE WHEN (a.ChDriverCost=1 AND a.WelvezoAlsefa=0 AND a.EsalSarfWelvezoDriver<>0) THEN N'" & ChrW(1605) & ChrW(1589) & ChrW(1585) & ChrW(1608) & ChrW(1601) & "' WHEN (a.ChDriverCost=1 AND a.WelvezoAlsefa=0 AND a.EsalSarfWelvezoDriver=0) THEN N'" & ChrW(1594) & ChrW(1610) & ChrW(1585) & " " & ChrW(1605) & ChrW(1589) & ChrW(1585) & ChrW(1608) & ChrW(1601) & "' ELSE N'' END) AS EsalSarfWelvezoDriverHala, "
            End If

            ' The effective document filter opens the WHERE clause, and strsCostCenter's AND
            ' fragments follow it.
            Dim AmalFilterSql As String = BuildEffectiveDocumentFilter()
            Dim TypesList As List(Of Integer)
            If UsesWorkspaceSheetFilter() = False Then
                ' The fixed list of seven types is used without the workspace filter. Otherwise
                ' the workspace's document types restrict the policy filter.
                TypesList = New List(Of Integer) From {8, 9, 12, 19, 20, 21, 22}
            Else
                TypesList = GetWorkspaceDocumentTypes()
            End If
            strsCostCenter &= SilaInventoryReportQueryPolicy.DocumentReportFilter("a.DocumentType", "a.SaveUser", TypesList, True, Nothing)
            Dim DimensionsSql As String = ""
            ' Name columns for cost center, project and branch are selected only for the
            ' dimensions that are visible. Each one ends with a comma-space so it can be spliced
            ' in.
            If SilaReportDimensions.CostCentersVisible() Then
                DimensionsSql &= "(SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID) AS TreeCostName, "
            End If
            If SilaReportDimensions.ProjectsVisible() Then
                DimensionsSql &= "(SELECT ProjectName FROM TblProject WHERE ProjectID=a.ProjectID) AS ProjectName, "
            End If
            If SilaReportDimensions.BranchesVisible() Then
                DimensionsSql &= "(SELECT BranchName FROM TblBranch WHERE BranchID=a.BranchID) AS BranchName, "
            End If

            ' The amounts come back both as n3-formatted text for display and as the __Number_
            ' decimal casts that keep the numeric values. TreeName_da uses the stored text when
            ' the sheet referenced by a.DocumentType has type 21 or 22, and the account lookup
            ' otherwise. Ordering by IDNumber is added only in reference mode.
            Dim dt = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync("SELECT FORMAT(EsalAlQema, 'n3') AS EsalAlQema," &
                                " FORMAT(EsalAlkhasm, 'n3') AS EsalAlkhasm," &
                                " CAST(a.EsalAlQema AS decimal(28,6)) AS __Number_EsalAlQema," &
                                " CAST(a.EsalAlkhasm AS decimal(28,6)) AS __Number_EsalAlkhasm, " &
                                "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_ma) AS TreeName_ma," &
                                " CASE WHEN (SELECT DocumentType FROM TblSheet WHERE SheetID=a.DocumentType) IN (21,22) THEN a.TreeName_da ELSE (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_da) END AS TreeName_da, " & WelvezoWhere & DimensionsSql & " *," &
                                " (SELECT UserName FROM TblUser WHERE UserNo=a.SaveUser) AS UserName" &
                                " FROM TblEsal a WHERE " & AmalFilterSql & " " & strsCostCenter & If(SilaReferenceMode.Active, " ORDER BY a.IDNumber", ""), 60, Threading.CancellationToken.None)

            ' IsBindingGrid stays raised while the data source is swapped. It is lowered in
            ' Finally even if binding throws, so it cannot stay set.
            IsBindingGrid = True
            GridView1.BeginDataUpdate()
            Try
                GridControl1.DataSource = dt
            Finally
                GridView1.EndDataUpdate()
                IsBindingGrid = False
            End Try

            ' The discount column rule runs after the bind because it acts on the newly bound
            ' columns.
            ApplyDiscountColumnRule()
            ' Best-fit measures the column contents, so it is skipped above 300 rows to keep large
            ' results quick.
            If GridView1.RowCount <= 300 Then GridView1.BestFitColumns()
            ' The row-count handler is called explicitly so that everything depending on the count
            ' reflects the new data.
            GridView1_RowCountChanged(Nothing, EventArgs.Empty)
            Scope.Commit()
            ' Records in the user history that the report was viewed, with the form caption and
            ' the current time.
            SetUserHistory(0, 0, "عرض تقرير", "عرض" & " [ " & Text & " ]  " & "عند الساعة" & ": " & Now & " ")
            ' Focus moves to the print button, ready for the next action on the loaded results.
            BtnPrint.Select()
        End Using

    End Sub

End Class
