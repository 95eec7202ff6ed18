' Handles events on the journal-entry form and builds the settlement layout. Lookup boxes for the
' revenue and cost accounts open picker dialogs on click, Enter, Up or Down, and clear both name
' and ID on Back or Delete. Each grid event is sent to the QaidQuick routines when
' QaidQuickGridEnabled is set, and otherwise to the QaidGrid routines. Those routines rely on
' shared flags such as QaidGridInternalUpdate and QaidGridSavingRow to skip work during updates
' made by code. ApplySettlementBoxLayout moves existing controls into table panels, then sizes the
' panel, the currency row and the difference label.
Imports DevExpress.Utils
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' VB's And binds tighter than Or, so the picker opens on Enter with an empty box, or on Up or
    ''' Down whatever the text. TextEditStyle is tested as a Boolean, so clearing runs for any
    ''' nonzero style.
    ''' </summary>
    Private Sub TreeName_Erad_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeName_Erad.KeyDown
        If e.KeyCode = Keys.Return And TreeName_Erad.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeName_Erad_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If TreeName_Erad.Properties.TextEditStyle Then
                TreeName_Erad.Text = ""
                TreeID_Erad.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' A press flagged by MarkDeleteButtonClick in a ButtonClick handler is consumed here, so that
    ''' press does not also open the picker.
    ''' </summary>
    Private Sub TreeName_Erad_Click(sender As Object, e As EventArgs) Handles TreeName_Erad.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If TreeName_Erad.Properties.TextEditStyle Then TreeName_Erad_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The delete button is passed to the Delete-key path, which clears both name and ID. Any other
    ''' button opens FrmTreeCost modally, unless the box is read-only.
    ''' </summary>
    Private Sub TreeCostName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles TreeCostName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeCostName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
        ElseIf Not TreeCostName.ReadOnly Then
            Dim StrName As String = TreeCostName.Text.Trim
            Dim ChartView As New FrmTreeCost
            ChartView.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
            Try
                ChartView.ShowDialog()
                ' A ReturnedNo of 0 means nothing was picked, so the current values stay. Exit Sub
                ' inside the Try still runs the Finally, so the dialog is always disposed.
                If ChartView.ReturnedNo = 0 Then Exit Sub
                TreeCostID.Text = ChartView.ReturnedNo
                TreeCostName.Text = ChartView.ReturnedName
            Finally
                ChartView.Dispose()
            End Try
            StrName = TreeCostName.Text.Trim
        End If
    End Sub

    Private Sub TreeCostName_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeCostName.KeyDown
        ' Read-only blocks both opening the picker and clearing by keyboard, which also covers the
        ' delete button routed through here.
        If TreeCostName.ReadOnly Then Exit Sub
        ' Enter on an empty box opens the picker only when ProgDr's EnterTreeCost is 1, because
        ' And binds tighter than Or. Up and Down open it regardless.
        If e.KeyCode = Keys.Return And TreeCostName.Text.Trim = "" And ProgDr("EnterTreeCost") = 1 Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeCostName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If TreeCostName.Properties.TextEditStyle Then
                TreeCostName.Text = ""
                TreeCostID.Text = ""
            End If
        End If
    End Sub

    Private Sub TreeCostName_Click(sender As Object, e As EventArgs) Handles TreeCostName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If TreeCostName.Properties.TextEditStyle Then TreeCostName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub FrmQaidMaly_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Initial focus is set only for a new entry, meaning QaidID converts to zero. An existing
        ' entry keeps the default focus.
        If OBJ.ToDec(QaidID.Text, Nothing) <> 0 Then Exit Sub
        If QaidQuickGridEnabled Then
            QaidQuickFocusQaidNote()
        Else
            QaidGridQueueQaidNoteFocus(True)
        End If
    End Sub

    Private Sub FrmQaidMaly_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user-started close of a visible form is checked, so closes made by code or the
        ' system skip the draft prompt.
        If e.CloseReason <> CloseReason.UserClosing OrElse Not Visible Then Exit Sub
        If QaidQuickGridEnabled Then
            QaidQuickHandleClosing(e)
            Exit Sub
        End If
        Dim draftRow As DataRow = Nothing
        Dim draftRowHandle As Integer = -1
        Dim draftColumn As GridColumn = Nothing
        If QaidGridFindStartedDraft(draftRow, draftRowHandle, draftColumn) Then
            ' Button2 (No) is the default, so pressing Enter keeps the form open and returns focus
            ' to the unsaved draft cell.
            If XtraMessageBox.Show("يوجد بند قيد بدأ إدخاله ولم يتم حفظه. هل تريد تجاهله والخروج؟", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                e.Cancel = True
                QaidGridFocusDraftDeferred(draftRow, draftRowHandle, draftColumn)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds the control to the TablePanel host and places it at the given column and row, spanning
    ''' cellSpan columns. It then fills the cell with a margin of 2 left and right and 3 top and
    ''' bottom.
    ''' </summary>
    Private Sub QaidSettlementPlace(host As DevExpress.Utils.Layout.TablePanel, cellControl As System.Windows.Forms.Control, cellColumn As Integer, cellRow As Integer, Optional cellSpan As Integer = 1)
        host.Controls.Add(cellControl)
        host.SetColumn(cellControl, cellColumn)
        host.SetRow(cellControl, cellRow)
        host.SetColumnSpan(cellControl, cellSpan)
        cellControl.Dock = DockStyle.Fill
        cellControl.Margin = New Padding(2, 3, 2, 3)
    End Sub
    ''' <summary>
    ''' Layout is suspended while the controls are hidden, moved into tables and given a tab order.
    ''' It is resumed before the height guard runs, so the guard reads final sizes. Currency sync
    ''' may change row 4 and the group height, so it runs after the guard is hooked.
    ''' </summary>
    Private Sub ApplySettlementBoxLayout()
        GroupQaidRow.Text = "بيانات التسوية"
        GroupQaidRow.Height = QaidSettlementBoxHeight
        SettlementTable.SuspendLayout()

        Dim hideTheseControls() As Control = {LabelControl5, LabelMa, LabelControl10, LabelControl27, LabelControl9, LabelControl6, Currma, BtnAddTreeHesab, TxtUserKhazenaQema, LabelControl8}
        For Each cellControl As Control In hideTheseControls
            cellControl.Visible = False
        Next

        QaidSettlementPlace(SettlementAccountTable, TreeName, 0, 0, 1)
        QaidSettlementPlace(SettlementAccountTable, BtnKashfHesab, 1, 0, 1)
        QaidSettlementPlace(SettlementTable, TreeName_Erad, 3, 0, 1)
        GroupErad.Visible = False
        QaidSettlementPlace(SettlementTable, Currda, 3, 1, 1)
        QaidSettlementPlace(SettlementTable, KhazenaMelsavelAlbaky, 1, 2, 1)
        QaidSettlementPlace(SettlementTable, CurrName, 1, 3, 1)
        QaidSettlementPlace(SettlementTable, TreeCostName, 3, 3, 1)
        QaidSettlementPlace(SettlementTable, CurrSarf, 1, 4, 1)
        QaidSettlementPlace(SettlementTable, GroupDefultCurrQema, 2, 4, 2)
        QaidSettlementPlace(SettlementTable, Note, 1, 5, 3)
        QaidSettlementPlace(SettlementTable, LabelQaidProject, 2, 5, 1)
        LabelQaidProject.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        LabelQaidProject.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        LabelQaidProject.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        LabelQaidProject.Appearance.Options.UseTextOptions = True
        QaidSettlementPlace(SettlementTable, QaidProjectName, 3, 5, 1)
        QaidSettlementPlace(SettlementTable, ChKhazenaQemaDate, 0, 6, 2)
        QaidSettlementPlace(SettlementButtonsTable, BtnAddQaidRow, 2, 0, 1)
        QaidSettlementPlace(SettlementButtonsTable, BtnClearQaidRow, 1, 0, 1)

        BtnAddQaidRow.Text = "حفظ التسوية"
        BtnAddQaidRow.ToolTip = "حفظ التسوية وترحيلها"
        BtnAddQaidRow.Appearance.Font = New Font("Segoe UI", 9.5!, FontStyle.Bold)
        BtnAddQaidRow.Appearance.Options.UseFont = True
        BtnAddQaidRow.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight

        KhazenaMelsavelAlbaky.TabStop = True
        ' Each TabIndex is relative to the control's parent. BtnAddQaidRow and BtnClearQaidRow
        ' therefore count 0 and 1 inside SettlementButtonsTable, which itself sits at 4 in the
        ' outer order.
        SettlementAccountTable.TabIndex = 0
        TreeName.TabIndex = 0
        BtnKashfHesab.TabIndex = 1
        Currda.TabIndex = 1
        KhazenaMelsavelAlbaky.TabIndex = 2
        Note.TabIndex = 3
        SettlementButtonsTable.TabIndex = 4
        BtnAddQaidRow.TabIndex = 0
        BtnClearQaidRow.TabIndex = 1
        TreeName_Erad.TabIndex = 5
        CurrName.TabIndex = 6
        TreeCostName.TabIndex = 7
        ChKhazenaQemaDate.TabIndex = 8

        SettlementTable.Visible = True
        SettlementTable.ResumeLayout(True)
        AddHandler PanelTop.SizeChanged, AddressOf QaidSettlementPanelHeightGuard
        QaidSettlementPanelHeightGuard(Nothing, Nothing)
        QaidSettlementSyncCurrency()
        QaidSettlementRefreshDifference()
    End Sub
    ''' <summary>
    ''' Only grows PanelTop and never shrinks it. For example, with GroupQaidRow at Top 10 and
    ''' Height 200, required is 218, and a 180-pixel panel becomes 218.
    ''' </summary>
    Private Sub QaidSettlementPanelHeightGuard(sender As Object, e As EventArgs)
        ' Applies only in settlement mode (BarQaidTaswya), with the settlement table and group
        ' both visible.
        If Not BarQaidTaswya OrElse SettlementTable Is Nothing Then Exit Sub
        If Not SettlementTable.Visible OrElse Not GroupQaidRow.Visible Then Exit Sub
        Dim required As Integer = GroupQaidRow.Top + GroupQaidRow.Height + 8
        If PanelTop.Height < required Then PanelTop.Height = required
    End Sub
    Private Sub QaidSettlementSyncCurrency()
        If SettlementTable Is Nothing OrElse Not SettlementTable.Visible Then Exit Sub

        Dim currencyId As Long = OBJ.ToDec(CurrID.Text, Nothing)
        ' A currency counts as foreign when CurrID is nonzero and differs from SysCurrID. An empty
        ' or zero CurrID counts as local, so the rate box stays hidden.
        Dim isForeignCur As Boolean = currencyId <> 0 AndAlso currencyId <> CLng(OBJ.ToDec(SysCurrID, Nothing))
        CurrSarf.Visible = isForeignCur
        LabelSettlementRate.Visible = isForeignCur

        ' Row 4 holds CurrSarf and GroupDefultCurrQema, so it is collapsed to 0 only when neither
        ' is shown.
        Dim rowH As Single = If(isForeignCur OrElse GroupDefultCurrQema.Visible, 32, 0)
        Dim row As DevExpress.Utils.Layout.TablePanelRow = SettlementTable.Rows(4)
        If row.Height <> rowH Then
            ' The height change of row 4 is added to GroupQaidRow, and the guard then enlarges
            ' PanelTop if needed. For example, going from 0 to 32 gives a delta of 32 and grows
            ' the group by 32.
            Dim delta As Integer = rowH - row.Height
            row.Height = rowH
            GroupQaidRow.Height += delta
            QaidSettlementPanelHeightGuard(Nothing, Nothing)
        End If
    End Sub
    Private Sub QaidSettlementApplyProjectColumn()
        If SettlementTable Is Nothing OrElse Not SettlementTable.Visible Then Exit Sub
        ' LabelQaidProject and QaidProjectName take columns 2 and 3 of row 5. Note therefore spans
        ' 3 columns only while the project box is hidden.
        SettlementTable.SetColumnSpan(Note, If(QaidProjectName.Visible, 1, 3))
    End Sub

    Private Sub QaidSettlementRefreshDifference()
        If SettlementTable Is Nothing OrElse Not SettlementTable.Visible Then Exit Sub
        ' The difference is Currda plus KhazenaMelsavelAlbaky minus UserKhazenaMelsavel. For example,
        ' 1000 + 50 - 1100 = -50, which shows as a shortage of 50.000.
        Dim difference As Decimal = OBJ.ToDec(Currda.Text, Nothing) + OBJ.ToDec(KhazenaMelsavelAlbaky.Text, Nothing) - OBJ.ToDec(UserKhazenaMelsavel.Text, Nothing)
        ' Differences below 0.0005 would show as 0.000 in n3 format, so they count as matching and
        ' use the skin's default text colour.
        If Math.Abs(difference) < 0.0005D Then
            LabelSettlementDiffValue.Text = "مطابق"
            LabelSettlementDiffValue.Appearance.Options.UseForeColor = False
        ElseIf difference > 0 Then
            LabelSettlementDiffValue.Text = "زيادة " & OBJ.ToDec(difference, "n3")
            LabelSettlementDiffValue.Appearance.ForeColor = DevExpress.LookAndFeel.DXSkinColors.ForeColors.Warning
            LabelSettlementDiffValue.Appearance.Options.UseForeColor = True
        Else
            LabelSettlementDiffValue.Text = "عجز " & OBJ.ToDec(Math.Abs(difference), "n3")
            LabelSettlementDiffValue.Appearance.ForeColor = DevExpress.LookAndFeel.DXSkinColors.ForeColors.Critical
            LabelSettlementDiffValue.Appearance.Options.UseForeColor = True
        End If
    End Sub

    Private Sub QaidSettlementDiff_EditValueChanged(sender As Object, e As EventArgs) Handles Currda.EditValueChanged, KhazenaMelsavelAlbaky.EditValueChanged
        QaidSettlementRefreshDifference()
    End Sub

    Private Sub QaidNote_KeyDown(sender As Object, e As KeyEventArgs) Handles QaidNote.KeyDown
        ' Enter with no Shift, Ctrl or Alt leaves the note field. In quick mode it goes to Currda
        ' for a settlement or starts a quick entry line otherwise. In normal mode it starts a new
        ' grid row, but only when QaidGridCanStartEntryFromQaidNote allows it.
        If IsNothing(e) Then Exit Sub
        If QaidQuickGridEnabled Then
            If e.KeyCode = Keys.Return AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
                e.Handled = True
                ' SuppressKeyPress stops the Enter from also reaching the note editor as a
                ' character.
                e.SuppressKeyPress = True
                If BarQaidTaswya Then
                    Currda.Select()
                    Currda.SelectAll()
                Else
                    QaidQuickStartEntryFromQaidNote()
                End If
            End If
        Else
            If e.KeyCode = Keys.Return AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt AndAlso QaidGridCanStartEntryFromQaidNote() Then
                e.Handled = True
                e.SuppressKeyPress = True
                QaidGridStartNewRowFromQaidNote()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The control and the view send keys to the same handler for the current mode.
    ''' </summary>
    Private Sub GridControl1_KeyDown(sender As Object, e As KeyEventArgs) Handles GridControl1.KeyDown
        If QaidQuickGridEnabled Then QaidQuickHandleKeyDown(e) Else QaidGridHandleKeyDown(e)
    End Sub

    Private Sub GridView1_InitNewRow(sender As Object, e As InitNewRowEventArgs) Handles GridView1.InitNewRow
        If QaidQuickGridEnabled Then Exit Sub
        ' Defaults are applied only to rows the user starts. Rows added while
        ' QaidGridInternalUpdate is set keep the values set by code.
        If Not QaidGridInternalUpdate Then QaidGridApplyDefaultRow(e.RowHandle)
    End Sub

    ''' <summary>
    ''' Locked columns cancel the editor and show a hint in both modes. In normal mode, editing is
    ''' also blocked while a row is being saved. When editing is allowed, a snapshot of the row is
    ''' taken before the editor opens, and the amount editor becomes FormActiveControl.
    ''' </summary>
    Private Sub GridView1_ShowingEditor(sender As Object, e As ComponentModel.CancelEventArgs) Handles GridView1.ShowingEditor
        If QaidQuickGridEnabled Then
            If Not QaidQuickCanEditColumn(GridView1.FocusedColumn) Then
                e.Cancel = True
                QaidShowLockedEditHint()
            End If
            Exit Sub
        End If
        If QaidGridSavingRow Then
            e.Cancel = True
            Exit Sub
        End If
        If Not QaidGridCanEditColumn(GridView1.FocusedColumn) Then
            e.Cancel = True
            QaidShowLockedEditHint()
        Else
            QaidGridCaptureSnapshot(GridView1.FocusedRowHandle)
            Dim amountEditValue As TextEdit = QaidGridFocusedAmountEditor()
            If Not IsNothing(amountEditValue) Then FormActiveControl = amountEditValue
        End If
    End Sub

    Private Sub GridView1_ShownEditor(sender As Object, e As EventArgs) Handles GridView1.ShownEditor
        If QaidQuickGridEnabled Then
            ' Selects the whole text so typing replaces the value. Any failure is ignored because
            ' the editor type may vary.
            Try
                Dim qaidQuickActiveTextValue As TextEdit = TryCast(GridView1.ActiveEditor, TextEdit)
                If Not IsNothing(qaidQuickActiveTextValue) Then qaidQuickActiveTextValue.SelectAll()
            Catch
            End Try
            QaidQuickAttachNoteEditor()
            Exit Sub
        End If
        If QaidGridSavingRow OrElse QaidGridInternalUpdate Then Exit Sub
        If Not QaidGridCanEditColumn(GridView1.FocusedColumn) Then Exit Sub
        Try
            Dim textValue As TextEdit = TryCast(GridView1.ActiveEditor, TextEdit)
            If Not IsNothing(textValue) Then textValue.SelectAll()
        Catch
        End Try
        Try
            ' The old note handler is detached first, so each KeyDown handler is attached only
            ' once while the note column is in edit.
            QaidGridDetachNoteEditor()
            Dim activeEditor As BaseEdit = GridView1.ActiveEditor
            If Not IsNothing(activeEditor) AndAlso Not IsNothing(GridView1.FocusedColumn) AndAlso GridView1.FocusedColumn.Name = colNote.Name Then
                QaidGridActiveNoteEditor = activeEditor
                AddHandler QaidGridActiveNoteEditor.KeyDown, AddressOf QaidGridNoteEditor_KeyDown
            End If
        Catch
            ' If attaching fails, no note editor is tracked, so the later detach has nothing to
            ' remove.
            QaidGridActiveNoteEditor = Nothing
        End Try
    End Sub

    Private Sub GridView1_HiddenEditor(sender As Object, e As EventArgs) Handles GridView1.HiddenEditor
        ' Detaching on hide pairs with the attach in ShownEditor, so a closed editor keeps no
        ' KeyDown handler.
        If QaidQuickGridEnabled Then
            QaidQuickDetachNoteEditor()
        Else
            QaidGridDetachNoteEditor()
        End If
    End Sub

    Private Sub GridView1_ValidatingEditor(sender As Object, e As DevExpress.XtraEditors.Controls.BaseContainerValidateEditorEventArgs) Handles GridView1.ValidatingEditor
        If QaidGridSavingRow OrElse QaidGridInternalUpdate Then Exit Sub
        If IsNothing(GridView1.FocusedColumn) Then Exit Sub
        Dim colName As String = GridView1.FocusedColumn.Name
        ' Only the five amount and rate columns are parsed. An empty entry becomes 0 instead of an
        ' error.
        If colName = colCurrma.Name OrElse colName = colCurrda.Name OrElse colName = colCurrSarf.Name OrElse colName = colma.Name OrElse colName = colda.Name Then
            Dim str As String = If(e.Value, "").ToString.Trim
            If str = "" Then
                e.Value = 0D
                Exit Sub
            End If
            ' CalcQema gives 0 for text it cannot evaluate, so a zero is taken only from a number
            ' or a calculation, such as 5-5.
            Dim S As Double = CalcQema(str)
            ' Text with only digits, separators, spaces, arithmetic signs and parentheses is
            ' accepted. An accepted result is stored as a Decimal, so "2*3" is saved as 6.
            If S = 0 AndAlso Not IsNumeric(str) AndAlso Not System.Text.RegularExpressions.Regex.IsMatch(str, "^[\d.,\s+\-*/\\()]+$") Then e.Valid = False : e.ErrorText = "القيمة غير صحيحة" Else e.Value = OBJ.ToDec(S, Nothing)
        End If
    End Sub

    Private Sub GridView1_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles GridView1.CellValueChanged
        If QaidQuickGridEnabled Then
            QaidQuickHandleCellValueChanged(e.RowHandle, e.Column)
        ElseIf Not QaidGridInternalUpdate AndAlso Not QaidGridSavingRow AndAlso Not QaidGridLookupSuppressValidate AndAlso (e.RowHandle >= 0 OrElse e.RowHandle = GridControl.InvalidRowHandle) AndAlso Not IsNothing(e.Column) AndAlso (e.Column.Name = colCurrma.Name OrElse e.Column.Name = colCurrda.Name OrElse e.Column.Name = colCurrSarf.Name OrElse e.Column.Name = colma.Name OrElse e.Column.Name = colda.Name) Then
            QaidGridNormalizeRow(e.RowHandle, e.Column.Name, Nothing)
            QaidGridRefreshTotalsFromRows()
        End If
    End Sub

    Private Sub GridView1_ValidateRow(sender As Object, e As DevExpress.XtraGrid.Views.Base.ValidateRowEventArgs) Handles GridView1.ValidateRow
        If QaidQuickGridEnabled Then Exit Sub
        ' Row saving is skipped while code moves focus, posts a draft, runs a lookup or is already
        ' saving. This keeps a save from triggering itself again.
        If QaidGridInternalUpdate OrElse QaidGridSavingRow OrElse QaidGridLookupSuppressValidate OrElse QaidGridDraftNavigationPosting OrElse QaidGridProgrammaticNavigation Then Exit Sub
        If e.RowHandle < 0 AndAlso e.RowHandle <> GridControl.InvalidRowHandle Then Exit Sub
        Dim errMsg As String = ""
        ' A failed save marks the row invalid, which keeps focus on it. The error text is then
        ' shown by InvalidRowException.
        If Not QaidGridTrySaveRow(e.RowHandle, errMsg, e.Row) Then
            e.Valid = False
            e.ErrorText = errMsg
        End If
    End Sub
    Private Sub GridView1_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles GridView1.FocusedRowChanged
        If QaidQuickGridEnabled Then Exit Sub
        ' A snapshot is taken only when the user lands on a real data row, not during focus
        ' changes made by code or a lookup.
        If QaidGridInternalUpdate OrElse QaidGridSavingRow OrElse QaidGridLookupSuppressValidate OrElse QaidGridLookupOpening OrElse QaidGridDraftNavigationPosting OrElse QaidGridProgrammaticNavigation OrElse e.FocusedRowHandle < 0 Then Exit Sub
        QaidGridCaptureSnapshot(e.FocusedRowHandle)
    End Sub
    Private Sub GridView1_InvalidRowException(sender As Object, e As DevExpress.XtraGrid.Views.Base.InvalidRowExceptionEventArgs) Handles GridView1.InvalidRowException
        ' NoAction stops the grid's own error dialog. The error text is shown in a message box
        ' instead, and empty text shows nothing.
        e.ExceptionMode = DevExpress.XtraEditors.Controls.ExceptionMode.NoAction
        If Not IsNothing(e.ErrorText) AndAlso e.ErrorText.Trim <> "" Then XtraMessageBox.Show(e.ErrorText, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    Private Sub GridView1_RowCellClick(sender As Object, e As RowCellClickEventArgs) Handles GridView1.RowCellClick
        ' A left click on a lookup column of an editable row focuses that cell and opens its
        ' editor at once, so one click reaches the lookup button.
        If e.Button = MouseButtons.Left AndAlso QaidGridIsEditTargetRow(e.RowHandle) AndAlso QaidGridIsLookupColumn(e.Column) Then
            GridView1.FocusedRowHandle = e.RowHandle
            GridView1.FocusedColumn = e.Column
            GridView1.ShowEditor()
        End If
    End Sub

    Private Sub GridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles GridView1.KeyDown
        If QaidQuickGridEnabled Then QaidQuickHandleKeyDown(e) Else QaidGridHandleKeyDown(e)
    End Sub

    Private Sub GridView1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles GridView1.KeyPress
        ' Control characters are ignored here and handled by KeyDown. In quick mode a typed
        ' character may start a search first.
        If Char.IsControl(e.KeyChar) Then Exit Sub
        If QaidQuickGridEnabled AndAlso QaidQuickTryTypeToSearch(e.KeyChar) Then
            e.Handled = True
            Exit Sub
        End If
        ' Printable keys are swallowed on lookup columns of editable rows, so values there come
        ' only from the lookup.
        If QaidGridIsEditTargetRow(GridView1.FocusedRowHandle) AndAlso QaidGridIsLookupColumn(GridView1.FocusedColumn) Then e.Handled = True
    End Sub

    Private Sub RepositoryItemQaidTree_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles RepositoryItemQaidTree.ButtonClick
        ' In quick mode the same tree button opens the party lookup when the party column is
        ' focused, and the account lookup otherwise. Normal mode always uses the account lookup.
        If QaidQuickGridEnabled Then QaidQuickOpenLookup(If(GridView1.FocusedColumn Is colPartyName, colPartyName, colTreeName), False) Else QaidGridOpenLookup(colTreeName)
    End Sub

    Private Sub RepositoryItemQaidTreeCost_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles RepositoryItemQaidTreeCost.ButtonClick
        If QaidQuickGridEnabled Then QaidQuickOpenLookup(colTreeCostName, False) Else QaidGridOpenLookup(colTreeCostName)
    End Sub

    Private Sub RepositoryItemQaidProject_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles RepositoryItemQaidProject.ButtonClick
        ' Project and project-item lookups open only in quick mode. In normal mode the button does
        ' nothing.
        If QaidQuickGridEnabled Then QaidQuickOpenLookup(colProjectName, False)
    End Sub

    Private Sub RepositoryItemQaidProjectItem_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles RepositoryItemQaidProjectItem.ButtonClick
        If QaidQuickGridEnabled Then QaidQuickOpenLookup(colProjectItemName, False)
    End Sub

    Private Sub RepositoryItemQaidLineOptions_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles RepositoryItemQaidLineOptions.ButtonClick
        ' Line options open in either mode, without checking QaidQuickGridEnabled.
        QaidQuickOpenLineOptions()
    End Sub

End Class
