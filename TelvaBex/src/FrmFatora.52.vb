' Manages the invoice form's currency field and its store pickers (StoreName, EntajStoreName,
' FromStoreName). Choosing a currency writes its ID to CurrID and its exchange rate to CurrSarf,
' and shows "name - rate" in CurrName; later steps split that text on "-" to get the name back.
' Enter on an empty field, Up/Down, and clicks on a non-Standard editor open the field's picker
' through its ButtonClick handler. A press of the delete button is marked and replayed as a Delete
' key press, and the marker makes the Click handler skip the click that follows. Back/Delete
' resets the currency, StoreName and EntajStoreName fields only while the grid holds no rows.
Imports System.Windows.Forms
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

#Region " حقل العملة "

    ''' <summary>
    ''' Opens the currency picker when the field is editable. When it is read-only, it re-prices the
    ''' currently chosen currency instead. Either way, the values from before the change are passed
    ''' to CompleteFatoraCurrencyChange at the end.
    ''' </summary>
    Private Sub CurrName_ButtonClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles CurrName.ButtonClick
        ' The delete button clears the field through the KeyDown path. MarkDeleteButtonClick lets
        ' CurrName_Click ignore the Click event raised by the same press.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            CurrName_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Delete))
            Exit Sub
        End If

        ' These are snapshots of the name, rate text and ID taken before anything changes.
        ' CompleteFatoraCurrencyChange needs them as the old values, so they must be read before
        ' CurrSarf, CurrName and CurrID are rewritten.
        Dim PrevCurrSarf As Object = OBJ.ToDec(0)
        Dim PrevCurrName As String = CType(CurrName, DevExpress.XtraEditors.TextEdit).Text.Trim
        Dim PrevCurrSarfText As Object = OBJ.ToDec(CurrSarf.Text)
        Dim PrevCurrID As Object = OBJ.ToDec(CurrID.Text)

        If Not CType(CurrName, DevExpress.XtraEditors.TextEdit).ReadOnly = True Then

            Dim Search As New FrmSearch

            ' Currencies with Del = 1 are excluded. Col5 and Col6 carry the cost and exchange-rate
            ' columns, which are made visible and pinned to the right below.
            Search.Query = "SELECT CurrID AS i, CurrID AS no, CurrName AS name, CurrCost AS Col5, CurrSarf AS Col6 FROM TblCurrency WHERE Del<>1"

            Search.GridView1.Columns.ColumnByName("colName").Caption = "العـمـلــة"
            Search.GridView1.Columns.ColumnByName("colCol5").Visible = True
            Search.GridView1.Columns.ColumnByName("colCol5").Caption = "سعر التكلفة"
            Search.GridView1.Columns.ColumnByName("colCol5").Width = 80

            Search.GridView1.Columns.ColumnByName("colCol6").Visible = True
            Search.GridView1.Columns.ColumnByName("colCol6").Caption = "سعر الصرف"
            Search.GridView1.Columns.ColumnByName("colCol6").Width = 80
            Search.GridView1.Columns.ColumnByName("colCol6").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
            Search.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
            Try
                Search.ShowDialog()
                ' A ReturnedNo of 0 means nothing was chosen. Exit Sub still runs the Finally
                ' block, but it skips the caption refresh and CompleteFatoraCurrencyChange, so the
                ' form is left untouched.
                If Search.ReturnedNo = 0 Then
                    Exit Sub
                Else
                    PrevCurrSarf = OBJ.ToDec(OBJ.GetValue("SELECT CurrSarf FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(Search.ReturnedNo), "CurrCost"))
                    If PrevCurrSarf = 0 Then
                        ' When the first lookup yields 0, the stored rate is read again from the
                        ' CurrSarf column.
                        PrevCurrSarf = OBJ.ToDec(OBJ.GetValue("SELECT CurrSarf FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(Search.ReturnedNo), "CurrSarf"))
                    End If
                    ' The system currency is always fixed at rate 1. Any other currency's rate
                    ' goes through ResolveDocumentCurrencyRate, and a Nothing result cancels the
                    ' whole change before any field is written.
                    If Not IsSystemCurrency(Search.ReturnedNo) Then
                        PrevCurrSarf = ResolveDocumentCurrencyRate(Me, Search.ReturnedNo, Search.ReturnedName, OBJ.ToDec(PrevCurrSarf), False)
                        If IsNothing(PrevCurrSarf) Then Exit Sub
                    Else
                        PrevCurrSarf = 1
                    End If

                    ' The rate is written before the display text, because the display text reads
                    ' it back from CurrSarf. For example, ID 3 at rate 3.75 gives CurrSarf
                    ' "3.7500" and CurrName "name - 3.7500".
                    CurrSarf.Text = OBJ.ToDec(PrevCurrSarf, "n4")

                    CType(CurrName, DevExpress.XtraEditors.TextEdit).Text = Search.ReturnedName & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
                    CurrID.Text = Search.ReturnedNo
                End If

            Finally
                Search.Dispose()
            End Try
            ' This refresh runs only after a currency was actually chosen. A cancelled picker or a
            ' cancelled rate prompt has already exited above.
            ApplyFatoraCurrencyColumnCaptions()
        Else


            ' Read-only branch: the currency cannot be swapped here, only its rate. The stored
            ' rate for the current CurrID is the starting value, and ResolveDocumentCurrencyRate
            ' is called with True rather than the False used after a fresh pick.
            PrevCurrSarf = OBJ.ToDec(OBJ.GetValue("SELECT CurrSarf FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(CurrID.Text), "CurrSarf"), "n4")
            If Not IsSystemCurrency(CurrID.Text) Then
                PrevCurrSarf = ResolveDocumentCurrencyRate(Me, CurrID.Text, CType(CurrName, DevExpress.XtraEditors.TextEdit).Text, OBJ.ToDec(PrevCurrSarf), True)
                If IsNothing(PrevCurrSarf) Then Exit Sub
            Else
                PrevCurrSarf = 1
            End If

            CurrSarf.Text = OBJ.ToDec(PrevCurrSarf, "n4")

            ' Keeps only the text before the first "-" as the name and appends the new rate. For
            ' example, "Euro - 4.0000" with a new rate of 4.1 becomes "Euro  - 4.1000", since the
            ' space before the hyphen is kept.
            CType(CurrName, DevExpress.XtraEditors.TextEdit).Text = CType(CurrName, DevExpress.XtraEditors.TextEdit).Text.Split("-")(0) & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
        End If
        ' This is reached by both branches once a new rate has been set. It receives the
        ' pre-change name, rate text and ID captured at the top.
        CompleteFatoraCurrencyChange(PrevCurrName, PrevCurrSarfText, PrevCurrID)
    End Sub
    ''' <summary>
    ''' Labels the price and sum columns with the document currency, and the cost column with the
    ''' system currency. This applies only when a non-system currency is chosen; otherwise the plain
    ''' captions are restored.
    ''' </summary>
    Private Sub ApplyFatoraCurrencyColumnCaptions()
        If Not OBJ.ToDec(CurrID.Text) = 0 AndAlso Not OBJ.ToDec(CurrID.Text) = SysCurrID Then
            Dim CurrName1 As String = CType(CurrName, DevExpress.XtraEditors.TextEdit).Text.Split("-")(0)
            ' Only the first word of the name is used. For example, "US Dollar - 3.7500" gives "US
            ' Dollar ", then "US", so the price caption ends in "- US".
            If CurrName1.Contains(" ") Then
                CurrName1 = CurrName1.Split(" ")(0)
            End If
            Dim CurrNa As Object = SysCurrName
            If CurrNa.Contains(" ") Then
                CurrNa = CurrNa.Split(" ")(0)
            End If
            GridView1.Columns.ColumnByName(colCurrSar.Name).Caption = "السعر - " & CurrName1
            GridView1.Columns.ColumnByName(colSum.Name).Caption = "المجموع - " & CurrName1
            GridView1.Columns.ColumnByName(colItemCost.Name).Caption = "سعر التكلفة - " & CurrNa
        Else
            GridView1.Columns.ColumnByName(colCurrSar.Name).Caption = "السعر"
            GridView1.Columns.ColumnByName(colSum.Name).Caption = "المجموع"
            GridView1.Columns.ColumnByName(colItemCost.Name).Caption = "سعر التكلفة"
        End If
        ' Both branches set the same branch-balance text, so it is refreshed on every call
        ' whatever the currency.
        If OBJ.ToDec(CurrID.Text) = SysCurrID Then
            TreeMelsavel.Text = InvoiceBranchBalanceText()
        Else
            TreeMelsavel.Text = InvoiceBranchBalanceText()
        End If
    End Sub
    ''' <summary>
    ''' A right click edits only the exchange rate of an already chosen foreign currency. With no
    ''' currency, or with the system currency (always rate 1), nothing happens.
    ''' </summary>
    Private Sub CurrName_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CurrName.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso CType(CurrName, DevExpress.XtraEditors.TextEdit).Enabled = True Then
            If OBJ.ToDec(CurrID.Text) = 0 Then Exit Sub
            If IsSystemCurrency(CurrID.Text) Then Exit Sub

            ' A read-only field is handed to CurrName_ButtonClick, whose read-only branch performs
            ' the rate change and its follow-up itself.
            If CType(CurrName, DevExpress.XtraEditors.TextEdit).ReadOnly = True Then CurrName_ButtonClick(Nothing, Nothing) : Exit Sub

            Dim CurrRate As Object = OBJ.ToDec(CurrSarf.Text)
            Dim LastCurrID As Object = OBJ.ToDec(CurrID.Text)
            Dim LastCurrName As String = CType(CurrName, DevExpress.XtraEditors.TextEdit).Text.Trim
            Dim newRate = ResolveDocumentCurrencyRate(Me, CurrID.Text, CType(CurrName, DevExpress.XtraEditors.TextEdit).Text, OBJ.ToDec(CurrRate), True)
            ' The form is updated only when a rate came back and it differs from the current one.
            ' A cancelled prompt or an unchanged rate leaves every field, caption and follow-up
            ' step alone.
            If newRate.HasValue AndAlso OBJ.ToDec(newRate.Value) <> OBJ.ToDec(CurrRate) Then
                CurrSarf.Text = OBJ.ToDec(newRate.Value, "n4")
                CType(CurrName, DevExpress.XtraEditors.TextEdit).Text = CType(CurrName, DevExpress.XtraEditors.TextEdit).Text.Split("-")(0) & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
                ApplyFatoraCurrencyColumnCaptions()
                ' The old rate and ID are passed as captured before CurrSarf was overwritten,
                ' matching what CurrName_ButtonClick passes.
                CompleteFatoraCurrencyChange(LastCurrName, CurrRate, LastCurrID)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enter on an empty field, or Up/Down, opens the picker. Back/Delete on an editable field
    ''' resets the currency, but only if the grid has no rows.
    ''' </summary>
    Private Sub CurrName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CurrName.KeyDown
        If (e.KeyCode = Keys.Enter And CType(CurrName, DevExpress.XtraEditors.TextEdit).Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            CurrName_ButtonClick(Nothing, Nothing)
        ElseIf ((e.KeyCode = Keys.Back) Or (e.KeyCode = Keys.Delete)) AndAlso CType(CurrName, DevExpress.XtraEditors.TextEdit).ReadOnly = False Then
            ' The grid's column filters, find filter, grouping and sorting are all cleared before
            ' the grid's RowCount is checked.
            GridView1.ClearColumnsFilter()
            GridView1.ClearFindFilter()
            GridView1.ClearGrouping()
            GridView1.ClearSorting()
            If GridView1.RowCount <= 0 Then
                If Not CurrName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                    ' When Sheet_FatoraCurrID is set, the reset loads that currency with its
                    ' stored rate (or 1) and locks the field read-only. Otherwise it falls back to
                    ' the system currency at rate 1, and the field stays editable. The local
                    ' CurrName hides the control, hence Me.CurrName.
                    If Sheet_FatoraCurrID <> 0 Then
                        Dim CurrName As String = OBJ.GetValue("SELECT CurrName FROM TblCurrency WHERE CurrID=" & Sheet_FatoraCurrID, "CurrName")

                        CurrSarf.Text = OBJ.ToDec(StoredCurrencyRateOrOne(Sheet_FatoraCurrID), "n4")
                        Me.CurrName.Text = CurrName & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
                        ' Changing CurrID triggers CurrID_TextChanged, which recolours the field
                        ' and resets the column captions.
                        CurrID.Text = Sheet_FatoraCurrID
                        Me.CurrName.ReadOnly = True

                    Else

                        CurrSarf.Text = OBJ.ToDec(1, "n4")
                        Me.CurrName.Text = SysCurrName & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
                        CurrID.Text = SysCurrID
                    End If
                End If
            End If
        End If

    End Sub

    Private Sub CurrName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CurrName.Click
        ' This swallows the Click raised by the delete button, so clearing the field does not
        ' immediately reopen the picker.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If Not CurrName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then CurrName_ButtonClick(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Runs on form load. The tooltip points users to the right-click rate editing in
    ''' CurrName_MouseUp.
    ''' </summary>
    Private Sub AttachCurrencyRateTooltip(sender As Object, e As EventArgs) Handles MyBase.Load
        CType(CurrName, DevExpress.XtraEditors.BaseControl).ToolTip = "الزر الأيمن لتغيير سعر الصرف"
    End Sub


    ''' <summary>
    ''' Normalises the text to "name - rate", using the rate currently in CurrSarf. For example,
    ''' "Euro" becomes "Euro - 4.1000", and "Euro - 4.0000" becomes "Euro - 4.1000" when CurrSarf is
    ''' 4.1.
    ''' </summary>
    Private Sub CurrName_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CurrName.EditValueChanged
        If CType(CurrName, DevExpress.XtraEditors.TextEdit).Text.Contains(" - ") = True Then
            CType(CurrName, DevExpress.XtraEditors.TextEdit).Text = CType(CurrName, DevExpress.XtraEditors.TextEdit).Text.Split("-")(0).Trim & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
        Else
            CType(CurrName, DevExpress.XtraEditors.TextEdit).Text = CType(CurrName, DevExpress.XtraEditors.TextEdit).Text & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
        End If
    End Sub
    ''' <summary>
    ''' Greys the currency field when CurrID differs from the CurrID in ProgDr. It then sets the
    ''' same column captions as ApplyFatoraCurrencyColumnCaptions.
    ''' </summary>
    Private Sub CurrID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CurrID.TextChanged
        Dim _Color As Color
        Try
            ' In the else branch, _Color has not been assigned yet, so ApplySemanticBackground
            ' receives an empty Color.
            If OBJ.ToDec(CurrID.Text) <> ProgDr("CurrID") Then
                VelratoWorkspaceThemeHelper.ApplySemanticBackground(Me.CurrName, Color.DarkGray)
            Else
                VelratoWorkspaceThemeHelper.ApplySemanticBackground(Me.CurrName, _Color)


            End If
            If OBJ.ToDec(CurrID.Text) = 0 Then
                _Color = CurrName.BackColor
            End If

            ' Captions are derived the same way as in ApplyFatoraCurrencyColumnCaptions: the first
            ' word of each currency name.
            If Not OBJ.ToDec(CurrID.Text) = 0 AndAlso Not OBJ.ToDec(CurrID.Text) = SysCurrID Then
                Dim CurrName As String = Me.CurrName.Text.Split("-")(0)
                If CurrName.Contains(" ") Then
                    CurrName = CurrName.Split(" ")(0)
                End If
                Dim CurrNa As Object = SysCurrName
                If CurrNa.Contains(" ") Then
                    CurrNa = CurrNa.Split(" ")(0)
                End If
                GridView1.Columns.ColumnByName(colCurrSar.Name).Caption = "السعر - " & CurrName
                GridView1.Columns.ColumnByName(colSum.Name).Caption = "المجموع - " & CurrName
                GridView1.Columns.ColumnByName(colItemCost.Name).Caption = "سعر التكلفة - " & CurrNa
            Else
                GridView1.Columns.ColumnByName(colCurrSar.Name).Caption = "السعر"
                GridView1.Columns.ColumnByName(colSum.Name).Caption = "المجموع"
                GridView1.Columns.ColumnByName(colItemCost.Name).Caption = "سعر التكلفة"
            End If

        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region " حقل المخـزن "

    ''' <summary>
    ''' Same pattern as the currency field: picker on Enter with empty text or on Up/Down.
    ''' Back/Delete clears StoreID and StoreName only when the grid is empty and the editor is not
    ''' Standard style.
    ''' </summary>
    Private Sub StoreName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles StoreName.KeyDown
        If (e.KeyCode = Keys.Enter And CType(StoreName, DevExpress.XtraEditors.TextEdit).Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            StoreName_ButtonClick(Nothing, Nothing)
        ElseIf ((e.KeyCode = Keys.Back) Or (e.KeyCode = Keys.Delete)) AndAlso CType(StoreName, DevExpress.XtraEditors.TextEdit).ReadOnly = False Then
            GridView1.ClearColumnsFilter()
            GridView1.ClearFindFilter()
            GridView1.ClearGrouping()
            GridView1.ClearSorting()
            If GridView1.RowCount <= 0 Then
                If Not StoreName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                    StoreID.Text = ""
                    StoreName.Text = ""
                End If
            End If
        End If
    End Sub

    Private Sub StoreName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles StoreName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If Not StoreName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then StoreName_ButtonClick(Nothing, Nothing)
    End Sub

#End Region

#Region " Entaj Store "

    ''' <summary>
    ''' Mirrors StoreName_KeyDown for EntajStoreID/EntajStoreName: a clear is refused while the grid
    ''' holds rows.
    ''' </summary>
    Private Sub EntajStoreName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles EntajStoreName.KeyDown
        If (e.KeyCode = Keys.Enter And CType(EntajStoreName, DevExpress.XtraEditors.TextEdit).Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EntajStoreName_ButtonClick(Nothing, Nothing)
        ElseIf ((e.KeyCode = Keys.Back) Or (e.KeyCode = Keys.Delete)) AndAlso CType(EntajStoreName, DevExpress.XtraEditors.TextEdit).ReadOnly = False Then
            GridView1.ClearColumnsFilter()
            GridView1.ClearFindFilter()
            GridView1.ClearGrouping()
            GridView1.ClearSorting()
            If GridView1.RowCount <= 0 Then
                If Not EntajStoreName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                    EntajStoreID.Text = ""
                    EntajStoreName.Text = ""
                End If
            End If
        End If
    End Sub

    Private Sub EntajStoreName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EntajStoreName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If Not EntajStoreName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then EntajStoreName_ButtonClick(Nothing, Nothing)
    End Sub

#End Region

#Region " FromStoreName حقل المخـزن "
    ''' <summary>
    ''' Picks the source store and copies the same ID and name into the StoreID/StoreName fields as
    ''' well, so the two pairs always match after a pick. For a saved document, the change is
    ''' recorded in the user history.
    ''' </summary>
    Private Sub FromStoreName_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles FromStoreName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            FromStoreName_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Delete))
            Exit Sub
        End If

        Dim OldStoreName As String
        Dim Log As String
        Dim NewStoreName As String

        If Not CType(FromStoreName, DevExpress.XtraEditors.TextEdit).ReadOnly = True Then
            GridView1.ClearColumnsFilter()
            GridView1.ClearFindFilter()
            GridView1.ClearGrouping()
            GridView1.ClearSorting()
            ' When FormType_Number is 10, the source store can only be chosen while the grid is
            ' empty. Other form types allow it at any time.
            If (FormType_Number <> 10 OrElse GridView1.RowCount <= 0) Then

                OldStoreName = CType(FromStoreName, DevExpress.XtraEditors.TextEdit).Text.Trim
                Dim Search As New FrmSearch
                ' The list is narrowed by whatever condition DocumentStoreCondition appends after
                ' "WHERE 1=1".
                Search.Query = "SELECT StoreID AS i, StoreID AS no, StoreName AS name FROM TblStore WHERE 1=1" & DocumentStoreCondition() & " "
                Search.GridView1.Columns.ColumnByName("colName").Caption = "اسم مخـزن الإخـراج"
                Try
                    Search.ShowDialog()
                    If Search.ReturnedNo = 0 Then
                        Exit Sub
                    Else
                        ' Both field pairs are written together, so code reading StoreID sees the
                        ' same store as FromStoreID.
                        FromStoreID.Text = Search.ReturnedNo
                        CType(FromStoreName, DevExpress.XtraEditors.TextEdit).Text = Search.ReturnedName
                        StoreID.Text = Search.ReturnedNo
                        CType(StoreName, DevExpress.XtraEditors.TextEdit).Text = Search.ReturnedName
                    End If
                Finally
                    Search.Dispose()
                End Try

                NewStoreName = CType(FromStoreName, DevExpress.XtraEditors.TextEdit).Text.Trim

                ' History is written only for a document that has an ID (FatoraID not 0). It
                ' records the old and new names and the time, even when the same store is picked
                ' again. A cancelled picker exits before this point.
                If OBJ.ToDec(FatoraID.Text) <> 0 Then
                    Log = "تعديل مخزن الإدخال في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ] "

                    Log = Log & " من: [ " & OldStoreName & " ] إلى: [ " & NewStoreName & " ]  عند الساعة: " & Now() & " "

                    SetUserHistory(DocumentType_Sheet, CLng(OBJ.ToDec(FatoraID.Text)), "تعديل مخزن", Log)
                End If

            End If
        End If
    End Sub
    ''' <summary>
    ''' Unlike the other store fields, Back/Delete here clears both the FromStore and Store pairs
    ''' without checking ReadOnly or the grid's row count. It is still skipped for a Standard-style
    ''' editor.
    ''' </summary>
    Private Sub FromStoreName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FromStoreName.KeyDown
        If (e.KeyCode = Keys.Enter And CType(FromStoreName, DevExpress.XtraEditors.TextEdit).Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            FromStoreName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back) Or (e.KeyCode = Keys.Delete) Then
            If Not FromStoreName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                Me.FromStoreID.Text = ""
                CType(Me.FromStoreName, DevExpress.XtraEditors.TextEdit).Text = ""
                StoreID.Text = ""
                CType(StoreName, DevExpress.XtraEditors.TextEdit).Text = ""
            End If
        End If

    End Sub

    ''' <summary>
    ''' The pending delete-button click is consumed before the picker is opened, as in the other
    ''' fields.
    ''' </summary>
    Private Sub FromStoreName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FromStoreName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If Not FromStoreName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then FromStoreName_ButtonClick(Nothing, Nothing)
    End Sub

#End Region

End Class
