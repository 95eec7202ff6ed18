' Handles the two link pickers on the invoice form that tie the current document to another
' document from a chosen book. It also handles a quick-add item button, the empty-grid watermark
' and the title double-click reset. Each picker narrows books (TblSheet rows) by document type,
' branch scope and the user's group, then lets the user pick a document. It copies that document's
' header into PanelTop and then puts back the current document's own number, date, QaidID and save
' time. Each type combo's change handler clears its link fields, so a type must be restored before
' its link values. Link changes on a document that already has an ID are written to user history.
Imports DevExpress.Data
Imports DevExpress.Office.Utils
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Filtering.Templates
Imports DevExpress.XtraEditors.Mask
Imports Newtonsoft.Json
Imports ZaldaTor
Imports ZaldaTor.Core
Imports TelvaBex.FrmCustomersScreen
Partial Public Class FrmFatora
    Inherits XtraForm

    ''' <summary>
    ''' Opens the link picker for FatoraGarmetraPayShraName. A press on the editor's delete button
    ''' is sent to the KeyDown handler as a Delete key, which clears the link fields. The press is
    ''' also flagged so the Click that follows does not reopen this picker.
    ''' </summary>
    Private Sub FatoraGarmetraPayShraName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles FatoraGarmetraPayShraName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            FatoraGarmetraPayShraName_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        ' Captured before anything changes, so the history note can show the old link next to the
        ' new one.
        Dim TempOldFatoraPayShraName As String = FatoraGarmetraPayShraName.Text.Trim
        Dim TempDocumentType_Sheet As Integer = 0
        Dim Tempno As Integer = 0
        ' The type combo picks the book document type: index 0 gives 17 and index 1 gives 18. Any
        ' other index leaves Tempno at 0, so the book query then looks for books of type 0.
        If FatoraGarmetraPayShraType.SelectedIndex = 0 Then
            Tempno = "17"
        ElseIf FatoraGarmetraPayShraType.SelectedIndex = 1 Then
            Tempno = "18"
        End If
        Dim DT As New DataTable

        If FormType_Number <> 0 Then
            ' Books are limited to the branch scope. For a non-zero User they are also limited to
            ' the sheets granted to that user's group.
            Dim SheetBookCondition As String = VelratoBranchScope.BookCondition("BranchID")
            If OBJ.ToDec(User) <> 0 Then
                SheetBookCondition = SheetBookCondition & " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & OBJ.ToDec(User) & "))"
            End If
            DT = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND DocumentType=" & Tempno & SheetBookCondition)
            If IsNothing(DT) OrElse DT.Rows.Count = 0 Then
                XtraMessageBox.Show("لا يـوجد دفـاتر لإختيـارها, يجـب إنشاء دفاتـر أولا", "رسـالة", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
                Exit Sub
            End If
            Dim DTCount As Integer = DT.Rows.Count
            ' With several books the user picks one in FrmSearch, and cancelling (ReturnedNo 0)
            ' stops here. The chosen book is then read again, so DT holds only that row for the
            ' check below.
            If DTCount > 1 Then
                Using FT As New FrmSearch
                    FT.Query = "SELECT SheetID AS i, SheetID AS no, SheetName AS name, TblNoName AS Col5 FROM TblSheet WHERE Del<>1 AND DocumentType=" & Tempno & SheetBookCondition & VelratoInvoiceStartupCache.BookOrderBy("BranchID", "SheetID")
                    FT.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"
                    FT.Height = 400
                    FT.Text = "الـرجـاء إخـتـيـار دفـتـر"
                    FT.ShowDialog()
                    If FT.ReturnedNo = 0 Then Exit Sub

                    TempDocumentType_Sheet = OBJ.ToDec(FT.ReturnedNo)
                    Dim SheetName = FT.ReturnedName
                    Dim SheetNumName = FT.ReturnedCol5
                End Using

                DT = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND SheetID=" & TempDocumentType_Sheet)
                If IsNothing(DT) OrElse DT.Rows.Count = 0 Then
                    XtraMessageBox.Show("يجـب إختـيار دفـتـر أولا", "رسـالة", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
                    Exit Sub
                End If

            ElseIf DTCount = 1 Then
                ' A single matching book is taken without asking.
                TempDocumentType_Sheet = OBJ.ToDec(DT.Rows(0).Item("SheetID"))
                Dim SheetName As String = DT.Rows(0).Item("SheetName")
                Dim SheetNumName As String = DT.Rows(0).Item("TblNoName")
            End If


        Else
            ' Without a form type no book can be looked up, so the picker stops.
            XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' Besides a found book, the form must itself have a form type, its own book
        ' (DocumentType_Sheet, not the one just picked) and a non-empty TblFatoraNo.
        If IsNothing(DT) OrElse DT.Rows.Count = 0 Or FormType_Number = 0 Or DocumentType_Sheet = 0 Or TblFatoraNo = "" Then
            XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
            Exit Sub
        End If


        ' The picked book is written to the link document-type field before the search dialog
        ' opens, so it stays set even if no document is then picked.
        FatoraGarmetraDocumentType.Text = TempDocumentType_Sheet

        ' The search dialog is told which book to list. A FatoraID of 0 after it closes means
        ' nothing was picked.
        FrmSearchFatoraGarmetraPayShra.DocumentType_Sheet = TempDocumentType_Sheet
        FrmSearchFatoraGarmetraPayShra.ShowDialog()
        If FrmSearchFatoraGarmetraPayShra.FatoraID <> 0 Then
            ' Reads the picked document's own columns plus display names resolved by subqueries
            ' against the lookup tables. The same row fills both the link label and the copied
            ' header.
            Dim OB_List_Details As String = "SELECT  FatoraNote, (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID) AS TreeName, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID) AS TreeCostName, (SELECT CONVERT(nvarchar,GarmetraAmalID) + ' - ' + GarmetraAmalName FROM TblGarmetraAmal WHERE GarmetraAmalID=a.GarmetraAmalID) AS GarmetraAmalName, (SELECT GarmetraAmalState FROM TblGarmetraAmal WHERE GarmetraAmalID=a.GarmetraAmalID) AS GarmetraAmalState, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.FromTreeCostID) AS FromTreeCostName, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.ToTreeCostID) AS ToTreeCostName, (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_Mandob) AS TreeName_Mandob,  (SELECT StoreName FROM TblStore WHERE StoreID=a.StoreID) AS StoreName, (SELECT StoreName FROM TblStore WHERE StoreID=a.FromStoreID) AS FromStoreName, (SELECT StoreName FROM TblStore WHERE StoreID=a.ToStoreID) AS ToStoreName, (SELECT ShippingComName FROM TblShippingCompany WHERE ShippingComID=a.ShippingComID) AS ShippingComName, * , (SELECT CurrName FROM TblCurrency WHERE CurrID=a.CurrID) As CurrName FROM TblFatora a  WHERE FatoraID=" & OBJ.ToDec(FrmSearchFatoraGarmetraPayShra.FatoraID) & "  AND DocumentType=" & TempDocumentType_Sheet
            Dim DTFatoraDetails As DataTable = OBJ.GetDataTable(OB_List_Details)
            If Not IsNothing(DTFatoraDetails) AndAlso DTFatoraDetails.Rows.Count <> 0 Then
                FatoraGarmetraPayShraID.Text = FrmSearchFatoraGarmetraPayShra.FatoraID
                ' The label is the ID, then the account number and name; e.g. ID 125 with account
                ' 1201, Cash gives '125 - 1201-Cash'. These link values are set before the
                ' confirmation, so answering No keeps the link but copies nothing.
                FatoraGarmetraPayShraName.Text = FrmSearchFatoraGarmetraPayShra.FatoraID & " - " & DTFatoraDetails.Rows(0).Item("TreeName")
                If XtraMessageBox.Show("هل تريد جلب بيانات " & FatoraGarmetraPayShraName.Text & " ؟", "رسـالة", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
                ' The current document's identity and the new link values are saved here because
                ' the copy below can overwrite them with the source document's values.
                Dim TempFatoraID As String = FatoraID.Text
                Dim TempDocumentNo As String = DocumentNo.Text
                Dim TempQaidID As String = QaidID.Text
                Dim TempDocumentDate = DocumentDate.EditValue
                Dim TempSaveTime As String = SaveTime.Text


                Dim TempFatoraGarmetraPayShraID = OBJ.ToDec(FrmSearchFatoraGarmetraPayShra.FatoraID)
                Dim TempFatoraGarmetraDocumentType = FatoraGarmetraDocumentType.Text
                Dim TempFatoraGarmetraPayShraType = OBJ.ToDec(FatoraGarmetraPayShraType.SelectedIndex)
                Dim TempFatoraGarmetraPayShraName As String = FatoraGarmetraPayShraName.Text

                ' Copies the source row into the PanelTop controls. A failure is reported but does
                ' not stop the method, so the restore and save below still run.
                ERR = OBJ.GetDataRowByQuery(OB_List_Details & " ", PanelTop)
                If ERR.Trim <> "" Then Call TelvaBex.FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), "FrmFatora.FatoraGarmetraPayShraName_ButtonClick", Me, ERR, "")


                ' Puts back the current document's own identity, so the copy does not turn it into
                ' the source document.
                FatoraID.Text = TempFatoraID
                DocumentNo.Text = TempDocumentNo
                QaidID.Text = TempQaidID
                DocumentDate.EditValue = TempDocumentDate
                SaveTime.Text = TempSaveTime

                ' The link fields are also restored after the copy, so they point to the chosen
                ' document rather than to whatever link the source document itself had. The type
                ' goes first, because changing it clears the link ID, document type and name.
                FatoraGarmetraPayShraType.SelectedIndex = OBJ.ToDec(TempFatoraGarmetraPayShraType)
                FatoraGarmetraPayShraID.Text = TempFatoraGarmetraPayShraID
                FatoraGarmetraDocumentType.Text = TempFatoraGarmetraDocumentType
                FatoraGarmetraPayShraName.Text = TempFatoraGarmetraPayShraName


                ' History is written only when the current document already has an ID. An empty
                ' type text falls back to a generic sales/purchase order label.
                Dim TempNewFatoraPayShraName = FatoraGarmetraPayShraName.Text.Trim
                Dim TempFatoraPayShraType As String = FatoraGarmetraPayShraType.Text
                If TempFatoraPayShraType = "" Then TempFatoraPayShraType = "أمر بيع/ شراء"
                If OBJ.ToDec(FatoraID.Text) <> 0 Then


                    Dim Note As String = "تعديل " & TempFatoraPayShraType & " في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]  من: [ " & TempOldFatoraPayShraName & " ] إلى: [ " & TempNewFatoraPayShraName & " ]  عند الساعة: " & Now & " "
                    SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تعديل " & TempFatoraPayShraType, Note)
                End If

                ' Saves with the copied header, then resets the item entry fields.
                SaveFatoraFromGarmetraTawred(1)
                ClearItemDetails(False)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Enter on an empty box, or Up or Down, opens the picker with Nothing for sender and
    ''' arguments. Backspace or Delete clears the link fields only while the editor is not in plain
    ''' text mode.
    ''' </summary>
    Private Sub FatoraGarmetraPayShraName_KeyDown(sender As Object, e As KeyEventArgs) Handles FatoraGarmetraPayShraName.KeyDown
        If (e.KeyCode = Keys.Enter And FatoraGarmetraPayShraName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            FatoraGarmetraPayShraName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso FatoraGarmetraPayShraName.Properties.TextEditStyle <> TextEditStyles.Standard Then
            FatoraGarmetraDocumentType.Text = ""
            FatoraGarmetraPayShraName.Text = ""
            FatoraGarmetraPayShraID.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' A click already flagged as a delete-button press is consumed and ignored. Any other click
    ''' opens the picker unless the editor is in plain text mode.
    ''' </summary>
    Private Sub FatoraGarmetraPayShraName_Click(sender As Object, e As EventArgs) Handles FatoraGarmetraPayShraName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If FatoraGarmetraPayShraName.Properties.TextEditStyle <> TextEditStyles.Standard Then FatoraGarmetraPayShraName_ButtonClick(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' The link ID, book and name belong to the previously selected type. They are cleared on every
    ''' type change, including changes made from code.
    ''' </summary>
    Private Sub FatoraGarmetraPayShraType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles FatoraGarmetraPayShraType.SelectedIndexChanged
        FatoraGarmetraDocumentType.Text = ""
        FatoraGarmetraPayShraName.Text = ""
        FatoraGarmetraPayShraID.Text = ""
    End Sub

    ''' <summary>
    ''' Copies the header of document TempFatoraID from book TempDocumentType into this form, links
    ''' to it through the FatoraPayShra fields and can copy its item lines. It returns early when
    ''' BlockMarbleLegacyCopyOrReplacement refuses or when the document is not found.
    ''' </summary>
    Public Sub GetFatoraDetails(TempFatoraID As Long, TempDocumentType As Long, TempOldFatoraPayShraName As String)
        If BlockMarbleLegacyCopyOrReplacement(Nothing) Then Exit Sub
        Dim OB_List_Details As String = "SELECT  FatoraNote, (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID) AS TreeName, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID) AS TreeCostName, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.FromTreeCostID) AS FromTreeCostName, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.ToTreeCostID) AS ToTreeCostName, (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_Mandob) AS TreeName_Mandob,  (SELECT StoreName FROM TblStore WHERE StoreID=a.StoreID) AS StoreName, (SELECT StoreName FROM TblStore WHERE StoreID=a.FromStoreID) AS FromStoreName, (SELECT StoreName FROM TblStore WHERE StoreID=a.ToStoreID) AS ToStoreName, (SELECT ShippingComName FROM TblShippingCompany WHERE ShippingComID=a.ShippingComID) AS ShippingComName, * , (SELECT CurrName FROM TblCurrency WHERE CurrID=a.CurrID) As CurrName FROM TblFatora a  WHERE FatoraID=" & OBJ.ToDec(TempFatoraID) & "  AND DocumentType=" & TempDocumentType

        Dim DTFatoraDetails As DataTable = OBJ.GetDataTable(OB_List_Details)
        If Not IsNothing(DTFatoraDetails) AndAlso DTFatoraDetails.Rows.Count <> 0 Then
            ' Identity fields, the link type and HasMarbleDetails are saved here because the
            ' header copy below can overwrite them.
            Dim TempFatoraID2 As String = FatoraID.Text
            Dim TempDocumentNo As String = DocumentNo.Text
            Dim TempQaidID As String = QaidID.Text
            Dim TempDocumentDate = DocumentDate.EditValue
            Dim TempSaveTime As String = SaveTime.Text

            Dim TempFatoraPayShraID = OBJ.ToDec(TempFatoraID)
            Dim TempFatoraDocumentType = TempDocumentType
            Dim TempFatoraPayShraTypeIndex = OBJ.ToDec(FatoraPayShraType.SelectedIndex)
            Dim TempHasMarbleDetails As String = HasMarbleDetails.Text

            ' An error is shown, but the method carries on with the restore.
            ERR = OBJ.GetDataRowByQuery(OB_List_Details & " ", PanelTop)
            If ERR.Trim <> "" Then Call TelvaBex.FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", New InvalidOperationException(ERR), "FrmFatora.GetFatoraDetails", Me, ERR, "")

            FatoraID.Text = TempFatoraID2
            DocumentNo.Text = TempDocumentNo
            QaidID.Text = TempQaidID
            DocumentDate.EditValue = TempDocumentDate
            SaveTime.Text = TempSaveTime

            ' The type is restored first because its change handler clears the link ID, book and
            ' name that the next lines set.
            FatoraPayShraType.SelectedIndex = OBJ.ToDec(TempFatoraPayShraTypeIndex)
            FatoraPayShraID.Text = TempFatoraPayShraID
            FatoraDocumentType.Text = TempFatoraDocumentType
            HasMarbleDetails.Text = TempHasMarbleDetails


            ' The link ID and label are then set from the argument; the label is the ID, then the
            ' account, e.g. '125 - 1201-Cash'.
            FatoraPayShraID.Text = TempFatoraID
            FatoraPayShraName.Text = TempFatoraID & " - " & DTFatoraDetails.Rows(0).Item("TreeName")
            ' Only source lines whose HideRow is 0 or NULL are taken.
            Dim OB_List As Object = "SELECT * FROM TblFatoraHaraka WHERE FatoraID=" & OBJ.ToDec(TempFatoraID) & "  AND  DocumentType=" & TempDocumentType & " AND (HideRow=0 OR HideRow IS NULL) "
            Dim DT As DataTable = OBJ.GetDataTable(OB_List)
            ' Lines are offered only when this grid has none, so copied lines are not added to
            ' existing ones. Answering No leaves the method before the history entry and the item
            ' reset.
            If GridView1.RowCount = 0 AndAlso DT.Rows.Count > 0 Then
                If XtraMessageBox.Show("هـل تريد إدراج أصناف الفاتورة ؟", "رسـالة", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.No Then Exit Sub


                ' Copied lines are saved under this form's own type and book, not under the
                ' source's.
                Call SaveFatoraHaraka(FormType_Number, DT, DocumentType_Sheet)

            End If


            Dim TempNewFatoraPayShraName = FatoraPayShraName.Text.Trim
            ' The history label here comes from FatoraGarmetraPayShraType, with the same generic
            ' fallback when that text is empty.
            Dim TempFatoraPayShraType As String = FatoraGarmetraPayShraType.Text
            If TempFatoraPayShraType = "" Then TempFatoraPayShraType = "أمر بيع/ شراء"
            If OBJ.ToDec(FatoraID.Text) <> 0 Then


                Dim Note As String = "تعديل " & TempFatoraPayShraType & " في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]  من: [ " & TempOldFatoraPayShraName & " ] إلى: [ " & TempNewFatoraPayShraName & " ]  عند الساعة: " & Now & " "
                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تعديل " & TempFatoraPayShraType, Note)
            End If

            ClearItemDetails(False)

        End If
    End Sub
    ''' <summary>
    ''' Enter on an empty box (the double negative means empty), Up or Down opens
    ''' FatoraPayShraName_ButtonClick. Backspace or Delete clears the link unless the editor is in
    ''' plain text mode.
    ''' </summary>
    Private Sub FatoraPayShraName_KeyDown(sender As Object, e As KeyEventArgs) Handles FatoraPayShraName.KeyDown
        If (e.KeyCode = Keys.Enter And Not FatoraPayShraName.Text.Trim <> "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            FatoraPayShraName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso FatoraPayShraName.Properties.TextEditStyle <> TextEditStyles.Standard Then
            FatoraDocumentType.Text = ""
            FatoraPayShraName.Text = ""
            FatoraPayShraID.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Same click routing as the other link picker: a flagged delete-button click is swallowed.
    ''' </summary>
    Private Sub FatoraPayShraName_Click(sender As Object, e As EventArgs) Handles FatoraPayShraName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If FatoraPayShraName.Properties.TextEditStyle <> TextEditStyles.Standard Then FatoraPayShraName_ButtonClick(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Clears the link so it does not keep a document of the previously chosen type.
    ''' </summary>
    Private Sub FatoraPayShraType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles FatoraPayShraType.SelectedIndexChanged
        FatoraDocumentType.Text = ""
        FatoraPayShraName.Text = ""
        FatoraPayShraID.Text = ""
    End Sub

    ''' <summary>
    ''' Builds a suggested barcode from the next item ID and opens the item form, so a new item can
    ''' be added from the invoice.
    ''' </summary>
    Private Sub BtnAddNewItemBarocde_Click(sender As Object, e As EventArgs) Handles BtnAddNewItemBarocde.Click
        ClearItemDetails(False)
#Disable Warning BC42016 ' تم تحويل النوع المضمن "Decimal" ضمنيًا إلى "Double".
        ' The next ID is the current maximum ItemID plus one, held as a Double.
        Dim TempMaxNewBarcode As Double = OBJ.GetMaxID("TblItem", "ItemID", "") + 1.0
#Enable Warning BC42016 ' تم تحويل النوع المضمن "Decimal" ضمنيًا إلى "Double".
        If OBJ.ToDec(TempMaxNewBarcode) <> 0 Then
            ' Pads to five digits: 7 gives '00007', 42 gives '00042' and 1234 gives '01234'. Five
            ' or more digits still get one leading zero, so 12345 gives '012345'.
            If TempMaxNewBarcode.ToString.Length = 1 Then
                ItemBarcode.Text = "0000" & TempMaxNewBarcode
            ElseIf TempMaxNewBarcode.ToString.Length = 2 Then
                ItemBarcode.Text = "000" & TempMaxNewBarcode
            ElseIf TempMaxNewBarcode.ToString.Length = 3 Then
                ItemBarcode.Text = "00" & TempMaxNewBarcode
            ElseIf TempMaxNewBarcode.ToString.Length = 4 Then
                ItemBarcode.Text = "0" & TempMaxNewBarcode

            ElseIf TempMaxNewBarcode.ToString.Length >= 5 Then
                ItemBarcode.Text = "0" & TempMaxNewBarcode

            End If
            Using FrmAdd As New FrmItem
                FrmAdd.TempItemName = ItemName.Text.Trim
                ' The suggested barcode is handed over through the Tag of the item form's barcode
                ' box, only when Sheet_ChFatoraBarcode is 1.
                If Sheet_ChFatoraBarcode = 1 Then FrmAdd.TxtItemBarcode.Tag = ItemBarcode.Text
                FrmAdd.MinimizeBox = False

                FrmAdd.ShowDialog(Me)
            End Using

            ' After the item form closes, BtnEnter_Click runs with zero arguments. Focus then
            ' returns to FatoraKmia, whose selected text is removed by a sent Backspace.
            Call BtnEnter_Click(Nothing, Nothing, 0, 0, 0)
            Me.Focus()
            FatoraKmia.Select()
            FatoraKmia.SelectAll()
            SendKeys.Send("{BACKSPACE}")


        End If
    End Sub

    ''' <summary>
    ''' Paints a faded product logo on the empty grid. This happens only when the document has no
    ''' state word, the theme is light and the grid has no rows.
    ''' </summary>
    Private Sub GridView1_CustomDrawEmptyForeground(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs) Handles GridView1.CustomDrawEmptyForeground
        If VelratoDocumentStateMark.CurrentDocumentWord(Me) = "" AndAlso Not VelratoWorkspaceThemeHelper.IsDarkTheme AndAlso GridView1.RowCount = 0 Then

            Dim g As Graphics = e.Graphics
            Dim img As Image = Nothing

            ' 1. تحديد الصورة بناءً على نوع النظام
            If SystemTypeName = VelratoName Then
                img = My.Resources.Velrato_Logo
            ElseIf SystemTypeName = PelvatixName Then
                img = My.Resources.Pelvatix_logo_side
            End If

            ' System names other than the two checked leave img empty, so nothing is drawn.
            If img IsNot Nothing Then
                ' 2. حساب الأبعاد للحفاظ على النسبة (Aspect Ratio)
                Dim gridWidth As Integer = GridView1.GridControl.Width
                Dim gridHeight As Integer = GridView1.GridControl.Height
                Dim imgWidth As Integer = img.Width
                Dim imgHeight As Integer = img.Height

                ' The smaller of the two ratios makes the logo fit inside the grid. E.g. an
                ' 800x400 grid and a 400x100 image give min(2, 4) = 2, so the logo is drawn
                ' 800x200 at x 0, y 100, centred vertically.
                Dim scaleFactor As Single = CSng(Math.Min(gridWidth / imgWidth, gridHeight / imgHeight))

                Dim newWidth As Integer = CInt(imgWidth * scaleFactor)
                Dim newHeight As Integer = CInt(imgHeight * scaleFactor)
                Dim xPos As Integer = (gridWidth - newWidth) \ 2
                Dim yPos As Integer = (gridHeight - newHeight) \ 2

                Dim destRect As New Rectangle(xPos, yPos, newWidth, newHeight)

                Dim cm As New Imaging.ColorMatrix()
                ' Matrix33 is the alpha factor, so the logo is drawn at 15% opacity; the rest of
                ' the matrix is the identity.
                cm.Matrix33 = 0.15F
                Using attr As New Imaging.ImageAttributes()
                    attr.SetColorMatrix(cm, Imaging.ColorMatrixFlag.Default, Imaging.ColorAdjustType.Bitmap)
                    g.DrawImage(img, destRect, 0, 0, imgWidth, imgHeight, GraphicsUnit.Pixel, attr)
                End Using

            End If
        End If
    End Sub

    ''' <summary>
    ''' Positions the invoice window when the form loads.
    ''' </summary>
    Private Sub PlaceInvoiceWindowNormal(sender As Object, e As EventArgs) Handles MyBase.Load
        PlaceInvoiceWindow()
    End Sub

    ''' <summary>
    ''' Double-clicking the title resets the form so a book can be chosen again. The window is
    ''' minimized while the form rebuilds, and _forceBookPicker is raised before the new-invoice and
    ''' load calls.
    ''' </summary>
    Private Sub LblTitel_DoubleClick(sender As Object, e As EventArgs) Handles LblTitel.DoubleClick
        Dim ExitWindowState As FormWindowState = Me.WindowState
        Me.WindowState = FormWindowState.Minimized
        _forceBookPicker = True
        BtnNewFatore_Click(Nothing, Nothing)
        ' Clear SearchItem Grid-items
        If _invoiceHelperTempFrmSearchItem IsNot Nothing AndAlso Not _invoiceHelperTempFrmSearchItem.IsDisposed Then
            _invoiceHelperTempFrmSearchItem.GridControl1.DataSource = Nothing
        End If


        ' Clearing the book before re-running the load handler makes the load start with no book
        ' selected.
        DocumentType_Sheet = 0
        FrmFatora_Load(Nothing, Nothing)
        ' Restores the earlier window state, except that a form that was already minimized comes
        ' back as Normal.
        Me.WindowState = If(ExitWindowState = FormWindowState.Minimized, FormWindowState.Normal, ExitWindowState)


    End Sub

End Class
