' Handles the lookup fields on the sheet form. These are store, currency, cost centre, sales-rep
' account, production store, voucher currency and voucher account boxes. Each name box opens a
' modal search dialog from its button, a click or certain keys, and writes the chosen ID into a
' paired ID box and the chosen name into itself. The delete button is routed to the KeyDown
' handler as a Delete key, so clearing rules live in one place per field. Currency ID changes
' re-shade the name box, and two double-click handlers read percentage or value input from an
' input box.
Imports DevExpress.Skins
Imports DevExpress.XtraEditors
Imports Newtonsoft.Json

Imports System.Web
Imports ZaldaTor.Core

Partial Public Class FrmSheet
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The delete button is handled before anything else and returns early. Any other button opens
    ''' FrmSearch over TblStore, which returns the selected row's ID and name.
    ''' </summary>
    Private Sub StoreName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles FatoraStoreName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ' A synthetic Delete key makes the clear go through the same ReadOnly and
            ' TextEditStyle checks as a real key press, instead of repeating them here.
            StoreName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If

        If Not FatoraStoreName.ReadOnly Then
            Dim xFrmSearch As New FrmSearch
            xFrmSearch.Query = "SELECT StoreID AS i, StoreID AS no, StoreName AS name FROM TblStore "
            xFrmSearch.GridView1.Columns.ColumnByName("colName").Caption = "اسم المخـزن"
            xFrmSearch.ShowDialog()
            ' A ReturnedNo of 0 is taken as no selection, so the current ID and name are kept as
            ' they were.
            If xFrmSearch.ReturnedNo <> 0 Then
                ' The numeric ID goes into the text box through VB's implicit number-to-string
                ' conversion.
                FatoraStoreID.Text = xFrmSearch.ReturnedNo
                FatoraStoreName.Text = xFrmSearch.ReturnedName
            End If
        End If
    End Sub

    Private Sub StoreName_KeyDown(sender As Object, e As KeyEventArgs) Handles FatoraStoreName.KeyDown
        ' And and Or do not short-circuit, so Text.Trim runs for every key. Enter opens the search
        ' only when the box is blank, while Up and Down always open it.
        If (e.KeyCode = Keys.Enter And FatoraStoreName.Text.Trim = "") _
            Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            ' ButtonClick is called with Nothing arguments, and its own ReadOnly check still
            ' decides whether the dialog appears.
            StoreName_ButtonClick(Nothing, Nothing) : Exit Sub
        End If
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If Not FatoraStoreName.ReadOnly Then
                ' Clearing happens only when the editor is not in Standard style. In Standard
                ' style Backspace and Delete are left to edit the typed text normally.
                If FatoraStoreName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                    ' The ID and the name are blanked together so the pair never points at
                    ' different records.
                    FatoraStoreID.Text = "" : FatoraStoreName.Text = ""
                End If
            End If
        End If
    End Sub

    Private Sub StoreName_Click(sender As Object, e As EventArgs) Handles FatoraStoreName.Click
        ' The handler stops here when the helper reports that this click belongs to a
        ' delete-button press marked in ButtonClick, so that press does not also open the search.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        ' Clicking opens the search only in non-Standard styles, where the box acts as a picker
        ' rather than a typing field.
        If FatoraStoreName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            StoreName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub FatoraCurrName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles FatoraCurrName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            FatoraCurrName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If

        If Not FatoraCurrName.ReadOnly Then
            Dim xFrmSearch As New FrmSearch
            ' Rows with Del equal to 1 are left out, so deleted currencies cannot be picked.
            xFrmSearch.Query = "SELECT CurrID AS i, CurrID AS no, CurrName AS name FROM TblCurrency WHERE Del<>1"
            xFrmSearch.GridView1.Columns.ColumnByName("colName").Caption = "العـمـلــة"
            xFrmSearch.ShowDialog()
            If xFrmSearch.ReturnedNo <> 0 Then
                FatoraCurrID.Text = xFrmSearch.ReturnedNo
                FatoraCurrName.Text = xFrmSearch.ReturnedName
            End If
        End If
    End Sub

    Private Sub FatoraCurrName_KeyDown(sender As Object, e As KeyEventArgs) Handles FatoraCurrName.KeyDown
        ' Unlike the store field, Enter on an empty box does not open the currency search. Only Up
        ' and Down do.
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            FatoraCurrName_ButtonClick(Nothing, Nothing) : Exit Sub
        End If
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If Not FatoraCurrName.ReadOnly Then
                If FatoraCurrName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                    FatoraCurrID.Text = "" : FatoraCurrName.Text = ""
                End If
            End If
        End If
    End Sub

    Private Sub FatoraCurrName_Click(sender As Object, e As EventArgs) Handles FatoraCurrName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If FatoraCurrName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            FatoraCurrName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The name box is shaded DarkGray when the currency ID is non-zero and differs from SysCurrID.
    ''' For example, with SysCurrID 1, an ID of 2 shades it, while 1 or 0 do not.
    ''' </summary>
    Private Sub FatoraCurrID_TextChanged(sender As Object, e As EventArgs) Handles FatoraCurrID.TextChanged
        Dim xBack As Color
        If OBJ.ToDec(FatoraCurrID.Text, Nothing) <> 0 AndAlso OBJ.ToDec(FatoraCurrID.Text, Nothing) <> SysCurrID Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(FatoraCurrName, Color.DarkGray)
        Else
            ' xBack is a local declared without a value, so this call always receives the default
            ' Color structure.
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(FatoraCurrName, xBack)
        End If
        If OBJ.ToDec(FatoraCurrID.Text, Nothing) = 0 Then xBack = FatoraCurrName.BackColor
    End Sub

    ''' <summary>
    ''' Asks for a price-increase percentage over the sale-price type shown in FatoraSarType and
    ''' stores the result on this control.
    ''' </summary>
    Private Sub FatoraAddSarNisba_DoubleClick(sender As Object, e As EventArgs) Handles FatoraAddSarNisba.DoubleClick
        Dim xSarNisba As Double = 0
        xSarNisba = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال نسـبـة الزيـادة عـلى سـعر البيع [" & FatoraSarType.Text & "] ...", "نسبة زيادة السعر", ""), Nothing)

        ' Input between -1 and 1 is read as a fraction and scaled to a percentage: 0.15 becomes
        ' 15, while 15 stays 15. This also means 0.5 becomes 50, not half a percent.
        If Math.Abs(xSarNisba) < 1 Then xSarNisba *= 100

        ' Tag keeps the numeric percentage for calculations, while Text holds the display form.
        ' For example, input 0.15 gives Tag 15 and Text "15 %".
        FatoraAddSarNisba.Tag = xSarNisba
        FatoraAddSarNisba.Text = xSarNisba & " %"
    End Sub

    Private Sub FatoraTreeCostName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles FatoraTreeCostName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            FatoraTreeCostName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If

        If Not FatoraTreeCostName.ReadOnly Then
            ' A new cost-centre tree dialog is built on each press and shown as a fixed tool
            ' window.
            Dim xFrmTreeCost As New FrmTreeCost
            xFrmTreeCost.FormBorderStyle = FormBorderStyle.FixedToolWindow
            xFrmTreeCost.ShowDialog()
            ' As with the search dialogs, a ReturnedNo of 0 means nothing was chosen and both
            ' boxes stay unchanged.
            If xFrmTreeCost.ReturnedNo <> 0 Then
                FatoraTreeCostID.Text = xFrmTreeCost.ReturnedNo
                FatoraTreeCostName.Text = xFrmTreeCost.ReturnedName
            End If
        End If
    End Sub

    Private Sub FatoraTreeCostName_KeyDown(sender As Object, e As KeyEventArgs) Handles FatoraTreeCostName.KeyDown
        If (e.KeyCode = Keys.Enter And FatoraTreeCostName.Text.Trim = "") _
            Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            FatoraTreeCostName_ButtonClick(Nothing, Nothing) : Exit Sub
        End If
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If Not FatoraTreeCostName.ReadOnly Then
                If FatoraTreeCostName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                    FatoraTreeCostName.Text = "" : FatoraTreeCostID.Text = ""
                End If
            End If
        End If
    End Sub

    Private Sub FatoraTreeCostName_Click(sender As Object, e As EventArgs) Handles FatoraTreeCostName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If FatoraTreeCostName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            FatoraTreeCostName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub FatoraTreeName_Mandob_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles FatoraTreeName_Mandob.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            FatoraTreeName_Mandob_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If

        ' Read-only stops the lookup here. The delete-button path above has already handed off to
        ' KeyDown, which makes its own ReadOnly check.
        If FatoraTreeName_Mandob.ReadOnly Then Exit Sub
        Dim xFrmSearchTree As New FrmSearchTree
        ' The tree search is limited to direct children of TreeDr's TreeID_Mandob node. The value
        ' is passed through ToDec before being concatenated into the SQL condition.
        xFrmSearchTree.SQLConditional = "WHERE TreeParentID=" & OBJ.ToDec(TreeDr("TreeID_Mandob"), Nothing)
        xFrmSearchTree.ChildOnly = False
        ' When the program row's TreeType is 1, results are grouped by the tree type column.
        If ProgDr("TreeType") = 1 Then xFrmSearchTree.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        xFrmSearchTree.ShowDialog()
        If xFrmSearchTree.TreeID <> 0 Then
            FatoraTreeID_Mandob.Text = xFrmSearchTree.TreeID
            FatoraTreeName_Mandob.Text = xFrmSearchTree.TreeName
        End If
    End Sub

    Private Sub FatoraTreeName_Mandob_KeyDown(sender As Object, e As KeyEventArgs) Handles FatoraTreeName_Mandob.KeyDown
        If (e.KeyCode = Keys.Enter And FatoraTreeName_Mandob.Text.Trim = "") _
            Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            FatoraTreeName_Mandob_ButtonClick(Nothing, Nothing) : Exit Sub
        End If
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' Both conditions are combined with AndAlso, so the style check is skipped when the
            ' box is read-only.
            If Not FatoraTreeName_Mandob.ReadOnly AndAlso FatoraTreeName_Mandob.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                FatoraTreeName_Mandob.Text = "" : FatoraTreeID_Mandob.Text = ""
            End If
        End If
    End Sub

    Private Sub FatoraTreeName_Mandob_Click(sender As Object, e As EventArgs) Handles FatoraTreeName_Mandob.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If FatoraTreeName_Mandob.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            FatoraTreeName_Mandob_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Input containing "%" is stored as a percentage and any other input as a plain amount. An
    ''' empty entry clears the field, and a Nothing result leaves it unchanged.
    ''' </summary>
    Private Sub FatoraMandobSarNisba_DoubleClick(sender As Object, e As EventArgs) Handles FatoraMandobSarNisba.DoubleClick
        Dim xText As String = ""
        xText = XtraInputBox.Show("الـرجـاء إدخـال نسـبـة أو قيمة ...", "نسبة المندوب", "")
        If Not IsNothing(xText) AndAlso xText = "" Then
            FatoraMandobSarNisba.Text = "" : Exit Sub
        End If
        If Not IsNothing(xText) Then
            If xText.Contains("%") Then
                ' Only the text before the first "%" is converted with the n1 format and then
                ' followed by " %". For example, "5%" splits to "5" before conversion.
                FatoraMandobSarNisba.Text = OBJ.ToDec(xText.Split("%"c)(0), "n1") & " %"
            Else
                ' Input without a percent sign is converted with the n3 format and stored as an
                ' amount.
                FatoraMandobSarNisba.Text = OBJ.ToDec(xText, "n3")
            End If
        End If
    End Sub

    Private Sub FatoraEntajStoreName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles FatoraEntajStoreName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            FatoraEntajStoreName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If

        ' This search uses the same store query as the store field. Only the column caption
        ' differs, marking it as the finished-production store.
        If Not FatoraEntajStoreName.ReadOnly Then
            Dim xText As String = FatoraEntajStoreName.Text.Trim
            Dim xFrmSearch As New FrmSearch
            xFrmSearch.Query = "SELECT StoreID AS i, StoreID AS no, StoreName AS name FROM TblStore "
            xFrmSearch.GridView1.Columns.ColumnByName("colName").Caption = "اسم مخزن الإنتاج التام"
            xFrmSearch.ShowDialog()
            If xFrmSearch.ReturnedNo <> 0 Then
                FatoraEntajStoreID.Text = xFrmSearch.ReturnedNo
                FatoraEntajStoreName.Text = xFrmSearch.ReturnedName
            End If
        End If
    End Sub

    Private Sub FatoraEntajStoreName_KeyDown(sender As Object, e As KeyEventArgs) Handles FatoraEntajStoreName.KeyDown
        If (e.KeyCode = Keys.Enter And FatoraEntajStoreName.Text.Trim = "") _
            Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            FatoraEntajStoreName_ButtonClick(Nothing, Nothing) : Exit Sub
        End If
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' The production store can be cleared from keys or the delete button only while
            ' GridView1 has no rows. Picking a new store through the search button is not limited
            ' by row count.
            If Not FatoraEntajStoreName.ReadOnly AndAlso GridView1.RowCount <= 0 Then
                If FatoraEntajStoreName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                    FatoraEntajStoreID.Text = "" : FatoraEntajStoreName.Text = ""
                End If
            End If
        End If
    End Sub

    Private Sub FatoraEntajStoreName_Click(sender As Object, e As EventArgs) Handles FatoraEntajStoreName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If FatoraEntajStoreName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            FatoraEntajStoreName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub EsalCurrName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EsalCurrName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EsalCurrName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If

        If Not EsalCurrName.ReadOnly Then
            Dim xFrmSearch As New FrmSearch
            ' The voucher currency lookup uses the same non-deleted currency query as the invoice
            ' currency.
            xFrmSearch.Query = "SELECT CurrID AS i, CurrID AS no, CurrName AS name FROM TblCurrency WHERE Del<>1"
            xFrmSearch.GridView1.Columns.ColumnByName("colName").Caption = "العـمـلــة"
            xFrmSearch.ShowDialog()
            If xFrmSearch.ReturnedNo <> 0 Then
                EsalCurrID.Text = xFrmSearch.ReturnedNo
                EsalCurrName.Text = xFrmSearch.ReturnedName
            End If
        End If
    End Sub

    Private Sub EsalCurrName_KeyDown(sender As Object, e As KeyEventArgs) Handles EsalCurrName.KeyDown
        ' Only Up and Down open the search here. Enter on an empty box does nothing, as in the
        ' invoice currency field.
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EsalCurrName_ButtonClick(Nothing, Nothing) : Exit Sub
        End If
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If Not EsalCurrName.ReadOnly Then
                If EsalCurrName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                    EsalCurrID.Text = "" : EsalCurrName.Text = ""
                End If
            End If
        End If
    End Sub

    Private Sub EsalCurrName_Click(sender As Object, e As EventArgs) Handles EsalCurrName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If EsalCurrName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            EsalCurrName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Applies the same shading rule as the invoice currency. A non-zero ID other than SysCurrID
    ''' turns EsalCurrName DarkGray; otherwise the uncoloured default is passed.
    ''' </summary>
    Private Sub EsalCurrID_TextChanged(sender As Object, e As EventArgs) Handles EsalCurrID.TextChanged
        Dim xBack As Color
        If OBJ.ToDec(EsalCurrID.Text, Nothing) <> 0 AndAlso OBJ.ToDec(EsalCurrID.Text, Nothing) <> SysCurrID Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(EsalCurrName, Color.DarkGray)
        Else
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(EsalCurrName, xBack)
        End If
        If OBJ.ToDec(EsalCurrID.Text, Nothing) = 0 Then xBack = EsalCurrName.BackColor
    End Sub

    Private Sub EsalTreeCostName_ma_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EsalTreeCostName_ma.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EsalTreeCostName_ma_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If

        ' Opens the cost-centre tree dialog for the _ma side of the voucher. The selection fills
        ' EsalTreeCostID_ma and EsalTreeCostName_ma.
        If Not EsalTreeCostName_ma.ReadOnly Then
            Dim xFrmTreeCost As New FrmTreeCost
            xFrmTreeCost.FormBorderStyle = FormBorderStyle.FixedToolWindow
            xFrmTreeCost.ShowDialog()
            If xFrmTreeCost.ReturnedNo <> 0 Then
                EsalTreeCostID_ma.Text = xFrmTreeCost.ReturnedNo
                EsalTreeCostName_ma.Text = xFrmTreeCost.ReturnedName
            End If
        End If
    End Sub

    Private Sub EsalTreeCostName_ma_KeyDown(sender As Object, e As KeyEventArgs) Handles EsalTreeCostName_ma.KeyDown
        If (e.KeyCode = Keys.Enter And EsalTreeCostName_ma.Text.Trim = "") _
            Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EsalTreeCostName_ma_ButtonClick(Nothing, Nothing) : Exit Sub
        End If
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If Not EsalTreeCostName_ma.ReadOnly Then
                If EsalTreeCostName_ma.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                    EsalTreeCostName_ma.Text = "" : EsalTreeCostID_ma.Text = ""
                End If
            End If
        End If
    End Sub

    Private Sub EsalTreeCostName_ma_Click(sender As Object, e As EventArgs) Handles EsalTreeCostName_ma.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If EsalTreeCostName_ma.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            EsalTreeCostName_ma_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' One handler serves four combos. Each combo finds its ID box by name as "EsalTreeID_" plus
    ''' its Tag, searching nested controls, so a Tag of "ma2" targets EsalTreeID_ma2.
    ''' </summary>
    Private Sub EsalTreeName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EsalTreeName_ma.ButtonClick, EsalTreeName_da.ButtonClick, EsalTreeName_ma2.ButtonClick, EsalTreeName_da2.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EsalTreeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If

        ' sender is expected to be one of the four ComboBoxEdit controls listed in Handles, since
        ' its Tag is read directly below.
        Dim xCbo As DevExpress.XtraEditors.ComboBoxEdit = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        Dim xTxt As DevExpress.XtraEditors.TextEdit = Nothing
        Dim xCont() As Control = Nothing
        xCont = Me.Controls.Find("EsalTreeID_" & xCbo.Tag, True)
        ' If no control with that name exists, or it is not a TextEdit, xTxt stays Nothing and the
        ' search is never opened.
        If xCont.Length > 0 AndAlso TypeOf xCont(0) Is DevExpress.XtraEditors.TextEdit Then
            xTxt = xCont(0)
        End If

        If Not IsNothing(xTxt) Then
            Dim xFrmSearchTree As New FrmSearchTree

            ' Each tree row gets a parent label made of the parent's number and name joined with
            ' "-". A row with no parent falls back to its own TreeName through ISNULL.
            xFrmSearchTree.SQLQuery = "SELECT *, ISNULL( (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeParentID), TreeName) AS TreeParentName FROM TblTree a WHERE TreeID=TreeID "
            xFrmSearchTree.ChildOnly = False
            If ProgDr("TreeType") = 1 Then xFrmSearchTree.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
            xFrmSearchTree.ShowDialog()
            ' A TreeID of 0 means the dialog closed without a choice, so the combo and its ID box
            ' keep their values.
            If xFrmSearchTree.TreeID <> 0 Then
                xTxt.Text = xFrmSearchTree.TreeID
                xCbo.Text = xFrmSearchTree.TreeName
            End If
        End If
    End Sub

    ''' <summary>
    ''' This KeyDown only clears. Unlike the single-field handlers it opens no search on Up, Down or
    ''' Enter and does not check ReadOnly.
    ''' </summary>
    Private Sub EsalTreeName_KeyDown(sender As Object, e As KeyEventArgs) Handles EsalTreeName_ma.KeyDown, EsalTreeName_da.KeyDown, EsalTreeName_ma2.KeyDown, EsalTreeName_da2.KeyDown
        Dim xCbo As DevExpress.XtraEditors.ComboBoxEdit = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        Dim xTxt As DevExpress.XtraEditors.TextEdit = Nothing
        Dim xCont() As Control = Nothing
        ' The ID box is found with the same Tag-based naming as in ButtonClick, so the combo and
        ' ID box pairs stay consistent across both handlers.
        xCont = Me.Controls.Find("EsalTreeID_" & xCbo.Tag, True)
        If xCont.Length > 0 AndAlso TypeOf xCont(0) Is DevExpress.XtraEditors.TextEdit Then
            xTxt = xCont(0)
        End If

        If Not IsNothing(xTxt) Then
            If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
                If xCbo.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                    xCbo.Text = "" : xTxt.Text = ""
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Serves the fixed-account and line-group buttons of a voucher. Only the ID box is written
    ''' here; the name boxes are not set in this method.
    ''' </summary>
    Private Sub VoucherAccountButton(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) _
        Handles VoucherFixedAccount.ButtonClick, VoucherLineGroup.ButtonClick
        ' The buttons do nothing unless DocumentType holds 25, read through ToDec and CLng.
        If CLng(OBJ.ToDec(DocumentType.Text, Nothing)) <> 25 Then Exit Sub

        Dim xingFixedAccount As Boolean = sender Is VoucherFixedAccount
        ' The fixed-account button targets EsalTreeID_ma, and the line-group button targets
        ' EsalTreeID_da.
        Dim xTargetEdit As DevExpress.XtraEditors.TextEdit = If(xingFixedAccount, EsalTreeID_ma, EsalTreeID_da)

        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            ' The delete button clears only the target ID box and then runs
            ' SyncVoucherAccountEditors.
            xTargetEdit.Text = ""
            SyncVoucherAccountEditors()
            Exit Sub
        End If

        Using frm As New FrmSearchTree
            ' The fixed account must be a leaf in the tree, while the line group is restricted to
            ' account groups. The three dialog flags are set as opposites for the two buttons.
            frm.RequireLeafAccount = xingFixedAccount
            frm.ChildOnly = xingFixedAccount
            frm.AccountGroupsOnly = Not xingFixedAccount
            ' Only the line-group search gets an explicit "WHERE 1=1" condition. The fixed-account
            ' search keeps the dialog's default condition.
            If Not xingFixedAccount Then frm.SQLConditional = "WHERE 1=1"

            frm.ShowDialog(Me)

            ' A TreeID of zero or less leaves the target box as it was and skips the sync step.
            If frm.TreeID <= 0 Then Exit Sub

            ' The Using block disposes the dialog once the ID has been copied.
            xTargetEdit.Text = frm.TreeID.ToString()
        End Using

        SyncVoucherAccountEditors()
    End Sub

End Class
