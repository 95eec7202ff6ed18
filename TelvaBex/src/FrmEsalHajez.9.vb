' Loads a receipt's extra details after its main record is shown, and handles moving between
' receipts. EsalExtrasQueries builds five queries in a fixed order. When a case does not apply, it
' puts in an empty placeholder select instead. ApplyEsalExtras then reads the result tables by
' those same positions to fill contact fields, annotate expense-linked receipts and set button and
' label states. The search, double-click and previous/next handlers each choose an EsalID, write
' it into the EsalID box and call EsalID_KeyDown to load it. The remaining handlers format amount
' fields and show the amount in words.
Imports DevExpress.XtraEditors
Imports ZaldaTor.Core

Partial Public Class FrmEsalHajez
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns exactly five queries, one per slot, which ApplyEsalExtras reads as Tables(0) to
    ''' Tables(4). Every branch adds a query, so the positions never shift.
    ''' </summary>
    Private Function EsalExtrasQueries() As List(Of String)
        Dim Queries As New List(Of String)

        If FormType_Number = 21 OrElse FormType_Number = 22 Then
            ' Form type 21 takes the tree account from TreeID_da, and form type 22 takes it from
            ' TreeID_ma.
            Dim TreeID As Decimal = If(FormType_Number = 21, OBJ.ToDec(TreeID_da.Text), OBJ.ToDec(TreeID_ma.Text))
            ' Prefixes ContCode and drops one leading zero from the mobile number. For example,
            ' ContCode "44" with MobileNo "0123" gives "44123", while "123" stays "44123".
            Queries.Add("SELECT ContCode + CASE WHEN LEFT(MobileNo, 1) = '0' THEN SUBSTRING(MobileNo, 2, LEN(MobileNo) - 1) ELSE MobileNo END AS MobileNo FROM TblTree WHERE TreeID=" & TreeID)
            ' When the tree belongs to several non-deleted customer groups, the one with the
            ' highest CustomerGroupID is used.
            Queries.Add("SELECT CustomerMaxMelsavel FROM TblCustomerGroup WHERE CustomerGroupID=(SELECT TOP(1) CustomerGroupID FROM TblCustomerGroupTree WHERE TreeID=" & TreeID & " AND Del<>1 ORDER BY CustomerGroupID DESC ) ")
        Else
            ' These placeholders return typed but empty tables, so slots 0 and 1 still exist for
            ' other form types.
            Queries.Add("SELECT CONVERT(nvarchar(1),NULL) AS MobileNo WHERE 1=0")
            Queries.Add("SELECT CONVERT(nvarchar(1),NULL) AS CustomerMaxMelsavel WHERE 1=0")
        End If

        ' This condition must stay identical to the one in ApplyEsalExtras. Otherwise that method
        ' would read SheetName from the empty placeholder table. Note that the sheet is looked up
        ' by FatoraType.Text, not by the expense ID.
        If OBJ.ToDec(FatoraMasrofID.Text) <> 0 And OBJ.ToDec(FatoraMasrofID.Text) <> TempFatoraMasrofID Then
            Queries.Add("SELECT SheetName FROM TblSheet WHERE SheetID=" & OBJ.ToDec(FatoraType.Text))
        Else
            Queries.Add("SELECT CONVERT(nvarchar(1),NULL) AS SheetName WHERE 1=0")
        End If

        Queries.Add("SELECT QaidDon FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(QaidID.Text))
        ' Slot 4 has a row only when the linked return entry exists and is neither waiting nor
        ' deleted.
        If OBJ.ToDec(WelvezoReturnQaidID.Text) <> 0 Then
            Queries.Add("SELECT QaidID FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(WelvezoReturnQaidID.Text) & " AND DocumentWait<>1 AND Del<>1")
        Else
            Queries.Add("SELECT CONVERT(bigint,NULL) AS QaidID WHERE 1=0")
        End If

        Return Queries
    End Function
    ''' <summary>
    ''' Applies the Tables(0) to Tables(4) results in order, so later blocks overwrite button states
    ''' set by earlier ones. SkipSetUserHistory suppresses the view-history log entry.
    ''' </summary>
    Private Sub ApplyEsalExtras(results As DataSet, SkipSetUserHistory As Boolean)
        If FormType_Number = 21 OrElse FormType_Number = 22 Then
            ' Tables(0) and Tables(1) are read only for the same form types that got real queries.
            MobileNo.Text = SilaFastSaveGate.FirstText(results.Tables(0), "MobileNo")
            CustomerMaxMelsavel.Text = SilaFastSaveGate.FirstText(results.Tables(1), "CustomerMaxMelsavel")
        End If

        If Not SkipSetUserHistory Then SetUserHistory(DocumentType_Sheet, OBJ.ToDec(EsalID.Text), "عرض إيصال", "عرض [ " & LblTitel.Text & " ]  رقم: [ " & OBJ.ToDec(EsalID.Text) & " ]  عند الساعة: " & Now & " ")

        ' The note line is prepended to the existing note, naming the sheet and the expense
        ' number.
        If OBJ.ToDec(FatoraMasrofID.Text) <> 0 And OBJ.ToDec(FatoraMasrofID.Text) <> TempFatoraMasrofID Then
            BtnSave.Enabled = False : BtnDelete.Enabled = False
            Dim SheetName = SilaFastSaveGate.FirstValue(results.Tables(2), "SheetName")
            EsalNote.Text = "ايصال مصروف على " & SheetName & " رقم : " & FatoraMasrofID.Text & vbNewLine & EsalNote.Text
        End If

        If OBJ.ToDec(DocumentWait.Text) = 1 Then BtnWaithigEsalMesg.Visible = True Else BtnWaithigEsalMesg.Visible = False

        ' Because this block runs after the expense check, its Else branch re-enables Save and
        ' Delete even when the expense check disabled them.
        If OBJ.ToDec(SilaFastSaveGate.FirstValue(results.Tables(3), "QaidDon")) = 1 Then
            ' When User converts to zero, the buttons keep whatever state they already had, and
            ' only the label is shown.
            If OBJ.ToDec(User) <> 0 Then
                BtnSave.Enabled = False
                BtnDelete.Enabled = False
            End If
            DonDocumentLable.Visible = True
        Else
            BtnSave.Enabled = True
            BtnDelete.Enabled = True
            DonDocumentLable.Visible = False
        End If

        ' The label needs both a return ID on the form and a row in Tables(4), meaning the return
        ' entry is not waiting and not deleted.
        If OBJ.ToDec(WelvezoReturnQaidID.Text) <> 0 AndAlso results.Tables(4).Rows.Count > 0 Then
            ReturnEsalDocumentLable.Visible = True
        Else
            ReturnEsalDocumentLable.Visible = False
        End If

        ' A deleted receipt always leaves Save enabled, whatever the checks above decided.
        If OBJ.ToDec(Del.Text) = 1 Then
            DeletedDocumentLable.Visible = True
            BtnSave.Enabled = True
        Else
            DeletedDocumentLable.Visible = False
        End If

        ' These flags are cleared once the loaded receipt has been fully applied.
        TempFatoraID = 0
        SkipSetNisba = False
    End Sub
    Private Sub BtnSearchEsal_Click(sender As Object, e As EventArgs) Handles BtnSearchEsal.Click
        ' The search is allowed when there is no user row or when ChEditHaraka is non-zero.
        If IsNothing(UserDr) OrElse UserDr("ChEditHaraka") <> 0 Then

            Dim SearchEsal As New FrmSearchEsal
            SearchEsal.DocumentType_Sheet = DocumentType_Sheet
            ' The search dialog also offers deleted receipts, which ApplyEsalExtras later flags
            ' with DeletedDocumentLable.
            SearchEsal.IncludeDeletedDocuments = True
            SearchEsal.ShowDialog()
            ' An EsalID of zero means the dialog closed without a selection, so nothing is loaded.
            If SearchEsal.EsalID <> 0 Then
                EsalID.Text = SearchEsal.EsalID : EsalID_KeyDown(Nothing, Nothing, False)
            End If
            SearchEsal.Dispose()

        End If
    End Sub
    Private Sub EsalID_DoubleClick(sender As Object, e As EventArgs) Handles EsalID.DoubleClick
        If IsNothing(UserDr) OrElse UserDr("ChEditHaraka") <> 0 Then
            ' Input that is not a number converts to zero and is ignored.
            Dim n = OBJ.ToDec(DevExpress.XtraEditors.XtraInputBox.Show("الـرجـاء إدخـال رقـم الإيـصال...", "الـبـحـث عـن إيـصال", ""))
            If n <> 0 Then
                ' The number is loaded only if a receipt with that ID exists for this form's
                ' DocumentType.
                If OBJ.CheckRecordExsist("SELECT EsalID FROM TblEsal WHERE EsalID=" & OBJ.ToDec(n) & " AND DocumentType=" & DocumentType_Sheet & "") Then
                    EsalID.Text = n : EsalID_KeyDown(Nothing, Nothing, False)
                Else
                    DevExpress.XtraEditors.XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الإيـصال", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End If
        End If
    End Sub
    Private Sub DocumentNo_DoubleClick(sender As Object, e As EventArgs) Handles DocumentNo.DoubleClick
        Dim n = DevExpress.XtraEditors.XtraInputBox.Show("الـرجـاء إدخـال رقـم المستند...", "الـبـحـث عـن إيـصال", "")
        ' A cancelled or empty prompt ends here without running a query.
        If IsNothing(n) OrElse n = "" Then Exit Sub
        ' Single quotes are doubled so the entered text stays inside the N'' literal. When several
        ' receipts share a document number, the descending order returns the newest EsalID.
        Dim SQL As String = "SELECT EsalID FROM TblEsal a WHERE DocumentNo=N'" & n.Replace("'", "''") & "' AND DocumentType=" & DocumentType_Sheet & " ORDER BY EsalID DESC"
        Dim r = OBJ.ToDec(OBJ.GetValue(SQL, "EsalID"))
        If r <> 0 Then
            EsalID.Text = r : EsalID_KeyDown(Nothing, Nothing, False)
        Else
            DevExpress.XtraEditors.XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم المستند", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub BtnPrev_Click(sender As Object, e As EventArgs) Handles BtnPrev.Click
        ' When DeferWhileFastSaving returns True, it has been given a lambda that repeats this
        ' click, so this call stops here.
        If DeferWhileFastSaving(Sub() BtnPrev_Click(sender, e)) Then Exit Sub
        Try
            If Not IsNothing(UserDr) AndAlso UserDr("ChEditHaraka") = 0 Then Exit Sub
            ' Each condition added below starts with " AND". The result limits navigation to the
            ' branch scope, to the user's own receipts when ShowAllDocument is 0, and to the
            ' user's cost center on both sides.
            Dim ConUserCon = VelratoBranchScope.DocumentCondition("BranchID")

            If Not IsNothing(UserDr) AndAlso UserDr("ShowAllDocument") = 0 Then
                ConUserCon &= " AND SaveUser=" & User
            End If

            If Not IsNothing(UserDr) AndAlso UserDr("TreeCostID") <> 0 Then
                ConUserCon &= " AND a.TreeCostID_ma=" & OBJ.ToDec(UserDr("TreeCostID")) & " AND a.TreeCostID_da=" & OBJ.ToDec(UserDr("TreeCostID"))
            End If
            Dim PrevNo As Integer = 0
            ' With no receipt loaded, Prev jumps to the newest visible receipt. Otherwise it goes
            ' to the largest EsalID below the current one.
            If OBJ.ToDec(EsalID.Text) = 0 Then
                Dim SQL As String
                SQL = "SELECT TOP(1) EsalID FROM TblEsal a WHERE 1=1 AND DocumentType=" & DocumentType_Sheet & ConUserCon & " ORDER BY EsalID DESC"
                PrevNo = OBJ.ToDec(OBJ.GetValue(SQL, "EsalID"))
            Else
                Dim SQL As String
                SQL = "SELECT TOP(1) EsalID FROM TblEsal a WHERE EsalID<" & OBJ.ToDec(EsalID.Text) & " AND DocumentType=" & DocumentType_Sheet & " " & ConUserCon & " ORDER BY EsalID DESC"
                PrevNo = OBJ.ToDec(OBJ.GetValue(SQL, "EsalID"))
            End If

            ' A result of zero means there is no earlier receipt, so the current one stays.
            If PrevNo = 0 Then Exit Sub
            ' The button stays disabled while the receipt loads. The Catch block re-enables it if
            ' loading throws.
            BtnPrev.Enabled = False
            EsalID.Text = PrevNo
            EsalID_KeyDown(Nothing, Nothing, False)
            BtnPrev.Enabled = True
        Catch ex As Exception
            BtnPrev.Enabled = True
            DevExpress.XtraEditors.XtraMessageBox.Show(ex.Message, "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    Private Sub BtnNext_Click(sender As Object, e As EventArgs) Handles BtnNext.Click
        If DeferWhileFastSaving(Sub() BtnNext_Click(sender, e)) Then Exit Sub
        Try
            If Not IsNothing(UserDr) AndAlso UserDr("ChEditHaraka") = 0 Then Exit Sub
            Dim ConUserCon = VelratoBranchScope.DocumentCondition("BranchID")
            If Not IsNothing(UserDr) AndAlso UserDr("ShowAllDocument") = 0 Then
                ConUserCon &= " AND SaveUser=" & User
            End If

            If Not IsNothing(UserDr) AndAlso UserDr("TreeCostID") <> 0 Then
                ConUserCon &= " AND a.TreeCostID_ma=" & OBJ.ToDec(UserDr("TreeCostID")) & " AND a.TreeCostID_da=" & OBJ.ToDec(UserDr("TreeCostID"))
            End If
            Dim NextNo As Integer = 0
            ' With no receipt loaded, Next jumps to the oldest visible receipt. Otherwise it goes
            ' to the smallest EsalID above the current one.
            If OBJ.ToDec(EsalID.Text) = 0 Then
                Dim SQL As String
                SQL = "SELECT TOP(1) EsalID FROM TblEsal a WHERE 1=1 AND DocumentType=" & DocumentType_Sheet & ConUserCon & " ORDER BY EsalID"
                NextNo = OBJ.ToDec(OBJ.GetValue(SQL, "EsalID"))
            Else
                Dim SQL As String
                SQL = "SELECT TOP(1) EsalID FROM TblEsal a WHERE EsalID>" & OBJ.ToDec(EsalID.Text) & " AND DocumentType=" & DocumentType_Sheet & ConUserCon & " ORDER BY EsalID"
                NextNo = OBJ.ToDec(OBJ.GetValue(SQL, "EsalID"))
            End If

            ' A result of zero means there is no later receipt, so the current one stays.
            If NextNo = 0 Then Exit Sub
            BtnNext.Enabled = False
            EsalID.Text = NextNo
            EsalID_KeyDown(Nothing, Nothing, False)
            BtnNext.Enabled = True
        Catch ex As Exception
            BtnNext.Enabled = True
            DevExpress.XtraEditors.XtraMessageBox.Show(ex.Message, "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub EsalAlQema_Leave(sender As Object, e As EventArgs) Handles EsalAlkhasm.Leave, EsalAlQema.Leave, WelvezoNaqlQema.Leave
        Dim CurrText As TextEdit = TryCast(sender, TextEdit)
        If IsNothing(CurrText) Then Exit Sub
        ' The trimmed text is evaluated by CalcQema, and the result is written back with the n3
        ' pattern, which gives three decimal places.
        CurrText.Text = OBJ.ToDec(CalcQema(CurrText.Text.Trim), "n3")
    End Sub
    Private Sub _Enter(sender As Object, e As EventArgs) Handles EsalAlkhasm.Enter, EsalAlQema.Enter
        Dim CurrText As TextEdit = TryCast(sender, TextEdit)
        ' Selecting all on entry means typing replaces the old amount instead of appending to it.
        CurrText.Select() : CurrText.SelectAll()
    End Sub
    Private Sub CurrEsalAlQema_TextChanged(sender As Object, e As EventArgs) Handles EsalAlQema.TextChanged
        ' SkipSetCurrSarf lets code change EsalAlQema without rewriting AlqemaText.
        If SkipSetCurrSarf = True Then Exit Sub
        ' A zero or non-numeric amount clears the words field instead of spelling out zero.
        If OBJ.ToDec(EsalAlQema.Text) = 0 Then AlqemaText.Text = "" : Exit Sub
        AlqemaText.Text = OBJ.NumericStrings(OBJ.ToDec(EsalAlQema.Text), SysCurrName, "جزء")
    End Sub
    Private Sub CurrEsalAlkhasm_TextChanged(sender As Object, e As EventArgs) Handles EsalAlkhasm.TextChanged
        ' While the user is typing, the Leave handler formats the value instead.
        If EsalAlkhasm.ContainsFocus Then Exit Sub
        ' Reformats to three decimals any value set while the field is not focused. Multiplying by
        ' one leaves the amount unchanged.
        EsalAlkhasm.Text = OBJ.ToDec(OBJ.ToDec(EsalAlkhasm.Text) * OBJ.ToDec(1), "n3")
    End Sub

End Class
