' Loads one receipt of the current document type into the form and moves between receipts.
' LoadEsalHeader checks the typed id, resets the form, refuses documents on hidden trees and fills
' the controls from one scoped query. EsalExtrasQueries builds a list of six queries in a fixed
' order, and ApplyEsalExtras reads the results back by table index, so the two must keep the same
' positions. Every search and navigation handler ends the same way: it writes an id into
' EsalID.Text and calls EsalID_KeyDown.
Imports DevExpress.XtraEditors

Partial Public Class FrmCurrencyEsal
    Inherits XtraForm

    ''' <summary>
    ''' Returns False when the typed id is zero or a side's tree is hidden. Otherwise it returns
    ''' True once the header query has run, whether or not that query reported an error text.
    ''' </summary>
    Private Function LoadEsalHeader() As Boolean
        If OBJ.ToDec(Me.EsalID.Text) = 0 Then Return False
        ' The id is saved before BtnNew_Click because that call resets the form. It is written
        ' back right after so the queries below can use it.
        Dim EsalID As Object = OBJ.ToDec(Me.EsalID.Text)
        BtnNew_Click(Nothing, Nothing)
        Me.EsalID.Text = EsalID
        If Not IsNothing(UserDr) Then
            ' Only users whose ShowHideTree is 0 get this check. The receipt is refused when
            ' either its ma tree or its da tree has HideTree equal to 1.
            If UserDr.Item("ShowHideTree") = 0 Then
                Dim Sql As String = "SELECT HideTree FROM TblTree WHERE TreeID=( SELECT TOP(1) TreeID_ma FROM TblEsal a WHERE EsalID=" & Me.EsalID.Text & " AND DocumentType=" & DocumentType_Sheet & " )"
                Dim HideTree_ma As Object = OBJ.ToDec(OBJ.GetValue(Sql, "HideTree"))
                Sql = "SELECT HideTree FROM TblTree WHERE TreeID=( SELECT TOP(1) TreeID_da FROM TblEsal a WHERE EsalID=" & Me.EsalID.Text & " AND DocumentType=" & DocumentType_Sheet & " )"
                Dim HideTree_da As Object = OBJ.ToDec(OBJ.GetValue(Sql, "HideTree"))
                If HideTree_ma = 1 OrElse HideTree_da = 1 Then
                    XtraMessageBox.Show("لا يمكن عرض هذا المستند, الرجاء التحقق من الصلاحيات والأمان", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
            End If
        End If

        ' Cond starts from the branch scope. A user bound to a cost centre also needs both sides
        ' to match that centre. For example, TreeCostID 4 adds "AND a.TreeCostID_ma=4 AND
        ' a.TreeCostID_da=4", so a receipt whose sides use different centres is not loaded.
        Dim Cond As String = VelratoBranchScope.DocumentCondition("a.BranchID")
        If Not IsNothing(UserDr) Then
            If UserDr.Item("TreeCostID") <> 0 Then
                Cond &= " AND a.TreeCostID_ma=" & OBJ.ToDec(UserDr.Item("TreeCostID")) & " AND a.TreeCostID_da=" & OBJ.ToDec(UserDr.Item("TreeCostID"))
            End If
        End If
        ' SkipSetCurrSarf is True only while the row is pushed into the controls. It is cleared
        ' before UpdateForeignRateField runs.
        SkipSetCurrSarf = True
        ' Each display name comes from a scalar subquery, so a missing lookup gives a null column
        ' and does not drop the row. Tree names take the form "TreeNum-TreeName".
        Dim Sql2 As String = "Select *, (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_ma) As TreeName_ma" _
            & ", (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_da) As TreeName_da" _
            & ", (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_Customer) AS TreeName_Customer" _
            & ", (Select TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID_ma) As TreeCostName_ma" _
            & ", (Select TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID_da) As TreeCostName_da" _
            & ", (SELECT CONVERT(nvarchar,GarmetraAmalID) + ' - ' + GarmetraAmalName FROM TblGarmetraAmal WHERE GarmetraAmalID=a.GarmetraAmalID) AS GarmetraAmalName" _
            & ", (SELECT GarmetraAmalState FROM TblGarmetraAmal WHERE GarmetraAmalID=a.GarmetraAmalID) AS GarmetraAmalState" _
            & ", (SELECT ProjectName FROM TblProject WHERE ProjectID=a.ProjectID) AS ProjectName" _
            & ", (SELECT BranchName FROM TblBranch WHERE BranchID=a.BranchID) AS BranchName" _
            & ", (Select CurrName FROM TblCurrency WHERE CurrID=a.CurrID_da) As CurrName_da" _
            & ", (Select CurrName FROM TblCurrency WHERE CurrID=a.CurrID_ma) As CurrName_ma" _
            & " FROM TblEsal a WHERE EsalID=" & Me.EsalID.Text & " AND DocumentType=" & DocumentType_Sheet & Cond
        ' The form itself is passed as the target for the row. An empty ERR means success; any
        ' other text is shown, and the load then carries on.
        ERR = OBJ.GetDataRowByQuery(Sql2, Me)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmCurrencyEsal.LoadEsalHeader", Me, MessageBoxIcon.Error)
        End If
        SkipSetCurrSarf = False
        UpdateForeignRateField()
        ' Only for type 20 with DocumentWait equal to 1, CurrCost_da is replaced by the service's
        ' moment cost, shown to three decimals. A null result keeps the loaded cost. An exception
        ' is reported but does not stop the load.
        If FormType_Number = 20 Then
            If OBJ.ToDec(DocumentWait.Text) = 1 Then
                Try
                    Dim MomentCost As Decimal? = SilaReceiptEntryService.WaitingDesktopCurrencySaleMomentCost(OBJ.SQLconn.ConnectionString, OBJ.ToDec(Me.EsalID.Text), OBJ.ToDec(DocumentType_Sheet))
                    If MomentCost.HasValue Then CurrCost_da.Text = OBJ.ToDec(MomentCost.Value, "n3")
                Catch ex As Exception
                    FrmVelratoErrorDetails.ShowFailure("تعذر قراءة تكلفة العملة الحالية. أعد تحميل الإذن قبل اعتماده.", ex, "FrmCurrencyEsal.LoadEsalHeader", Me, "", "")
                End Try
            End If
        End If

        ' Focus goes to the da tree for type 20 and to the ma tree for type 19. Other types leave
        ' focus where it was.
        If FormType_Number = 20 Then
            TreeName_da.Select()
        ElseIf FormType_Number = 19 Then
            TreeName_ma.Select()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Every branch yields exactly six queries in this order. Index 0 is the mobile number, 1 and 2
    ''' are grid balances for da then ma, 3 is the other side's TreeMelsavel, 4 is the balance per
    ''' currency, and 5 is QaidDon. For types other than 19 and 20, placeholders that return no rows
    ''' hold positions 0, 3 and 4.
    ''' </summary>
    Private Function EsalExtrasQueries() As List(Of String)
        Dim Q As New List(Of String)
        If FormType_Number = 20 OrElse FormType_Number = 19 Then
            Dim TreeID As Decimal = If(FormType_Number = 20, OBJ.ToDec(TreeID_da.Text), OBJ.ToDec(TreeID_ma.Text))
            ' A leading 0 is dropped and ContCode is put in front. For example, ContCode '44' with
            ' MobileNo '0123' gives '44123'.
            Q.Add("SELECT ContCode + CASE WHEN LEFT(MobileNo, 1) = '0' THEN SUBSTRING(MobileNo, 2, LEN(MobileNo) - 1) ELSE MobileNo END AS MobileNo FROM TblTree WHERE TreeID=" & TreeID)
        Else
            Q.Add("SELECT CONVERT(nvarchar(1),NULL) AS MobileNo WHERE 1=0")
        End If

        Q.Add(GridTreeMelsavelByCurrencySql(OBJ.ToDec(TreeID_da.Text), ""))
        Q.Add(GridTreeMelsavelByCurrencySql(OBJ.ToDec(TreeID_ma.Text), ""))

        If FormType_Number = 20 Then
            ' Type 20 takes the currency balance of the da tree and type 19 that of the ma tree.
            ' Both pass CurrID_da as the currency.
            Q.Add("SELECT TreeMelsavel FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_ma.Text))
            Q.Add(TreeMelsavelByCurrencySql(OBJ.ToDec(TreeID_da.Text), OBJ.ToDec(CurrID_da.Text), ""))
        ElseIf FormType_Number = 19 Then
            Q.Add("SELECT TreeMelsavel FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_da.Text))
            Q.Add(TreeMelsavelByCurrencySql(OBJ.ToDec(TreeID_ma.Text), OBJ.ToDec(CurrID_da.Text), ""))
        Else
            Q.Add("SELECT CONVERT(decimal(18,3),NULL) AS TreeMelsavel WHERE 1=0")
            Q.Add("SELECT CONVERT(decimal(18,3),NULL) AS TreeCurrMelsavel WHERE 1=0")
        End If
        Q.Add("SELECT QaidDon FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(QaidID.Text))

        Return Q
    End Function

    ''' <summary>
    ''' Only tables 0 and 5 of the results are read here. The balance fields are filled from
    ''' CurrencyBranchBalanceText after QueueCurrencyBranchBalances, and both fields get the same
    ''' text.
    ''' </summary>
    Private Sub ApplyEsalExtras(results As DataSet, SkipSetUserHistory As Boolean)
        If FormType_Number = 20 OrElse FormType_Number = 19 Then
            MobileNo.Text = SilaFastSaveGate.FirstText(results.Tables(0), "MobileNo")
        End If
        QueueCurrencyBranchBalances()
        If FormType_Number = 20 Then
            TreeMelsavel_ma.Text = CurrencyBranchBalanceText()
            TreeMelsavel_da.Text = CurrencyBranchBalanceText()
        ElseIf FormType_Number = 19 Then
            TreeMelsavel_ma.Text = CurrencyBranchBalanceText()
            TreeMelsavel_da.Text = CurrencyBranchBalanceText()
        End If

        ' The amount in words is built only for a non-zero amount. The currency name is the text
        ' before the first "-"; for example, "Dollar-USD" gives "Dollar".
        If OBJ.ToDec(CurrEsalAlQema_da.Text) = 0 Then AlqemaText_da.Text = "" Else AlqemaText_da.Text = OBJ.NumericStrings(OBJ.ToDec(CurrEsalAlQema_da.Text), CurrName_da.Text.Split("-")(0), "جزء")
        If OBJ.ToDec(CurrEsalAlQema_ma.Text) = 0 Then AlqemaText_ma.Text = "" Else AlqemaText_ma.Text = OBJ.NumericStrings(OBJ.ToDec(CurrEsalAlQema_ma.Text), CurrName_ma.Text.Split("-")(0), "جزء")

        ' Callers pass True to load a receipt without logging a view in the user history.
        If Not SkipSetUserHistory Then
            Dim Note As String = "عرض [ " & LblTitel.Text & " ]  رقم: [ " & OBJ.ToDec(EsalID.Text) & " ]  عند الساعة: " & Now & " "
            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(EsalID.Text), "عرض إيصال", Note)
        End If

        ' QaidDon equal to 1 shows the posted label. For a non-zero User it also disables Save and
        ' Delete. When User is 0 the buttons keep their current state.
        If OBJ.ToDec(SilaFastSaveGate.FirstValue(results.Tables(5), "QaidDon")) = 1 Then
            If OBJ.ToDec(User) <> 0 Then BtnSave.Enabled = False : BtnDelete.Enabled = False
            DonDocumentLable.Visible = True
        Else
            BtnSave.Enabled = True : BtnDelete.Enabled = True
            DonDocumentLable.Visible = False
        End If

        ' This runs after the posted check, so a deleted receipt gets Save re-enabled even when
        ' the posted lock had turned it off.
        If OBJ.ToDec(Del.Text) = 1 Then
            DeletedDocumentLable.Visible = True : BtnSave.Enabled = True
        Else
            DeletedDocumentLable.Visible = False
        End If
        ChargesBindLoaded()
    End Sub

    ''' <summary>
    ''' The search also lists deleted receipts. An EsalID of 0 from the dialog means nothing was
    ''' picked, and the dialog is disposed in either case.
    ''' </summary>
    Private Sub BtnSearchEsal_Click(sender As Object, e As EventArgs) Handles BtnSearchEsal.Click
        Dim Frm As New FrmSearchEsal
        Frm.DocumentType_Sheet = DocumentType_Sheet
        Frm.IncludeDeletedDocuments = True
        Frm.ShowDialog()
        If Frm.EsalID <> 0 Then
            Me.EsalID.Text = Frm.EsalID
            EsalID_KeyDown(Nothing, Nothing, False)
        End If
        Frm.Dispose()
    End Sub

    Private Sub EsalID_DoubleClick(sender As Object, e As EventArgs) Handles EsalID.DoubleClick
        ' The input goes through ToDec, so a cancel or a non-number becomes 0 and exits. The id
        ' must exist for this document type before it is loaded.
        Dim R As Object = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال رقـم الإيـصال...", "الـبـحـث عـن إيـصال", ""))
        If R = 0 Then Exit Sub
        If OBJ.CheckRecordExsist("SELECT EsalID FROM TblEsal WHERE EsalID=" & OBJ.ToDec(R) & " AND DocumentType=" & DocumentType_Sheet & "") Then
            Me.EsalID.Text = R
            EsalID_KeyDown(Nothing, Nothing, False)
        Else
            XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الإيـصال", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

    End Sub

    Private Sub DocumentNo_DoubleClick(sender As Object, e As EventArgs) Handles DocumentNo.DoubleClick
        Dim R As String = XtraInputBox.Show("الـرجـاء إدخـال رقـم المستند...", "الـبـحـث عـن إيـصال", "")
        If IsNothing(R) OrElse R = "" Then Exit Sub
        ' Single quotes are doubled to keep the literal intact. When several receipts share a
        ' document number, ORDER BY with GetValue picks the one with the highest EsalID.
        Dim Sql As String = "SELECT EsalID FROM TblEsal a WHERE DocumentNo=N'" & R.Replace("'", "''") & "' AND DocumentType=" & DocumentType_Sheet & " ORDER BY EsalID DESC"
        Dim EsalID As Object = OBJ.ToDec(OBJ.GetValue(Sql, "EsalID"))
        If EsalID <> 0 Then
            Me.EsalID.Text = EsalID
            EsalID_KeyDown(Nothing, Nothing, False)
        Else
            XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم المستند", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    Private Sub BtnPrev_Click(sender As Object, e As EventArgs) Handles BtnPrev.Click
        ' DeferWhileFastSaving receives a lambda that calls this handler again. When it returns
        ' True, the click ends here and the lambda is left to that method.
        If DeferWhileFastSaving(Sub() BtnPrev_Click(sender, e)) Then Exit Sub
        Try
            ' Cond0 combines the branch scope with a SaveUser filter, unless the permission allows
            ' other users' receipts, and with the cost-centre rule used when loading.
            Dim Cond0 As String = VelratoBranchScope.DocumentCondition("BranchID")
            If Not IsNothing(UserDr) Then
                If Not SilaPermissionEvaluator.ShowsOtherUsersReceipts(FormType_Number) Then
                    Cond0 &= " AND SaveUser=" & User
                End If
            End If
            If Not IsNothing(UserDr) Then
                If UserDr.Item("TreeCostID") <> 0 Then
                    Cond0 &= " AND a.TreeCostID_ma=" & OBJ.ToDec(UserDr.Item("TreeCostID")) & " AND a.TreeCostID_da=" & OBJ.ToDec(UserDr.Item("TreeCostID"))
                End If
            End If
            Dim EsalID As Integer
            ' With no current id, the newest receipt is chosen. Otherwise the largest id below the
            ' current one is chosen. A result of 0 means there is no earlier receipt, and nothing
            ' changes.
            If OBJ.ToDec(Me.EsalID.Text) = 0 Then
                Dim Sql As String = "SELECT TOP(1) EsalID FROM TblEsal a WHERE 1=1 AND DocumentType=" & DocumentType_Sheet & Cond0 & " ORDER BY EsalID DESC"
                EsalID = OBJ.ToDec(OBJ.GetValue(Sql, "EsalID"))
            Else
                Dim Sql As String = "SELECT TOP(1) EsalID FROM TblEsal a WHERE EsalID<" & OBJ.ToDec(Me.EsalID.Text) & " AND DocumentType=" & DocumentType_Sheet & " " & Cond0 & " ORDER BY EsalID DESC"
                EsalID = OBJ.ToDec(OBJ.GetValue(Sql, "EsalID"))
            End If
            If EsalID = 0 Then Exit Sub
            ' The button stays disabled while the receipt loads, so a repeated click cannot start
            ' a second move. The Catch re-enables it as well.
            BtnPrev.Enabled = False
            Me.EsalID.Text = EsalID
            EsalID_KeyDown(Nothing, Nothing, False)
            BtnPrev.Enabled = True
        Catch ex As Exception
            BtnPrev.Enabled = True
            DevExpress.XtraEditors.XtraMessageBox.Show(ex.Message, "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub BtnNext_Click(sender As Object, e As EventArgs) Handles BtnNext.Click
        ' Mirrors BtnPrev_Click with the same filters. With no current id it picks the lowest id;
        ' otherwise it picks the smallest id above the current one.
        If DeferWhileFastSaving(Sub() BtnNext_Click(sender, e)) Then Exit Sub
        Try
            Dim Cond0 As String = VelratoBranchScope.DocumentCondition("BranchID")
            If Not IsNothing(UserDr) Then
                If Not SilaPermissionEvaluator.ShowsOtherUsersReceipts(FormType_Number) Then
                    Cond0 &= " AND SaveUser=" & User
                End If
            End If
            If Not IsNothing(UserDr) Then
                If UserDr.Item("TreeCostID") <> 0 Then
                    Cond0 &= " AND a.TreeCostID_ma=" & OBJ.ToDec(UserDr.Item("TreeCostID")) & " AND a.TreeCostID_da=" & OBJ.ToDec(UserDr.Item("TreeCostID"))
                End If
            End If
            Dim EsalID As Integer
            If OBJ.ToDec(Me.EsalID.Text) = 0 Then
                Dim Sql As String = "SELECT TOP(1) EsalID FROM TblEsal a WHERE 1=1 AND DocumentType=" & DocumentType_Sheet & Cond0 & " ORDER BY EsalID"
                EsalID = OBJ.ToDec(OBJ.GetValue(Sql, "EsalID"))
            Else
                Dim Sql As String = "SELECT TOP(1) EsalID FROM TblEsal a WHERE EsalID>" & OBJ.ToDec(Me.EsalID.Text) & " AND DocumentType=" & DocumentType_Sheet & Cond0 & " ORDER BY EsalID"
                EsalID = OBJ.ToDec(OBJ.GetValue(Sql, "EsalID"))
            End If
            ' A result of 0 means there is no later receipt in scope, so the form stays on the
            ' current one.
            If EsalID = 0 Then Exit Sub
            BtnNext.Enabled = False
            Me.EsalID.Text = EsalID
            EsalID_KeyDown(Nothing, Nothing, False)
            BtnNext.Enabled = True
        Catch ex As Exception
            BtnNext.Enabled = True
            DevExpress.XtraEditors.XtraMessageBox.Show(ex.Message, "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

End Class
