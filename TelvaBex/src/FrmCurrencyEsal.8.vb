' Handles deleting, starting a new record and reloading a currency receipt on a form with two
' sides, the _ma and _da fields, each with its own cost centre, currency and rate. Delete passes
' several gates: fast-save deferral, branch refusal, a zero ID, permission and confirmation. It
' then soft-deletes the receipt and its journal entry in one transaction, recalculates currency
' costs and reloads the same ID through EsalID_KeyDown. New clears the form inside a loading scope
' and fills defaults from the sheet settings, then the user row, then the system currency. Loading
' reads the header first and reads the extras only when that succeeds.
Imports DevExpress.XtraEditors
Imports System.Data.SqlClient

Partial Public Class FrmCurrencyEsal
    Inherits DevExpress.XtraEditors.XtraForm

    '///////// تعريف المتغيرات العامة

    ' قيم ورقة الضبط لكل المربعات (نسخة افتراضية يمكن استخدامها عند الجديد لإملاء الحقول)

    ' مراكز الكلفة لكل جهة حسب ورقة الضبط

#Region "Delete"

    Private Sub BtnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnDelete.Click
        ' While a fast save is running, the click is queued to rerun this same handler, so every
        ' check below runs again at that later time.
        If DeferWhileFastSaving(Sub() BtnDelete_Click(sender, e)) Then Exit Sub
        ' In a branch database a seeded receipt is refused before the ID, permission or
        ' confirmation checks run.
        If SilaBranchMode.IsBranchDatabase AndAlso
           SilaBranchMode.RefuseSeededDocument(Me, SilaBranchHeader.Receipt, OBJ.ToDec(EsalID.Text), DocumentType_Sheet, True) Then Exit Sub
        If OBJ.ToDec(EsalID.Text) = 0 Then Exit Sub

        If Not SilaPermissionEvaluator.CanExecuteReceipt(FormType_Number, "Delete", showError:=True) Then
            XtraMessageBox.Show("عذرًا... ليست لديك صلاحية حذف هذا الإيصال.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If XtraMessageBox.Show("هـل تريد تأكيد حذف الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.No Then Exit Sub

        ' SoftDeleteEsalAndQaid returns an empty string on commit and the exception message
        ' otherwise, so any non-blank ERR means nothing was committed.
        ERR = SoftDeleteEsalAndQaid()

        If ERR.Trim <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حذف السجل" & vbCrLf & ERR.Trim, "FrmCurrencyEsal.BtnDelete_Click", Me, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' Currency cost is recalculated only for a side whose currency differs from the system
        ' currency, once per side.
        If OBJ.ToDec(CurrID_ma.Text) <> SysCurrID Then CalcCurrCost(OBJ.ToDec(CurrID_ma.Text))
        If OBJ.ToDec(CurrID_da.Text) <> SysCurrID Then CalcCurrCost(OBJ.ToDec(CurrID_da.Text))
        ChargesRecalculateOtherCurrencies(Nothing)

        ' تعديل سجل تم الحذف
        Call SetTreeMelsavelByQaid(OBJ.ToDec(QaidID.Text))
        ' The history text is built before the reload below, so it records the title and number of
        ' the receipt that was just deleted.
        Dim pdata As String = "حذف [ " & LblTitel.Text & " ] " & "رقم: [ " & OBJ.ToDec(EsalID.Text) & " ]  " &
                        "عند الساعة:  " & Now & "  "

        SetUserHistory(DocumentType_Sheet, OBJ.ToDec(EsalID.Text), "حذف إيصال", pdata)
        ' Passing Nothing for e makes EsalID_KeyDown act as if Enter was pressed, reloading the
        ' same ID. True is passed so the reload skips user history and only the delete entry above
        ' is logged.
        EsalID_KeyDown(Nothing, Nothing, True)
    End Sub

    ''' <summary>
    ''' Runs three UPDATEs as one batch in a ReadCommitted transaction, so the receipt, its journal
    ''' entry and its entry number are flagged together or not at all. Only TblEsal is also matched
    ''' on document type. TblQaid and TblQaidNo match on QaidID alone. The outer Catch covers
    ''' failures in opening the connection or starting the transaction.
    ''' </summary>
    Private Function SoftDeleteEsalAndQaid() As String
        Try

            Using cn As New SqlConnection(OBJ.SQLconn.ConnectionString)
                cn.Open()
                Using tx As SqlTransaction = cn.BeginTransaction(Data.IsolationLevel.ReadCommitted)
                    Try
                        Using cmd As New SqlCommand(
                            "UPDATE TblEsal SET Del=1, DeleteUser=@deleteUser, DeleteDate=@deleteDate, DeleteTime=@deleteTime WHERE EsalID=@esalID AND DocumentType=@sheetID; " &
                            "UPDATE TblQaid SET Del=1 WHERE QaidID=@qaidID; " &
                            "UPDATE TblQaidNo SET Del=1 WHERE QaidID=@qaidID;",
                            cn, tx)
                            cmd.CommandTimeout = 30
                            cmd.Parameters.Add("@deleteUser", SqlDbType.BigInt).Value = CLng(OBJ.ToDec(User))
                            ' Date and time are stored as text, and the sizes 10 and 8 match the
                            ' lengths of the yyyy-MM-dd and HH:mm:ss formats.
                            cmd.Parameters.Add("@deleteDate", SqlDbType.NVarChar, 10).Value = Format(Now, "yyyy-MM-dd")
                            cmd.Parameters.Add("@deleteTime", SqlDbType.NVarChar, 8).Value = Format(Now, "HH:mm:ss")
                            cmd.Parameters.Add("@esalID", SqlDbType.BigInt).Value = CLng(OBJ.ToDec(EsalID.Text))
                            cmd.Parameters.Add("@sheetID", SqlDbType.BigInt).Value = CLng(OBJ.ToDec(DocumentType_Sheet))
                            cmd.Parameters.Add("@qaidID", SqlDbType.BigInt).Value = CLng(OBJ.ToDec(QaidID.Text))
                            cmd.ExecuteNonQuery()
                        End Using
                        tx.Commit()
                        Return ""
                    Catch transactionError As Exception
                        Try
                            ' A failing rollback is ignored so that the message returned is the
                            ' original error, not the rollback's.
                            tx.Rollback()
                        Catch
                        End Try
                        Return transactionError.Message
                    End Try
                End Using
            End Using
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

#End Region

#Region "New"

    ' الزر الأول جديد
    Private Sub BtnNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnNew.Click
        ' Runs before the deferral check, so the deleted-document look is cleared on the first
        ' click and again on the deferred rerun.
        SilaDeletedDocumentUi.Apply(Me, False)
        If DeferWhileFastSaving(Sub() BtnNew_Click(sender, e)) Then Exit Sub
        ' The loading scope ends at End Using. ReportNew is called after it, and only when no
        ' outer loading scope is still open.
        Using SaveStatus.BeginLoading()
            OBJ.ClearControls(Me, "CLEAR")
            SilaDimensionUi.ResetDocumentBranch(BranchID, BranchName, _sheetBranchId)
            _pendingPartyMa = Nothing
            _pendingPartyDa = Nothing

            '//////// تفعيل بؤرة التأشير

            If FormType_Number = 20 Then
                TreeName_da.Select()
            ElseIf FormType_Number = 19 Then
                TreeName_ma.Select()
            End If

            '//////// تصفير الحقول الخاصة

            SaveUser.Text = DBNull.Value.ToString
            SaveDate.Text = DBNull.Value.ToString
            SaveTime.Text = DBNull.Value.ToString

            '//////// تكويد الحقول العامة

            DocumentType.Text = DocumentType_Sheet                'نوع الايصال
            SaveDate.Text = Format(Now(), SysDateFormat)                        'التاريخ
            SaveTime.Text = Format(Now(), "HH:mm:ss")             'الوقت
            CurrEsalAlQema_da.Text = "0.000"                    'القيمة
            CurrEsalAlQema_ma.Text = "0.000"                     'القيمة

            '//////// تكويد الحقول الخاصة بقائمة المصاريف العامة والخاصة
            ' إملاء مركز الكلفة من ورقة الضبط
            If Sheet_EsalTreeCostID_ma <> 0 Or Sheet_EsalTreeCostID_da <> 0 Then
                If Sheet_EsalTreeCostID_ma <> 0 Then
                    TreeCostID_ma.Text = Sheet_EsalTreeCostID_ma
                    TreeCostName_ma.Text = TreeCostNameCached(Sheet_EsalTreeCostID_ma)
                ElseIf Not IsNothing(UserDr) AndAlso UserDr("TreeCostID") <> 0 Then
                    TreeCostID_ma.Text = UserDr("TreeCostID")
                    TreeCostName_ma.Text = TreeCostNameCached(OBJ.ToDec(UserDr("TreeCostID")))
                End If

                If Sheet_EsalTreeCostID_da <> 0 Then
                    TreeCostID_da.Text = Sheet_EsalTreeCostID_da
                    TreeCostName_da.Text = TreeCostNameCached(Sheet_EsalTreeCostID_da)
                ElseIf Not IsNothing(UserDr) AndAlso UserDr("TreeCostID") <> 0 Then
                    TreeCostID_da.Text = UserDr("TreeCostID")
                    TreeCostName_da.Text = TreeCostNameCached(OBJ.ToDec(UserDr("TreeCostID")))
                End If

            Else
                If Not IsNothing(UserDr) AndAlso UserDr("TreeCostID") <> 0 Then
                    TreeCostID_da.Text = UserDr("TreeCostID")
                    TreeCostID_ma.Text = UserDr("TreeCostID")
                    Dim treeCostName = TreeCostNameCached(OBJ.ToDec(UserDr("TreeCostID")))
                    TreeCostName_da.Text = treeCostName
                    TreeCostName_ma.Text = treeCostName
                End If
            End If

            ' Cost-centre names stay editable only with access to the cost-centre form and a
            ' non-zero ChangeTreeCost in the user row, or when there is no user row.
            If FormAccess("مراكز التكلفة", False) AndAlso (IsNothing(UserDr) OrElse UserDr("ChangeTreeCost") <> 0) Then
                TreeCostName_da.Enabled = True
                TreeCostName_ma.Enabled = True
            Else
                'user Permission
                TreeCostName_da.Enabled = False
                TreeCostName_ma.Enabled = False
            End If

            ' A sheet currency fixes both sides to that currency and makes the name read-only. The
            ' rate is the stored rate or 1, formatted n4, and the name shows as "name - rate". The
            ' variable treeCostName here holds the currency name. Without a sheet currency, both
            ' sides use the system currency at rate 1.0000.
            If Sheet_EsalCurrID <> 0 Then
                Dim treeCostName = CurrencyNameCached(Sheet_EsalCurrID)
                CurrSarf_da.Text = OBJ.ToDec(StoredCurrencyRateOrOne(Sheet_EsalCurrID), "n4")
                CurrName_da.Text = treeCostName & " - " & OBJ.ToDec(CurrSarf_da.Text, "n4")
                CurrID_da.Text = Sheet_EsalCurrID
                CurrName_da.ReadOnly = True

                CurrSarf_ma.Text = OBJ.ToDec(StoredCurrencyRateOrOne(Sheet_EsalCurrID), "n4")
                CurrName_ma.Text = treeCostName & " - " & OBJ.ToDec(CurrSarf_ma.Text, "n4")
                CurrID_ma.Text = Sheet_EsalCurrID
                CurrName_ma.ReadOnly = True

            Else
                CurrSarf_da.Text = OBJ.ToDec(1, "n4")
                CurrName_da.Text = SysCurrName & " - " & OBJ.ToDec(CurrSarf_da.Text, "n4")
                CurrID_da.Text = SysCurrID

                CurrSarf_ma.Text = OBJ.ToDec(1, "n4")
                CurrName_ma.Text = SysCurrName & " - " & OBJ.ToDec(CurrSarf_ma.Text, "n4")
                CurrID_ma.Text = SysCurrID
            End If

            SkipSetCurrSarf = False
            GroupDefultCurrQema.Text = "القيمة بـ : " & SysCurrName
            GroupControl2.Text = "القيمة بـ : " & SysCurrName

            ' Called after both currency IDs and rates are written, because it runs on the values
            ' just set.
            UpdateForeignRateField()

            IsReEnterQema_ma.IsOn = True

            'تكويد التواريخ
            DocumentDate.EditValue = Now.Date

            'تصفير الشبكة
            GridControl1.DataSource = Nothing
            GridControl2.DataSource = Nothing

            ' Charge binding comes after both grids are emptied, so no previous receipt's rows
            ' remain bound.
            ChargesBindNew()

            BtnSave.Enabled = True
            BtnDelete.Enabled = True
            DeletedDocumentLable.Visible = False
            DonDocumentLable.Visible = False

        End Using
        '- تقرير بإضافة سجل جديد
        If Not SaveStatus.IsLoading Then SaveStatus.ReportNew()
    End Sub

#End Region

#Region "Load"

    ''' <summary>
    ''' An empty cached name counts as a miss and falls back to a query. The ID is a Long, so only a
    ''' number is concatenated into the SQL.
    ''' </summary>
    Private Function TreeCostNameCached(treeCostId As Long) As String
        Dim cachedName = VelratoInvoiceStartupCache.GetTreeCostName(treeCostId)
        If cachedName <> "" Then Return cachedName
        Return OBJ.GetValue("SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=" & treeCostId, "TreeCostName")
    End Function

    ''' <summary>
    ''' Same cache-then-query lookup as TreeCostNameCached, reading the currency name from
    ''' TblCurrency.
    ''' </summary>
    Private Function CurrencyNameCached(currId As Long) As String
        Dim cachedName = VelratoInvoiceStartupCache.GetCurrencyName(currId)
        If cachedName <> "" Then Return cachedName
        Return OBJ.GetValue("SELECT CurrName FROM TblCurrency WHERE CurrID=" & currId, "CurrName")
    End Function

#End Region

    Private Sub QaidID_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles QaidID.DoubleClick
        ' A zero BarQaidMaly in the user row blocks opening the entry. With no user row the entry
        ' is allowed.
        If Not IsNothing(UserDr) AndAlso UserDr("BarQaidMaly") = 0 Then
            XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        If OBJ.ToDec(QaidID.Text) <> 0 Then
            ' Opens the linked journal entry in a modal journal form set to type 11, and disposes
            ' it once the dialog closes.
            Dim F = New FrmQaidMaly With {
                .SelectedQaidID = OBJ.ToDec(QaidID.Text),
                .MinimizeBox = False,
                .DocumentType_Sheet = 11,
                .FormType_Number = 11}
            F.ShowDialog()
            F.Dispose()
        Else
            ' With no linked entry, the entry number can be typed in by hand only when User is 0.
            If OBJ.ToDec(User) = 0 Then QaidID.Text = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال رقـم القيد...", "رقم القيد", ""))
        End If
    End Sub

#Region "LoadData"

    Private Sub EsalID_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs, Optional ByVal SkipSetUserHistory As Boolean = False) Handles EsalID.KeyDown
        ' A Nothing e counts as Enter, which is how the delete handler triggers a reload.
        If IsNothing(e) OrElse e.KeyCode = Keys.Enter Then
            If DeferWhileFastSaving(Sub() EsalID_KeyDown(sender, e, SkipSetUserHistory)) Then Exit Sub
            Dim headerLoaded As Boolean
            Using SaveStatus.BeginLoading()
                headerLoaded = LoadEsalHeader()
                ' Extras are read as one batch of queries and applied only after the header loads.
                ' The skip flag is passed through so reloads can skip logging history.
                If headerLoaded Then ApplyEsalExtras(SilaFastSaveGate.ReadBatch(OBJ.SQLconn.ConnectionString, EsalExtrasQueries()), SkipSetUserHistory)
                ' The deleted-document look is applied even when the header fails to load, based
                ' on whatever Del holds.
                SilaDeletedDocumentUi.Apply(Me, OBJ.ToDec(Del.Text) = 1)
            End Using
            ' ReportLoaded runs after the loading scope has closed, and only when the header
            ' loaded.
            If headerLoaded Then SaveStatus.ReportLoaded()

        End If

    End Sub

#End Region

End Class
