' Handles the event wiring of a journal-entry form: project picking, currency and GarmetraAmal
' lookups in the lines grid, loading a saved line back into the editors, the debit/credit
' difference display, filling a line from that difference or from an account balance, and loading
' a whole document by QaidID. Grid actions are routed by QaidQuickGridEnabled to the quick-grid
' helpers or to the legacy editor-based path, and BarQaidTaswya suppresses several of them. The
' handlers share form state: SkipSetIsDirty guards loads, is_Dirty tracks changes, and
' FormActiveControl remembers which amount side the user last entered. QaidID_KeyDown drives a
' load in a fixed order: header, row reset, grid fill, history, DocumentWait state, column layout,
' then edit-state refresh.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports ZaldaTor.Core
Imports DevExpress.LookAndFeel.Helpers
Imports System.Windows

Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub QaidProjectName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles QaidProjectName.ButtonClick
        ' The editor's delete button is marked so the Click that follows it is swallowed in
        ' QaidProjectName_Click, and is then treated as a Delete key press so the same clearing
        ' rule applies.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            QaidProjectName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If

        If QaidProjectName.ReadOnly OrElse Not QaidProjectName.Enabled Then Return

        ' When the cost-centre editor is read-only, its editors are not passed, so the picker can
        ' set only the project and project item.
        If TreeCostName.ReadOnly Then
            SilaDimensionUi.PickProjectAndItem(QaidProjectID, QaidProjectName, QaidProjectItemID)
        Else
            SilaDimensionUi.PickProjectAndItem(QaidProjectID, QaidProjectName, QaidProjectItemID, TreeCostID, TreeCostName)
        End If
    End Sub

    Private Sub QaidProjectName_KeyDown(sender As Object, e As KeyEventArgs) Handles QaidProjectName.KeyDown
        ' Up or Down reopens the picker, while Back or Delete clears the project only when the
        ' editor is editable and enabled.
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            QaidProjectName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso
               Not QaidProjectName.ReadOnly AndAlso QaidProjectName.Enabled Then
            SilaDimensionUi.ClearProject(QaidProjectID, QaidProjectName, QaidProjectItemID)
        End If
    End Sub

    Private Sub QaidProjectName_Click(sender As Object, e As EventArgs) Handles QaidProjectName.Click
        ' Returns early when this click came from the delete button, so the picker does not open
        ' right after the project was cleared.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        QaidProjectName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub RepositoryItemQaidCurrency_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) _
        Handles RepositoryItemQaidCurrency.ButtonClick
        ' In quick-grid mode the lookup opens through the quick helper; otherwise the legacy grid
        ' lookup for the column is used.
        If QaidQuickGridEnabled Then
            QaidQuickOpenLookup(colCurrName, False)
        Else
            QaidGridOpenLookup(colCurrName)
        End If
    End Sub

    Private Sub RepositoryItemQaidGarmetraAmal_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles RepositoryItemQaidGarmetraAmal.ButtonClick
        If QaidQuickGridEnabled Then
            QaidQuickOpenLookup(colGarmetraAmalName, False)
        Else
            QaidGridOpenLookup(colGarmetraAmalName)
        End If

    End Sub

    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        ' Reloading a line into the editors applies only to the legacy grid outside settlement
        ' mode. It is skipped when the line group is disabled, or when a lookup on the focused
        ' column has just been handled, so the double-click that opened a lookup does not also
        ' reload the row.
        If Not QaidQuickGridEnabled AndAlso Not BarQaidTaswya Then
            Try
                If Not GroupQaidRow.Enabled Then Exit Sub
                If QaidGridLookupWasHandledRecently(GridView1.FocusedColumn) Then
                    Exit Sub
                End If

                ' IDNumber is read from the focused row's display text, so a new or empty row
                ' yields zero and nothing loads.
                Dim IDNum As Object = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colIDNumber))
                If IDNum = 0 Then Exit Sub
                ' Suppresses dirty marking while the editors are filled from the database; it is
                ' reset after the load.
                SkipSetIsDirty = True

                ' Selects the stored line plus display columns for account, cost centre, project,
                ' GarmetraAmal and currency. A null or zero ProjectID gives empty text, and
                ' QaidProjectItemID is selected only when project items are available.
                Dim SQLString As String = "SELECT *, (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID) AS TreeName, " &
                    "(SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID) AS TreeCostName, " &
                    "CASE WHEN ISNULL(a.ProjectID,0)>0 THEN CONVERT(nvarchar(20),a.ProjectID) ELSE N'' END AS QaidProjectID, " &
                    If(SilaDimensionUi.ProjectItemsReady(),
                    "CASE WHEN ISNULL(a.ProjectID,0)>0 AND ISNULL(a.ProjectItemID,0)>0 THEN CONVERT(nvarchar(20),a.ProjectItemID) ELSE N'' END AS QaidProjectItemID, ",
                    "") &
                    "(SELECT ProjectName FROM TblProject WHERE ProjectID=a.ProjectID) AS QaidProjectName, " &
                    "(SELECT CONVERT(nvarchar,GarmetraAmalID) + ' - ' + GarmetraAmalName FROM TblGarmetraAmal WHERE GarmetraAmalID=a.GarmetraAmalID) AS GarmetraAmalName, " &
                    "(SELECT GarmetraAmalState FROM TblGarmetraAmal WHERE GarmetraAmalID=a.GarmetraAmalID) AS GarmetraAmalState, " &
                    "(SELECT CurrName FROM TblCurrency WHERE CurrID=a.CurrID) AS CurrName " &
                    " FROM TblQaid a WHERE IDNumber=" & IDNum & " AND QaidID=" & CLng(OBJ.ToDec(QaidID.Text))

                ' A non-empty return string signals a failed load and is shown in the error
                ' dialog.
                ERR = QaidLoadLegacyLineEditors(SQLString, IDNum)

                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowFailure("تعذر عرض البيانات. أعد فتح الشاشة ثم حاول مرة أخرى.", New InvalidOperationException(ERR), "FrmQaidMaly.GridView1_DoubleClick", Me, ERR, "")
                End If
                SkipSetIsDirty = False

            Catch ex As Exception
                FrmVelratoErrorDetails.ShowFailure("تعذر عرض البيانات. أعد فتح الشاشة ثم حاول مرة أخرى.", ex, "FrmQaidMaly.GridView1_DoubleClick", Me, "", "")
            End Try
        End If
    End Sub

    Private Sub AlfarqAlmaly_TextChanged(sender As Object, e As EventArgs) Handles AlfarqAlmaly.TextChanged
        ' The sign picks the label suffix: a positive difference gets the credit suffix, a
        ' negative one the debit suffix, and zero rewrites the text to "0.000" with no suffix.
        If OBJ.ToDec(AlfarqAlmaly.Text) > 0 Then
            LblAlfarqAlmaly.Text = LblAlfarqAlmaly.Tag & " - دائن :"
        ElseIf OBJ.ToDec(AlfarqAlmaly.Text) < 0 Then
            LblAlfarqAlmaly.Text = LblAlfarqAlmaly.Tag & " - مدين :"
        Else
            AlfarqAlmaly.Text = "0.000"
            LblAlfarqAlmaly.Text = LblAlfarqAlmaly.Tag & " :"
        End If

        Dim temp_Color As Color
        ' The background colour follows the same sign: green for positive, light coral for
        ' negative.
        If OBJ.ToDec(AlfarqAlmaly.Text) > 0 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(AlfarqAlmaly, Color.MediumSeaGreen)
        ElseIf OBJ.ToDec(AlfarqAlmaly.Text) < 0 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(AlfarqAlmaly, Color.LightCoral)
        Else
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(AlfarqAlmaly, temp_Color)
        End If

        If OBJ.ToDec(AlfarqAlmaly.Text) = 0 Then temp_Color = AlfarqAlmaly.BackColor
    End Sub

    Private Sub SumMa_TextChanged(sender As Object, e As EventArgs) Handles SumDa.TextChanged, SumMa.TextChanged
        ' Difference is debit total minus credit total with three decimals; for example SumMa 150
        ' and SumDa 100 give "50.000", which shows as positive with the credit suffix.
        AlfarqAlmaly.Text = OBJ.ToDec(OBJ.ToDec(SumMa.Text) - OBJ.ToDec(SumDa.Text), "n3")
    End Sub

    Private Sub _Enter(sender As Object, e As EventArgs) Handles SumDa.Enter, SumMa.Enter, Currda.Enter, Currma.Enter, KhazenaMelsavelAlbaky.Enter
        Dim txtBox As DevExpress.XtraEditors.TextEdit = TryCast(sender, DevExpress.XtraEditors.TextEdit)
        ' Selecting all text on entry lets a typed value replace the old amount.
        txtBox.Select()
        txtBox.SelectAll()
        ' Only the foreign-currency debit and credit editors are remembered, so Ctrl+Enter knows
        ' which side to fill with the account balance.
        If txtBox.Name = Currma.Name Or txtBox.Name = Currda.Name Then
            FormActiveControl = TryCast(sender, DevExpress.XtraEditors.TextEdit)
        End If
    End Sub

    Private Sub QaidApplyAlfarqAlmalyToEditors(Optional openTreeLookup As Boolean = True)
        ' Filters, grouping and sorting are cleared first so the grid shows every line in stored
        ' order.
        GridView1.ClearColumnsFilter()
        GridView1.ClearFindFilter()
        GridView1.ClearGrouping()
        GridView1.ClearSorting()

        Dim tempAlfarq As Object = OBJ.ToDec(AlfarqAlmaly.Text)


        ' When an existing line is loaded, its stored CurrMa+CurrDa is added back so the line
        ' absorbs the whole imbalance; for example a difference of -20 with a stored 30 gives 50.
        If OBJ.ToDec(IDNumber.Text) <> 0 Then
            Dim SQLString As String = "SELECT SUM(CurrMa+CurrDa) AS SumMaDa FROM TblQaid WHERE IDNumber=" & OBJ.ToDec(IDNumber.Text)
            Dim tempSum As Decimal = OBJ.ToDec(OBJ.GetValue(SQLString, "SumMaDa"))
            tempAlfarq = Math.Abs(tempAlfarq) + Math.Abs(tempSum)
        End If

        ' A negative difference fills the debit side and a positive one the credit side, dividing
        ' by the exchange rate. A zero rate is first set to 1, so 50 at rate 2.5 gives 20. A zero
        ' difference leaves both sides unchanged.
        If OBJ.ToDec(AlfarqAlmaly.Text) < 0 Then
            If OBJ.ToDec(CurrSarf.Text) = 0 Then CurrSarf.Text = 1
            Currma.Text = Math.Abs(tempAlfarq / OBJ.ToDec(CurrSarf.Text))
            Currda.Text = "0.000"
        ElseIf OBJ.ToDec(AlfarqAlmaly.Text) > 0 Then
            If OBJ.ToDec(CurrSarf.Text) = 0 Then CurrSarf.Text = 1
            Currda.Text = Math.Abs(tempAlfarq / OBJ.ToDec(CurrSarf.Text))
            Currma.Text = "0.000"
        End If
        ' If no account is chosen yet, the account picker opens so the balancing line can be
        ' completed.
        If openTreeLookup AndAlso OBJ.ToDec(TreeID.Text) = 0 Then
            TreeName.Select()
            TreeName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub AlfarqAlmaly_DoubleClick(sender As Object, e As EventArgs) Handles AlfarqAlmaly.DoubleClick
        If BarQaidTaswya Then Exit Sub

        If QaidQuickGridEnabled Then
            QaidQuickHandleBalanceShortcut(New KeyEventArgs(Keys.Control Or Keys.Add))
        ElseIf Not QaidGridApplyingAlfarqAlmaly AndAlso
               QaidGridGroupQaidRowIsHiddenForQuickEntry() AndAlso
               QaidGridCanEditRows() AndAlso
               QaidGridApplyAlfarqAlmalyToFocusedRow() Then
            Exit Sub
        Else
            QaidApplyAlfarqAlmalyToEditors()
        End If
    End Sub

    Private Sub FrmQaid_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' While the quick grid has focus, only Ctrl combinations are handed on, and every key
        ' stops here.
        If QaidQuickGridEnabled AndAlso GridControl1.ContainsFocus Then
            If e.Control Then QaidQuickHandleKeyDown(e)
            Return
        End If

        ' A grid shortcut that reports it handled the key ends processing before the form-level
        ' shortcuts.
        If GridControl1.ContainsFocus AndAlso QaidGridHandleShortcut(e) Then Exit Sub

        If e.KeyCode.Equals(Keys.Add) AndAlso e.Control Then
            AlfarqAlmaly_DoubleClick(Nothing, Nothing)
        End If

        ' Ctrl+Enter first opens the account picker when no account is set and an amount side was
        ' remembered, then moves focus to cost centre, account or note depending on what is still
        ' missing.
        If e.KeyCode.Equals(Keys.Enter) AndAlso e.Control Then
            If OBJ.ToDec(TreeID.Text) = 0 And IsNothing(FormActiveControl) = False Then
                TreeName_ButtonClick(Nothing, Nothing)
                If Not TreeCostName.ReadOnly Then
                    TreeCostName.Select()
                ElseIf OBJ.ToDec(TreeID.Text) = 0 Then
                    TreeName.Select()
                Else
                    Note.Select()
                    Note.SelectAll()
                End If
            End If

            If OBJ.ToDec(TreeID.Text) <> 0 Then
                ' The account balance is written into the remembered side as its absolute value
                ' divided by the exchange rate, and the opposite side is zeroed. For example, a
                ' balance of -1200 at rate 1 gives 1200.000. ma_da_Leave then runs as if the
                ' editor had been left.
                Dim TreeMelsavel As Decimal = OBJ.GetValue("SELECT FORMAT(TreeMelsavel,'n3') As TreeMelsavel FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text) & "", "TreeMelsavel")
                If IsNothing(FormActiveControl) = False Then
                    If OBJ.ToDec(CurrSarf.Text) = 0 Then CurrSarf.Text = 1
                    FormActiveControl.Text = OBJ.ToDec(Math.Abs(OBJ.ToDec(TreeMelsavel) / OBJ.ToDec(CurrSarf.Text)), "n3")
                    If FormActiveControl.Name = Currma.Name Then
                        Currda.Text = "0.000"
                    ElseIf FormActiveControl.Name = Currda.Name Then
                        Currma.Text = "0.000"
                    End If
                    ma_da_Leave(Nothing, Nothing)
                End If
            End If

        End If
    End Sub

    Private Sub DocumentWait_TextChanged(sender As Object, e As EventArgs) Handles DocumentWait.TextChanged
        ' A value of 0 locks the document and 1 unlocks it for editing; any other value leaves
        ' these controls as they were.
        If OBJ.ToDec(DocumentWait.Text) = 0 Then
            is_Dirty = False
            TarhelQaidLable.Visible = True
            BtnQaidDon.Text = "تعليق"
            BtnDelete.Enabled = False
            GroupQaidRow.Enabled = False
            KhazenaMelsavelAlbaky.Enabled = False
            DocumentDate.ReadOnly = True
            QaidNote.ReadOnly = True
        ElseIf OBJ.ToDec(DocumentWait.Text) = 1 Then
            is_Dirty = True
            TarhelQaidLable.Visible = False
            BtnQaidDon.Text = "ترحيل"
            BtnQaidDon.Enabled = True
            BtnDelete.Enabled = True
            GroupQaidRow.Enabled = True
            KhazenaMelsavelAlbaky.Enabled = True
            DocumentDate.ReadOnly = False
            QaidNote.ReadOnly = False
            BtnPrev.Enabled = True
            BtnNext.Enabled = True
        End If

        ' Delete availability is recomputed after the branches, overriding what they set.
        BtnDelete.Enabled = QaidCanOfferDelete()
        QaidGridRefreshEditState()
        DeletedDocumentLable.Visible = False
        QaidApplyLoadedDocumentAccessState()
    End Sub

    Private Sub QaidID_KeyDown(sender As Object, e As KeyEventArgs, Optional SkipSetUserHistory As Boolean = False) Handles QaidID.KeyDown
        ' A Nothing event argument lets other code trigger a load without a key press.
        If IsNothing(e) OrElse e.KeyCode = Keys.Enter Then
            If OBJ.ToDec(QaidID.Text) <> 0 Then
                Dim loadedQaidID As Long = OBJ.ToDec(QaidID.Text)
                SkipSetIsDirty = True
                ' If the header cannot be loaded, the dirty guard is released and nothing else
                ' changes.
                If Not QaidTryLoadHeaderByID(loadedQaidID) Then
                    SkipSetIsDirty = False
                    Return
                End If

                BtnClearQaidRow_Click(Nothing, Nothing)

                ' QaidMalyID holds DocumentID only for documents of the sheet type and is cleared
                ' for every other type.
                If QaidLoadedDocumentType() = CLng(OBJ.ToDec(DocumentType_Sheet)) Then
                    QaidMalyID.Text = OBJ.ToDec(DocumentID.Text).ToString()
                Else
                    QaidMalyID.Text = ""
                End If
                ' An empty document number falls back to the QaidID.
                If DocumentNo.Text.Trim = "" Then DocumentNo.Text = QaidID.Text
                SkipSetIsDirty = False

                QaidApplyLoadedDocumentAccessState()
                FillGrid(OBJ.ToDec(IDNumber.Text), False)

                Dim txt As String = "عرض القيد المالي [ " & QaidNote.Text.Trim &
                        " ]  رقم : [ " & OBJ.ToDec(QaidID.Text) & " ]  عند الساعة: " & Now & " "
                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(QaidMalyID.Text), "عرض قيد", txt)

                ' Called directly because loading may leave DocumentWait's text unchanged, in
                ' which case its event would not fire.
                DocumentWait_TextChanged(Nothing, Nothing)

                ' With currencies, the currency name, rate and local debit/credit columns are
                ' shown in a chain after the foreign credit column, and the local captions carry
                ' the system currency name. Without currencies, these columns are hidden and the
                ' currency editor is widened.
                If HasCurr = True Then
                    Me.GridView1.Columns.ColumnByName(colCurrName.Name).Visible = True
                    Me.GridView1.Columns.ColumnByName(colCurrName.Name).VisibleIndex = Me.GridView1.Columns.ColumnByName(colCurrda.Name).VisibleIndex + 1
                    Me.GridView1.Columns.ColumnByName(colCurrSarf.Name).Visible = True
                    Me.GridView1.Columns.ColumnByName(colCurrSarf.Name).VisibleIndex = Me.GridView1.Columns.ColumnByName(colCurrName.Name).VisibleIndex + 1
                    Me.GridView1.Columns.ColumnByName(colma.Name).Visible = True
                    Me.GridView1.Columns.ColumnByName(colma.Name).Caption = "مدين - " & SysCurrName
                    Me.GridView1.Columns.ColumnByName(colma.Name).VisibleIndex = Me.GridView1.Columns.ColumnByName(colCurrSarf.Name).VisibleIndex + 1
                    Me.GridView1.Columns.ColumnByName(colda.Name).Visible = True
                    Me.GridView1.Columns.ColumnByName(colda.Name).Caption = "دائن - " & SysCurrName
                    Me.GridView1.Columns.ColumnByName(colda.Name).VisibleIndex = Me.GridView1.Columns.ColumnByName(colma.Name).VisibleIndex + 1
                    GroupDefultCurrQema.Visible = True
                    If Not BarQaidTaswya Then
                        CurrName.Width = 151
                        CurrName.Location = New Drawing.Point(TreeName.Location.X + TreeName.Width - CurrName.Width, CurrName.Location.Y)
                    End If
                ElseIf HasCurr = False Then
                    Me.GridView1.Columns.ColumnByName(colCurrName.Name).Visible = False
                    Me.GridView1.Columns.ColumnByName(colCurrSarf.Name).Visible = False
                    Me.GridView1.Columns.ColumnByName(colma.Name).Visible = False
                    Me.GridView1.Columns.ColumnByName(colda.Name).Visible = False
                    GroupDefultCurrQema.Visible = False
                    If Not BarQaidTaswya Then
                        CurrName.Width = 451
                        CurrName.Location = New Drawing.Point(BtnKashfHesab.Location.X, CurrName.Location.Y)
                    End If
                End If

                ' Access state is applied again after the layout changes so it is not overridden
                ' by them.
                QaidApplyLoadedDocumentAccessState()

                DeletedDocumentLable.Visible = (OBJ.ToDec(Del.Text) = 1)
                ' In settlement mode the loaded account becomes the settlement account and its
                ' balance is refreshed.
                If BarQaidTaswya Then
                    TreeID_QaidTaswya = OBJ.ToDec(TreeID.Text)
                    RefreshQaidTaswyaMelsavel(TreeName.Text)
                End If
                QaidGridRefreshEditState()
                ' is_Dirty is cleared last because the DocumentWait handler sets it to True for an
                ' editable document.
                is_Dirty = False
                QaidGridQueueInitialEntryFocus()
                SilaDeletedDocumentUi.Apply(Me, OBJ.ToDec(Del.Text) = 1)
            End If
        End If

    End Sub

End Class
