' Event handlers for a sheet form's lookup fields. Each field pairs an ID editor with a name
' editor for an account, cost center or currency. A ButtonClick opens a modal picker and writes
' the chosen ID and name back. KeyDown reopens the picker or clears both editors, and Click
' reopens it unless a delete-button press was just marked for that control. The TextChanged
' handlers on ID editors look up account names in TblTree, but only while DoEvent is True, and
' they find the partner editor by a name prefix joined to the sender's Tag. A separate button
' links a chosen item category to the current sheet and refreshes its grid.
Imports DevExpress.Office.API.Internal.JsonConverters.StructConverters
Imports DevExpress.Spreadsheet.Functions
Imports DevExpress.Spreadsheet.SourceEvent
Imports DevExpress.Utils.Drawing.Animation
Imports DevExpress.XtraEditors.Controls

Partial Public Class FrmSheet
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Acc Trees"

    ''' <summary>
    ''' Shows the voucher account group only when DocumentType parses to 25, and only then fills
    ''' each label editor from its ID editor. An ID above zero is replaced by "TreeNum - TreeName"
    ''' from TblTree, and zero, blank or unparsable text blanks the label.
    ''' </summary>
    Private Sub SyncVoucherAccountEditors()
        VoucherAccountGroup.Visible = (CLng(OBJ.ToDec(DocumentType.Text, Nothing)) = 25)

        If CLng(OBJ.ToDec(DocumentType.Text, Nothing)) = 25 Then
            ' Each inner array is (ID editor, label editor); DirectCast below throws if either
            ' control is not a TextEdit or a descendant of it.
            Dim pairs As Object()() = {
                New Object() {EsalTreeID_ma, VoucherFixedAccount},
                New Object() {EsalTreeID_da, VoucherLineGroup}
            }

            For Each pair In pairs
                Dim txtTreeID As DevExpress.XtraEditors.TextEdit = DirectCast(pair(0), DevExpress.XtraEditors.TextEdit)
                Dim txtTreeName As DevExpress.XtraEditors.TextEdit = DirectCast(pair(1), DevExpress.XtraEditors.TextEdit)
                ' OBJ.ToDec returns a Decimal that is narrowed to Long here, so only a whole
                ' number is ever joined into the SQL text.
                Dim accountTreeId As Long = OBJ.ToDec(txtTreeID.Text, Nothing)
                txtTreeName.Text = If(accountTreeId > 0,
                    Convert.ToString(OBJ.GetValue("SELECT CONVERT(nvarchar(100),TreeNum)+N' - '+TreeName AS Name FROM TblTree WHERE TreeID=" & accountTreeId, "Name")),
                    "")
            Next
        End If
    End Sub

    ''' <summary>
    ''' Handles all four account ID editors. The Tag supplies the suffix of the matching name
    ''' editor, so an editor whose Tag is "ma" is paired with the control named "EsalTreeName_ma".
    ''' </summary>
    Private Sub EsalTreeID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EsalTreeID_ma.TextChanged, EsalTreeID_da.TextChanged, EsalTreeID_ma2.TextChanged, EsalTreeID_da2.TextChanged
        ' While DoEvent is False nothing is looked up, so text written in bulk leaves the name
        ' editors as they are.
        If DoEvent = False Then Exit Sub
        Dim TXTTreeID As DevExpress.XtraEditors.TextEdit = TryCast(sender, DevExpress.XtraEditors.TextEdit)
        Dim TXTTreeName As DevExpress.XtraEditors.TextEdit = Nothing
        Dim CTRLs() As Control = Nothing
        ' The True argument searches nested containers as well, and only the first match is used.
        CTRLs = Me.Controls.Find("EsalTreeName_" & TXTTreeID.Tag, True)
        If CTRLs.Length > 0 Then
            If TypeOf (CTRLs(0)) Is DevExpress.XtraEditors.TextEdit Then
                TXTTreeName = CTRLs(0)
            End If
        End If
        ' A zero or blank ID leaves the name editor unchanged rather than clearing it; clearing is
        ' done by the KeyDown handlers.
        If IsNothing(TXTTreeName) Or OBJ.ToDec(TXTTreeID.Text, Nothing) = 0 Then Exit Sub
        TXTTreeName.Text = OBJ.GetValue("SELECT TreeName FROM TblTree WHERE TreeID=" & CLng(OBJ.ToDec(TXTTreeID.Text, Nothing)), "TreeName")
    End Sub

    Private Sub EsalHajezTreeName_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EsalHajezTreeName_ma.ButtonClick, EsalHajezTreeName_da.ButtonClick, EsalHajezTreeName_ma2.ButtonClick, EsalHajezTreeName_da2.ButtonClick
        ' A press on the delete button is routed to the KeyDown clearing logic as if Delete had
        ' been pressed. Marking the sender first lets the Click handler that follows skip the
        ' picker.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EsalHajezTreeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        Dim cmb As DevExpress.XtraEditors.ComboBoxEdit = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        Dim TXTTreeID As DevExpress.XtraEditors.TextEdit = Nothing

        Dim CTRLs() As Control = Nothing
        ' The combo's Tag selects its ID editor, for example Tag "da" finds "EsalHajezTreeID_da";
        ' without that editor there is nowhere to store the choice, so nothing happens.
        CTRLs = Me.Controls.Find("EsalHajezTreeID_" & cmb.Tag, True)
        If CTRLs.Length > 0 Then
            If TypeOf (CTRLs(0)) Is DevExpress.XtraEditors.TextEdit Then
                TXTTreeID = CTRLs(0)
            End If
        End If

        If IsNothing(TXTTreeID) Then Exit Sub

        Dim Frm As New FrmSearchTree()
        ' TreeParentName holds the parent's "number-name", or the row's own TreeName when it has
        ' no parent.
        Frm.SQLQuery = "SELECT *, ISNULL( (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeParentID), TreeName) AS TreeParentName FROM TblTree a WHERE TreeID=TreeID "
        ' ChildOnly False lets any node of the tree be chosen, not only leaves.
        Frm.ChildOnly = False
        ' When the program settings row has TreeType 1, the picker groups its rows by tree type.
        If ProgDr.Item("TreeType") = 1 Then Frm.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        Frm.ShowDialog()
        ' A TreeID of 0 means the dialog closed without a choice, so both editors keep their old
        ' values.
        If Frm.TreeID = 0 Then Exit Sub
        ' Writing the ID fires EsalHajezTreeID_TextChanged, which fills the name from TblTree. The
        ' combo text is set afterwards, so the dialog's TreeName is what remains.
        TXTTreeID.Text = Frm.TreeID
        cmb.Text = Frm.TreeName
    End Sub

    ''' <summary>
    ''' Back or Delete clears both the name and the ID, but only when the combo is not in Standard
    ''' text style. In Standard style the keys edit the typed text normally.
    ''' </summary>
    Private Sub EsalHajezTreeName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles EsalHajezTreeName_ma.KeyDown, EsalHajezTreeName_da.KeyDown, EsalHajezTreeName_ma2.KeyDown, EsalHajezTreeName_da2.KeyDown
        Dim cmb As DevExpress.XtraEditors.ComboBoxEdit = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        Dim TXTTreeID As DevExpress.XtraEditors.TextEdit = Nothing

        Dim CTRLs() As Control = Nothing
        CTRLs = Me.Controls.Find("EsalHajezTreeID_" & cmb.Tag, True)
        If CTRLs.Length > 0 Then
            If TypeOf (CTRLs(0)) Is DevExpress.XtraEditors.TextEdit Then
                TXTTreeID = CTRLs(0)
            End If
        End If
        If IsNothing(TXTTreeID) Then Exit Sub
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If cmb.Properties.TextEditStyle <> TextEditStyles.Standard Then
                cmb.Text = ""
                ' The empty ID makes EsalHajezTreeID_TextChanged exit at its zero check, so
                ' nothing is looked up again.
                TXTTreeID.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same lookup as EsalTreeID_TextChanged, for the partner editors named "EsalHajezTreeName_"
    ''' plus the Tag.
    ''' </summary>
    Private Sub EsalHajezTreeID_TextChanged(sender As Object, e As EventArgs) Handles EsalHajezTreeID_ma.TextChanged, EsalHajezTreeID_da.TextChanged, EsalHajezTreeID_ma2.TextChanged, EsalHajezTreeID_da2.TextChanged
        If DoEvent = False Then Exit Sub
        Dim TXTTreeID As DevExpress.XtraEditors.TextEdit = TryCast(sender, DevExpress.XtraEditors.TextEdit)
        Dim TXTTreeName As DevExpress.XtraEditors.TextEdit = Nothing
        Dim CTRLs() As Control = Nothing
        CTRLs = Me.Controls.Find("EsalHajezTreeName_" & TXTTreeID.Tag, True)
        If CTRLs.Length > 0 Then
            If TypeOf (CTRLs(0)) Is DevExpress.XtraEditors.TextEdit Then
                TXTTreeName = CTRLs(0)
            End If
        End If
        If IsNothing(TXTTreeName) Or OBJ.ToDec(TXTTreeID.Text, Nothing) = 0 Then Exit Sub
        TXTTreeName.Text = OBJ.GetValue("SELECT TreeName FROM TblTree WHERE TreeID=" & CLng(OBJ.ToDec(TXTTreeID.Text, Nothing)), "TreeName")
    End Sub

#End Region

    ''' <summary>
    ''' Cost center picker for the line group. KeyDown and Click call it with Nothing arguments to
    ''' open the dialog.
    ''' </summary>
    Private Sub EsalTreeCostName_da_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EsalTreeCostName_da.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EsalTreeCostName_da_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        ' Read-only editors ignore every path into the picker, including calls from KeyDown and
        ' Click.
        If EsalTreeCostName_da.ReadOnly = True Then Exit Sub

        ' The Using block disposes the dialog after its results are read, including on the early
        ' Exit Sub when nothing was chosen.
        Using Frm As New FrmTreeCost
        Frm.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Frm.ShowDialog()

        ' ReturnedNo 0 means no cost center was chosen.
        If Frm.ReturnedNo = 0 Then Exit Sub
        EsalTreeCostID_da.Text = Frm.ReturnedNo
        EsalTreeCostName_da.Text = Frm.ReturnedName
        End Using
    End Sub

    Private Sub EsalTreeCostName_da_KeyDown(sender As Object, e As KeyEventArgs) Handles EsalTreeCostName_da.KeyDown
        ' Enter opens the picker only while the field is empty, and Up or Down open it always. And
        ' and Or evaluate both sides, and And binds tighter, so the test reads (Enter and empty)
        ' or Up or Down.
        If ((e.KeyCode = Keys.Enter) And (EsalTreeCostName_da.Text.Trim = "")) Or
            e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EsalTreeCostName_da_ButtonClick(Nothing, Nothing)
            Exit Sub
        End If

        ' Clearing requires an editable field, and Back or Delete ends the handler even in
        ' Standard style, where the key is left to edit the text.
        If (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso EsalTreeCostName_da.ReadOnly = False Then
            If EsalTreeCostName_da.Properties.TextEditStyle <> TextEditStyles.Standard Then
                EsalTreeCostName_da.Text = ""
                EsalTreeCostID_da.Text = ""
            End If
            Exit Sub
        End If
    End Sub

    Private Sub EsalTreeCostName_da_Click(sender As Object, e As EventArgs) Handles EsalTreeCostName_da.Click
        ' Pairs with MarkDeleteButtonClick in the ButtonClick handler, so a click that came from
        ' the delete button does not reopen the picker right after clearing.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        ' In Standard style a click only places the caret; in other styles any click on the editor
        ' opens the picker.
        If EsalTreeCostName_da.Properties.TextEditStyle <> TextEditStyles.Standard Then EsalTreeCostName_da_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Same picker flow as EsalTreeCostName_da_ButtonClick, writing to the EsalHajezTreeCost ID and
    ''' name pair.
    ''' </summary>
    Private Sub EsalHajezTreeCostName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EsalHajezTreeCostName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EsalHajezTreeCostName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If EsalHajezTreeCostName.ReadOnly = True Then Exit Sub

        Using Frm As New FrmTreeCost
        Frm.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Frm.ShowDialog()

        If Frm.ReturnedNo = 0 Then Exit Sub
        EsalHajezTreeCostID.Text = Frm.ReturnedNo
        EsalHajezTreeCostName.Text = Frm.ReturnedName
        End Using
    End Sub

    ''' <summary>
    ''' Same keys as the line-group cost center: Enter on empty, Up and Down open the picker, and
    ''' Back and Delete clear both editors.
    ''' </summary>
    Private Sub EsalHajezTreeCostName_KeyDown(sender As Object, e As KeyEventArgs) Handles EsalHajezTreeCostName.KeyDown
        If ((e.KeyCode = Keys.Enter) And (EsalHajezTreeCostName.Text.Trim = "")) Or
            e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EsalHajezTreeCostName_ButtonClick(Nothing, Nothing)
            Exit Sub
        End If

        If (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso EsalHajezTreeCostName.ReadOnly = False Then
            If EsalHajezTreeCostName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                EsalHajezTreeCostName.Text = ""
                EsalHajezTreeCostID.Text = ""
            End If
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Skips the picker after a marked delete press, otherwise opens it unless the style is
    ''' Standard.
    ''' </summary>
    Private Sub EsalHajezTreeCostName_Click(sender As Object, e As EventArgs) Handles EsalHajezTreeCostName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If EsalHajezTreeCostName.Properties.TextEditStyle <> TextEditStyles.Standard Then EsalHajezTreeCostName_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Currency picker for the EsalHajez fields. The query aliases its columns to i, no and name
    ''' for FrmSearch's grid.
    ''' </summary>
    Private Sub EsalHajezCurrName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EsalHajezCurrName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EsalHajezCurrName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If EsalHajezCurrName.ReadOnly = True Then Exit Sub

        Dim Frm As New FrmSearch
        ' Del<>1 also drops rows whose Del is NULL, because a comparison with NULL is not true in
        ' SQL.
        Frm.Query = "SELECT CurrID AS i, CurrID AS no, CurrName AS name FROM TblCurrency WHERE Del<>1"
        Frm.GridView1.Columns.ColumnByName("colName").Caption = "العـمـلــة"
        Frm.ShowDialog()

        ' The dialog is not wrapped in Using here, and ReturnedNo 0 again means no choice.
        If Frm.ReturnedNo = 0 Then Exit Sub
        EsalHajezCurrID.Text = Frm.ReturnedNo
        EsalHajezCurrName.Text = Frm.ReturnedName
    End Sub

    ''' <summary>
    ''' Unlike the cost center fields, Enter does not open this picker; only Up and Down do.
    ''' </summary>
    Private Sub EsalHajezCurrName_KeyDown(sender As Object, e As KeyEventArgs) Handles EsalHajezCurrName.KeyDown
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EsalHajezCurrName_ButtonClick(Nothing, Nothing)
            Exit Sub
        End If

        If (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso EsalHajezCurrName.ReadOnly = False Then
            If EsalHajezCurrName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                EsalHajezCurrID.Text = ""
                EsalHajezCurrName.Text = ""
            End If
            Exit Sub
        End If
    End Sub

    Private Sub EsalHajezCurrName_Click(sender As Object, e As EventArgs) Handles EsalHajezCurrName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If EsalHajezCurrName.Properties.TextEditStyle <> TextEditStyles.Standard Then EsalHajezCurrName_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' A currency other than SysCurrID shades the name editor dark gray. For example, with
    ''' SysCurrID 1, ID 3 is shaded and ID 1 or blank is not. In the Else branch the local BackColor
    ''' is still the default empty Color when it is passed.
    ''' </summary>
    Private Sub EsalHajezCurrID_TextChanged(sender As Object, e As EventArgs) Handles EsalHajezCurrID.TextChanged
        Dim BackColor As Color
        If OBJ.ToDec(EsalHajezCurrID.Text, Nothing) <> 0 AndAlso OBJ.ToDec(EsalHajezCurrID.Text, Nothing) <> SysCurrID Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(EsalHajezCurrName, Color.DarkGray)
        Else
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(EsalHajezCurrName, BackColor)
        End If
        If OBJ.ToDec(EsalHajezCurrID.Text, Nothing) = 0 Then BackColor = EsalHajezCurrName.BackColor
    End Sub

    Private Sub WelvezoHajezType_KeyDown(sender As Object, e As KeyEventArgs) Handles WelvezoHajezType.KeyDown
        ' Delete leaves no hajez type selected (index -1).
        If e.KeyCode = Keys.Delete Then WelvezoHajezType.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' Currency picker for the Qaid fields. It also shows each currency's cost price (Col5) and
    ''' exchange rate (Col6), both pinned to the right edge of the grid.
    ''' </summary>
    Private Sub QaidCurrName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles QaidCurrName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            QaidCurrName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If QaidCurrName.ReadOnly = True Then Exit Sub

        Dim Frm As New FrmSearch
        ' Col5 and Col6 only appear because their grid columns are made visible below; FrmSearch
        ' would otherwise hide them.
        Frm.Query = "SELECT CurrID AS i, CurrID AS no, CurrName AS name, CurrCost AS Col5, CurrSarf AS Col6 FROM TblCurrency WHERE Del<>1"
        Frm.GridView1.Columns.ColumnByName("colName").Caption = "العـمـلــة"
        Frm.GridView1.Columns.ColumnByName("colCol5").Visible = True
        Frm.GridView1.Columns.ColumnByName("colCol5").Caption = "سعر التكلفة"
        Frm.GridView1.Columns.ColumnByName("colCol5").Width = 80
        Frm.GridView1.Columns.ColumnByName("colCol6").Visible = True
        Frm.GridView1.Columns.ColumnByName("colCol6").Caption = "سعر الصرف"
        Frm.GridView1.Columns.ColumnByName("colCol6").Width = 80
        Frm.GridView1.Columns.ColumnByName("colCol6").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right

        Frm.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right


        Frm.ShowDialog()

        If Frm.ReturnedNo = 0 Then Exit Sub
        QaidCurrID.Text = Frm.ReturnedNo
        QaidCurrName.Text = Frm.ReturnedName
    End Sub

    ''' <summary>
    ''' Up and Down open the currency picker, and Back and Delete clear ID and name when the editor
    ''' is editable and not in Standard style.
    ''' </summary>
    Private Sub QaidCurrName_KeyDown(sender As Object, e As KeyEventArgs) Handles QaidCurrName.KeyDown
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            QaidCurrName_ButtonClick(Nothing, Nothing)
            Exit Sub
        End If

        If (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso QaidCurrName.ReadOnly = False Then
            If QaidCurrName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                QaidCurrID.Text = ""
                QaidCurrName.Text = ""
            End If
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Skips the picker after a marked delete press, otherwise opens it unless the style is
    ''' Standard.
    ''' </summary>
    Private Sub QaidCurrName_Click(sender As Object, e As EventArgs) Handles QaidCurrName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If QaidCurrName.Properties.TextEditStyle <> TextEditStyles.Standard Then QaidCurrName_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Same shading rule as EsalHajezCurrID_TextChanged: any currency other than SysCurrID is dark
    ''' gray, and otherwise the default empty Color is applied.
    ''' </summary>
    Private Sub QaidCurrID_TextChanged(sender As Object, e As EventArgs) Handles QaidCurrID.TextChanged
        Dim backColor As Color

        If OBJ.ToDec(QaidCurrID.Text, Nothing) <> 0 AndAlso OBJ.ToDec(QaidCurrID.Text, Nothing) <> SysCurrID Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(QaidCurrName, Color.DarkGray)

        Else
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(QaidCurrName, backColor)
        End If

        If OBJ.ToDec(QaidCurrID.Text, Nothing) = 0 Then backColor = QaidCurrName.BackColor

    End Sub

    ''' <summary>
    ''' Cost center picker for the Qaid fields, disposing the dialog through Using.
    ''' </summary>
    Private Sub QaidTreeCostName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles QaidTreeCostName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            QaidTreeCostName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If QaidTreeCostName.ReadOnly = True Then Exit Sub

        Using Frm As New FrmTreeCost
        Frm.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Frm.ShowDialog()

        If Frm.ReturnedNo = 0 Then Exit Sub
        QaidTreeCostID.Text = Frm.ReturnedNo
        QaidTreeCostName.Text = Frm.ReturnedName
        End Using
    End Sub

    ''' <summary>
    ''' Enter on an empty field, Up or Down open the picker, and Back or Delete clear both Qaid cost
    ''' center editors.
    ''' </summary>
    Private Sub QaidTreeCostName_KeyDown(sender As Object, e As KeyEventArgs) Handles QaidTreeCostName.KeyDown
        If ((e.KeyCode = Keys.Enter) And (QaidTreeCostName.Text.Trim = "")) Or
            e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            QaidTreeCostName_ButtonClick(Nothing, Nothing)
            Exit Sub
        End If

        If (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso QaidTreeCostName.ReadOnly = False Then
            If QaidTreeCostName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                QaidTreeCostName.Text = ""
                QaidTreeCostID.Text = ""
            End If
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Skips the picker after a marked delete press, otherwise opens it unless the style is
    ''' Standard.
    ''' </summary>
    Private Sub QaidTreeCostName_Click(sender As Object, e As EventArgs) Handles QaidTreeCostName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If QaidTreeCostName.Properties.TextEditStyle <> TextEditStyles.Standard Then QaidTreeCostName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub FatoraSarType_KeyDown(sender As Object, e As KeyEventArgs) Handles FatoraSarType.KeyDown
        ' Delete resets to the first item (index 0), not to no selection, so some type always
        ' stays chosen.
        If e.KeyCode = Keys.Delete Then FatoraSarType.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Links a selected item category to the current sheet and records the action in user history.
    ''' The grid is reloaded, and the sheet's item-group switch may be turned on.
    ''' </summary>
    Private Sub BtnAddItemGroup_Click(sender As System.Object, e As System.EventArgs) Handles BtnAddItemGroup.Click
        Try
            ' A sheet must be loaded first because its ID is part of the link row.
            If OBJ.ToDec(SheetID.Text, Nothing) = 0 Then
                DevExpress.XtraEditors.XtraMessageBox.Show("يجب إختيار دفتر أولاً", "الإضافة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            Dim SelectionResult = FrmItemCategoryTreeSelector.SelectCategory(Me, OBJ.SQLconn.ConnectionString,
                Nothing,
                False,
                "Sheets",
                False,
                0)
            ' Cancelling the selector or returning a non-positive CategoryID adds nothing.
            If Not SelectionResult.WasSelected Then Exit Sub

            Dim CategoryPath = SelectionResult.DisplayPath
            Dim CategoryID = SelectionResult.CategoryID
            If CategoryID <= 0 Then Exit Sub

            ' Both flags are taken before the save, because FillGridItemGroup changes
            ' GridView2.RowCount.
            Dim ShouldAutoEnableFatoraItemGroupSheet = Not AllowFatoraItemGroupSheet.IsOn
            Dim IsFirstCategory = GridView2.RowCount = 0
            ' The where clause and the field values name the same sheet and category pair, so
            ' ReplaceFieldRow works on one link row per pair.
            Dim whereClause = "SheetID=" & OBJ.ToDec(SheetID.Text, Nothing) & " AND ItemCategoryID=" & CategoryID
            Dim fieldValues As New Dictionary(Of String, Object) From {
                {"SheetID", OBJ.ToDec(SheetID.Text, Nothing)},
                {"ItemCategoryID", CategoryID}
            }
            ERR = OBJ.ReplaceFieldRow("TblItemCategoryAndSheet", whereClause, fieldValues)
            ' A non-empty ERR string marks a failed save; user history and the grid refresh are
            ' then skipped.
            If ERR.Trim <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure(
                        "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                        "لم يتم حفظ السجل بشكل صحيح" & ControlChars.NewLine & ERR,
                        "FrmSheet.BtnAddItemGroup_Click",
                        Me,
                        MessageBoxIcon.Error)
                Exit Sub
            End If

            ' History is written only after a successful save, naming the category path and the
            ' sheet.
            SetUserHistory(0, 0, "إضافة فئة أصناف إلى دفتر", "إضافة الفئة [ " & CategoryPath & " ]  إلى الدفتر [ " & SheetName.Text.Trim & " ]  عند الساعة: " & Now & " ")

            FillGridItemGroup()
            ' The switch is turned on only when it was off, the grid was empty before the save,
            ' and the reloaded grid now has rows. For example, off with 0 rows then 1 row turns it
            ' on, while a grid that already had 2 rows leaves it off.
            If ShouldAutoEnableFatoraItemGroupSheet AndAlso IsFirstCategory AndAlso GridView2.RowCount > 0 Then
                AllowFatoraItemGroupSheet.IsOn = True
            End If
        Catch ex As Exception
            ' Any exception in the selector, save or refresh is reported as a warning, and the
            ' form stays open.
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                ex,
                "FrmSheet.BtnAddItemGroup_Click",
                Me,
                ex.Message,
                MessageBoxIcon.Warning,
                "")
        End Try
    End Sub
End Class
