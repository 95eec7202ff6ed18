' Deletes and resets a receipt form, and looks up cost-centre names. The delete handler runs its
' guards in order: fast-save deferral, a valid id, branch-database refusals, the user's delete
' permission and a confirmation. It then sets Del=1 on the receipt and its journal rows, stops if
' any command reported an error, and afterwards logs the deletion and reloads the form. The new
' handler clears the controls inside a loading scope, fills default values and reports the new
' state once loading has ended.
Imports DevExpress.XtraEditors
Imports ZaldaTor.Core

Partial Public Class FrmEsalHajez
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        ' The handler passes a call to itself, so the click can be repeated later; a True result
        ' ends this run.
        If DeferWhileFastSaving(Sub() BtnDelete_Click(sender, e)) Then Return
        ' An id that converts to 0 ends the delete without any message.
        If OBJ.ToDec(EsalID.Text, Nothing) = 0 Then   'حدد رقم سند بشكل صحيح
            Exit Sub
        End If
        ' Both branch-database refusals are checked before the permission check and before the
        ' confirmation prompt.
        If SilaBranchMode.IsBranchDatabase AndAlso _
SilaBranchMode.RefuseSeededDocument(Me, SilaBranchHeader.Receipt, OBJ.ToDec(EsalID.Text, Nothing), DocumentType_Sheet, True) Then Return
        If SilaBranchMode.IsBranchDatabase AndAlso _
SilaBranchMode.RefuseAnsweredDocument(Me, SilaBranchHeader.Receipt, OBJ.ToDec(EsalID.Text, Nothing), DocumentType_Sheet, True) Then Return
        ' With no UserDr row the permission check is skipped; a ChDeleteHaraka of 0 blocks the
        ' delete.
        If Not IsNothing(UserDr) Then
            If UserDr("ChDeleteHaraka") = 0 Then
                XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
        End If
        If XtraMessageBox.Show("هـل تريد تأكيد حذف الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then Exit Sub
        ' The DocumentType filter limits the change to this form's document type, even when
        ' another type shares the same EsalID.
        Dim Sql = "UPDATE TblEsal SET Del=1, DeleteUser=" & User & ", DeleteDate='" & Format(Now, "yyyy-MM-dd") & "', DeleteTime='" & Format(Now, "HH:mm:ss") & "' WHERE EsalID=" & OBJ.ToDec(EsalID.Text, Nothing) & " AND DocumentType=" & DocumentType_Sheet & ""
        ' Each command's error text is appended to ERR, so one blank check covers all three
        ' updates.
        ERR = OBJ.SqlCommand(Sql, False)
        ERR += OBJ.SqlCommand("UPDATE TblQaid SET Del=1 WHERE QaidID=" & OBJ.ToDec(QaidID.Text, Nothing), False)
        ERR += OBJ.SqlCommand("UPDATE TblQaidNo SET Del=1 WHERE QaidID=" & OBJ.ToDec(QaidID.Text, Nothing), False)
        If ERR.Trim <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حذف السجل" & vbNewLine & ERR.Trim, "FrmEsalHajez.BtnDelete_Click", Me, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' The printed flag is reset only after all three updates succeed, and the result of this
        ' command is not checked.
        OBJ.SqlCommand("UPDATE  TblEsal SET EsalPrinted=0 WHERE EsalID=" & OBJ.ToDec(EsalID.Text, Nothing) & " AND DocumentType=" & DocumentType_Sheet & "", False)

        ' This line and the history log read EsalID and QaidID before EsalID_KeyDown reloads the
        ' form at the end.
        SetTreeMelsavelByQaid(OBJ.ToDec(QaidID.Text, Nothing))
        Dim _Sql As String = "حذف [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(EsalID.Text, Nothing) & " ]  عند الساعة:  " & Now & "  "
        SetUserHistory(DocumentType_Sheet, OBJ.ToDec(EsalID.Text, Nothing), "حذف إيصال", _Sql)
        EsalID_KeyDown(Nothing, Nothing, True)
        TempFatoraID = 0
    End Sub

    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        ' This runs before the deferral check, so the deleted-document display is reset even when
        ' the click is deferred.
        SilaDeletedDocumentUi.Apply(Me, False)
        If DeferWhileFastSaving(Sub() BtnNew_Click(sender, e)) Then Return
        ' Default values are filled inside the loading scope; the new state is reported only after
        ' the scope closes and loading has ended.
        Using SaveStatus.BeginLoading()
            OBJ.ClearControls(Me, "CLEAR")
            _pendingPartyDa = Nothing
            SilaDimensionUi.ResetDocumentBranch(BranchID, BranchName, _sheetBranchId)

            If FormType_Number = 21 Then
                TreeName_da.Select()
            ElseIf FormType_Number = 22 Then
                TreeName_ma.Select()
            End If
            SaveUser.Text = DBNull.Value.ToString
            SaveDate.Text = DBNull.Value.ToString
            SaveTime.Text = DBNull.Value.ToString
            DocumentType.Text = DocumentType_Sheet
            SaveDate.Text = Format(Now, SysDateFormat)
            SaveTime.Text = Format(Now, "HH:mm:ss")
            EsalAlQema.Text = "0.000"


            ' The sheet setting takes priority over the user's default cost centre. Example: a
            ' sheet value of 0 and a _da value of 5 fall through to UserDr's TreeCostID for the
            ' _ma fields.
            If Sheet_EsalHajezTreeCostID <> 0 Or Sheet_EsalHajezTreeCostID_da <> 0 Then
                If Sheet_EsalHajezTreeCostID <> 0 Then
                    TreeCostID_ma.Text = Sheet_EsalHajezTreeCostID
                    TreeCostName_ma.Text = TreeCostNameCached(Sheet_EsalHajezTreeCostID)
                ElseIf IsNothing(UserDr) = False Then
                    If UserDr("TreeCostID") <> 0 Then
                        TreeCostID_ma.Text = UserDr("TreeCostID")
                        TreeCostName_ma.Text = TreeCostNameCached(OBJ.ToDec(UserDr("TreeCostID"), Nothing))
                    End If
                End If
            ElseIf IsNothing(UserDr) = False Then
                If UserDr("TreeCostID") <> 0 Then
                    TreeCostID_ma.Text = UserDr("TreeCostID")
                    TreeCostName_ma.Text = TreeCostNameCached(OBJ.ToDec(UserDr("TreeCostID"), Nothing))
                End If
            End If
            ' The cost-centre name stays locked when the form has no cost-centre access or the
            ' user's ChangeTreeCost is 0.
            If GlobalVariables.FormAccess("مراكز التكلفة", False) = False OrElse (IsNothing(UserDr) = False AndAlso UserDr("ChangeTreeCost") = 0) Then
                TreeCostName_ma.Enabled = False
            Else
                TreeCostName_ma.Enabled = True
            End If

            ' Sheet_WelvezoHajezType is 1-based and 0 means none: a value of 2 selects index 1 and
            ' locks the combo.
            If Sheet_WelvezoHajezType Then
                WelvezoHajezType.SelectedIndex = Sheet_WelvezoHajezType - 1
                WelvezoHajezType.Enabled = False
            Else
                WelvezoHajezType.SelectedIndex = -1
                WelvezoHajezType.Enabled = True
            End If
            ' On form type 21, the user's KhazenaID fills TreeID_ma only when that field is still
            ' empty or 0.
            If FormType_Number = 21 AndAlso IsNothing(UserDr) = False AndAlso OBJ.ToDec(UserDr("KhazenaID"), Nothing) <> 0 AndAlso OBJ.ToDec(TreeID_ma.Text, Nothing) = 0 Then
                TreeID_ma.Text = UserDr("KhazenaID")
                TreeName_ma.Text = OBJ.GetValue("SELECT TreeName FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID_ma.Text, Nothing), "TreeName")
            End If
            ' The first hold type forces the first item in both the WelvezoAlsefa and
            ' WelvezoFactory lists.
            If WelvezoHajezType.SelectedIndex = 0 Then
                WelvezoAlsefa.SelectedIndex = 0
                WelvezoFactory.SelectedIndex = 0
            End If
            SkipSetCurrSarf = False
            DocumentDate.EditValue = Now.Date

            ChDriverCost.Enabled = True
            WelvezoHajezKmia.Enabled = True
            WelvezoNaqlQema.Enabled = True
            BtnSave.Enabled = True
            BtnDelete.Enabled = True

            DeletedDocumentLable.Visible = False
            DonDocumentLable.Visible = False
            ReturnEsalDocumentLable.Visible = False
            BtnWaithigEsalMesg.Visible = False
            TreeName_da.Select()
            SkipSetNisba = False
        End Using
        If Not SaveStatus.IsLoading Then SaveStatus.ReportNew()
    End Sub

    ''' <summary>
    ''' An empty result from the startup cache falls back to a TblTreeCost query. A name that is
    ''' cached as an empty string always causes that query.
    ''' </summary>
    Private Function TreeCostNameCached(treeCostId As Long) As String
        Dim cachedName As String = VelratoInvoiceStartupCache.GetTreeCostName(treeCostId)
        If cachedName <> "" Then Return cachedName
        Return OBJ.GetValue("SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=" & treeCostId, "TreeCostName")
    End Function

End Class
