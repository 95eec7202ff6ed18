' Loads stored TblEsal documents into the form and moves between them. EsalID_KeyDown is the
' shared load routine: Enter in the EsalID box reaches it, and the search dialog, the EsalID and
' DocumentNo input boxes and the previous button call it with Nothing arguments. It resets the
' form through BtnNew_Click and applies hidden-tree and cashbox checks. It then fills the controls
' from one row query scoped by branch and by the user's cost center, and sets button and label
' states from the posting, deletion and linked-expense fields. The EnterNo handlers pick or read
' an admission number and pass it to LoadHospitalEnterNoAccount.
Imports System.Globalization
Imports DevExpress.XtraEditors
Partial Public Class FrmEsal
    Inherits DevExpress.XtraEditors.XtraForm

    '************************************************************************************************************************************************************************
    Private Sub EsalID_KeyDown(sender As Object, e As KeyEventArgs, Optional SkipSetUserHistory As Boolean = False) Handles EsalID.KeyDown
        ' A Nothing e marks a programmatic call, so it loads the same way Enter does; any other
        ' key is ignored.
        If IsNothing(e) OrElse e.KeyCode = Keys.Enter Then
            ' When DeferWhileFastSaving returns True, nothing loads now; it is handed a closure
            ' that repeats this exact call with the same arguments.
            If DeferWhileFastSaving(Sub() EsalID_KeyDown(sender, e, SkipSetUserHistory)) Then Return
            If OBJ.ToDec(EsalID.Text) <> 0 Then
                ' The number is kept before the reset, so it can be written back into the box even
                ' if BtnNew_Click changes it.
                Dim EsalIDText = OBJ.ToDec(EsalID.Text)

                Dim DataLoadedSuccessfully As Boolean
                ' SaveStatus.ReportLoaded is called only after this loading scope is disposed, and
                ' only when the row query succeeded.
                Using SaveStatus.BeginLoading()
                    ' The previous flag values are saved instead of assumed False, so a nested
                    ' load restores the outer caller's state rather than clearing it.
                    Dim PreviousLoadingState = IsLoadingEsal
                    Dim PreviousProgrammaticState = IsProgrammaticUpdate
                    IsLoadingEsal = True
                    IsProgrammaticUpdate = True
                    Try
                        ' The form is reset before any lookup, so a document rejected by the
                        ' checks below leaves a cleared form showing only the typed EsalID.
                        BtnNew_Click(Nothing, Nothing)
                        EsalID.Text = EsalIDText

                        '**************************************************
                        If IsNothing(UserDr) = False AndAlso UserDr("ShowHideTree") = 0 Then 'منع اظهار البيانات لشجرة الحسابات المخفية
                            ' The hidden flag is read separately for the TreeID_ma and TreeID_da
                            ' accounts of this document, and these checks run only for users whose
                            ' ShowHideTree is 0.
                            Dim Findtree_ma As String = "SELECT HideTree FROM TblTree WHERE TreeID=( SELECT TOP(1) TreeID_ma FROM TblEsal a WHERE EsalID=" & EsalID.Text & "  AND DocumentType=" & DocumentType_Sheet & " )"
                            Dim Hide_ma = OBJ.ToDec(OBJ.GetValue(Findtree_ma, "HideTree"))

                            Dim Findtree_da As String = "SELECT HideTree FROM TblTree WHERE TreeID=( SELECT TOP(1) TreeID_da FROM TblEsal a WHERE EsalID=" & EsalID.Text & "  AND DocumentType=" & DocumentType_Sheet & " )"
                            Dim Hide_da = OBJ.ToDec(OBJ.GetValue(Findtree_da, "HideTree"))

                            ' If either account is hidden, form types 8 and 12 require the user's
                            ' KhazenaID to equal TreeID_ma, and type 9 requires it to equal
                            ' TreeID_da; other form types pass. Example: Hide_ma = 1, type 9,
                            ' TreeID_da = 40, KhazenaID = 35 shows the message and exits.
                            If Hide_ma = 1 OrElse Hide_da = 1 Then
                                If FormType_Number = 8 Or FormType_Number = 12 Then ' Receipt يمنع اظهار البيانات لشجرة الحسابات المخزن فقط للمستخدم
                                    Dim FindtreeKhazena = "SELECT TOP(1) TreeID_ma FROM TblEsal a WHERE EsalID=" & EsalID.Text & "  AND DocumentType=" & DocumentType_Sheet & ""
                                    Dim khazena = OBJ.ToDec(OBJ.GetValue(FindtreeKhazena, "TreeID_ma"))
                                    If OBJ.ToDec(UserDr("KhazenaID")) <> khazena Then
                                        XtraMessageBox.Show("لا يمكن عرض هذا المستند, الرجاء التحقق من الصلاحيات والأمان", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                        ' Exit Sub still runs the Finally block and disposes the
                                        ' loading scope, but it skips the deleted-document UI
                                        ' update and ReportLoaded below.
                                        Exit Sub
                                    End If
                                ElseIf FormType_Number = 9 Then ' Payment يمنع اظهار البيانات لشجرة الحسابات المدين فقط للمستخدم
                                    Dim FindtreeKhazena = "SELECT TOP(1) TreeID_da FROM TblEsal a WHERE EsalID=" & EsalID.Text & "  AND DocumentType=" & DocumentType_Sheet & ""
                                    Dim khazena = OBJ.ToDec(OBJ.GetValue(FindtreeKhazena, "TreeID_da"))
                                    If OBJ.ToDec(UserDr("KhazenaID")) <> khazena Then
                                        XtraMessageBox.Show("لا يمكن عرض هذا المستند, الرجاء التحقق من الصلاحيات والأمان", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                        '**************************************************

                        Dim SQLWhere = VelratoBranchScope.DocumentCondition("a.BranchID")
                        ' A user TreeCostID of 0 means no cost-center restriction; otherwise both
                        ' the ma and the da cost centers must equal it, or the row is not found.
                        If IsNothing(UserDr) = False AndAlso OBJ.ToDec(UserDr("TreeCostID")) <> 0 Then
                            SQLWhere &= " AND a.TreeCostID_ma=" & OBJ.ToDec(UserDr("TreeCostID")) & " AND a.TreeCostID_da=" & OBJ.ToDec(UserDr("TreeCostID"))
                        End If

                        ' CurrSarf and Nisba setting are suppressed while the stored row is
                        ' written into the controls, so the loaded values stay; both flags are
                        ' cleared again after the fill.
                        SkipSetCurrSarf = True
                        SkipSetNisba = True
                        ' The aliases match control names on this form, such as TreeName_ma and
                        ' TreeName_da, and the trailing * supplies the remaining TblEsal columns.
                        Dim SQL As String = "Select " & VelratoPartyLinkService.AccountDisplaySql("a.TreeID_ma", "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_ma)") & " As TreeName_ma, " & VelratoPartyLinkService.AccountDisplaySql("a.TreeID_da", "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_da)") & " As TreeName_da, (Select TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID_ma) As TreeCostName_ma, (Select TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID_da) As TreeCostName_da, (SELECT CONVERT(nvarchar,GarmetraAmalID) + ' - ' + GarmetraAmalName FROM TblGarmetraAmal WHERE GarmetraAmalID=a.GarmetraAmalID) AS GarmetraAmalName, (SELECT GarmetraAmalState FROM TblGarmetraAmal WHERE GarmetraAmalID=a.GarmetraAmalID) AS GarmetraAmalState, (SELECT ProjectName FROM TblProject WHERE ProjectID=a.ProjectID) AS ProjectName, (SELECT BranchName FROM TblBranch WHERE BranchID=a.BranchID) AS BranchName, CurrSarf, (Select CurrName FROM TblCurrency WHERE CurrID=a.CurrID) As CurrName, (Select WelvezoDriverName FROM TblWelvezoDriver WHERE WelvezoDriverID=a.WelvezoDriverID) As WelvezoDriverName, (Select WelvezoNaqlCityName FROM TblWelvezoNaqlCity WHERE WelvezoNaqlCityID=a.WelvezoNaqlCityID) As WelvezoNaqlCityName,  * FROM TblEsal a WHERE EsalID=" & EsalID.Text & "  AND DocumentType=" & DocumentType_Sheet & "" & SQLWhere & ""

                        ' An empty ERR is treated as success; any other text is shown through the
                        ' error dialog and leaves DataLoadedSuccessfully False.
                        ERR = OBJ.GetDataRowByQuery(SQL, Me)
                        If ERR = "" Then
                            RestoreReceiptPartySelections()
                        End If
                        DataLoadedSuccessfully = ERR = ""
                        If ERR <> "" Then
                            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.",
                                                            New InvalidOperationException(ERR), "FrmEsal.EsalID_KeyDown", Me, ERR, "")
                        End If

                        SkipSetCurrSarf = False
                        SkipSetNisba = False

                        ' Receipt types 8 and 12 focus and refresh balances for the TreeID_da
                        ' side, and type 9 for the TreeID_ma side, because the party account sits
                        ' on opposite sides in these types.
                        If FormType_Number = 8 Or FormType_Number = 12 Then
                            TreeName_da.Select()
                            RefreshReceiptCurrencyBalances(OBJ.ToDec(TreeID_da.Text))
                            ApplyTreeContactInfo(TreeID_da.Text)
                        ElseIf FormType_Number = 9 Then
                            TreeName_ma.Select()
                            RefreshReceiptCurrencyBalances(OBJ.ToDec(TreeID_ma.Text))
                            ApplyTreeContactInfo(TreeID_ma.Text)
                        End If

                        '****************************************
                        If OBJ.ToDec(CurrID.Text) = SysCurrID Then
                            ' True selects the ma-side balance text and False the da side.
                            TreeMelsavel_ma.Text = ReceiptBranchBalanceText(True)
                            TreeMelsavel_da.Text = ReceiptBranchBalanceText(False)
                        Else
                            TreeMelsavel_ma.Text = ReceiptBranchBalanceText(True)
                            TreeMelsavel_da.Text = ReceiptBranchBalanceText(False)
                        End If
                        '****************************************

                        FillGrid()

                        ' Every caller shown here leaves SkipSetUserHistory False, so each
                        ' successful view is logged with the title, number and time.
                        If SkipSetUserHistory = False Then SetUserHistory(DocumentType_Sheet, OBJ.ToDec(EsalID.Text), "عرض إيصال", "عرض [ " & LblTitel.Text & " ]  رقم: [ " & OBJ.ToDec(EsalID.Text) & " ]  عند الساعة: " & Now & " ")

                        ' A document tied to a FatoraMasrofID other than TempFatoraMasrofID is
                        ' locked against save and delete, and its note is prefixed with the sheet
                        ' name and number. Example: FatoraMasrofID 15 with TempFatoraMasrofID 0
                        ' locks the document.
                        If OBJ.ToDec(FatoraMasrofID.Text) <> 0 And OBJ.ToDec(FatoraMasrofID.Text) <> TempFatoraMasrofID Then
                            BtnSave.Enabled = False
                            BtnDelete.Enabled = False
                            Dim SheetName As String = GetStaticSheetName(FatoraType.Text)
                            EsalNote.Text = "ايصال مصروف على " & SheetName & " رقم : " & FatoraMasrofID.Text & vbNewLine & EsalNote.Text
                        End If

                        If OBJ.ToDec(DocumentWait.Text) = 1 Then
                            BtnWaithigEsalMesg.Visible = True
                        Else
                            BtnWaithigEsalMesg.Visible = False
                        End If

                        ' The QaidDon lookup uses the QaidID just loaded into the form.
                        If OBJ.ToDec(OBJ.GetValue("SELECT QaidDon FROM TblQaidNo WHERE QaidID=" & QaidID.Text, "QaidDon")) = 1 Then 'اذا كان القيد مرحل
                            ' A User value of 0 keeps the save and delete buttons in their current
                            ' state on posted entries; every other user is locked out.
                            If OBJ.ToDec(User) <> 0 Then
                                BtnSave.Enabled = False 'ميمكن المستخدم من استدعاء المستند للتعديل عليه لكن لا يستطيع الحفظ
                                BtnDelete.Enabled = False 'ميمكن المستخدم من استدعاء المستند للتعديل عليه لكن لا يستطيع الحذف
                            End If
                            DonDocumentLable.Visible = True
                        Else
                            BtnSave.Enabled = True
                            BtnDelete.Enabled = True
                            DonDocumentLable.Visible = False
                        End If

                        ' This runs after the posting checks, so a deleted document always gets
                        ' BtnSave enabled, even when it is posted.
                        If OBJ.ToDec(Del.Text) = 1 Then
                            DeletedDocumentLable.Visible = True
                            BtnSave.Enabled = True
                        Else
                            DeletedDocumentLable.Visible = False
                        End If
                        TempFatoraID = 0
                    Finally
                        ' The flags are restored on every exit path, including the permission Exit
                        ' Sub and any exception.
                        IsLoadingEsal = PreviousLoadingState
                        IsProgrammaticUpdate = PreviousProgrammaticState
                    End Try
                End Using
                ' This runs after the loading flags are restored and outside the loading scope; a
                ' failed query still applies it using whatever Del now holds.
                SilaDeletedDocumentUi.Apply(Me, OBJ.ToDec(Del.Text) = 1)
                If DataLoadedSuccessfully Then SaveStatus.ReportLoaded()
            End If
        End If
    End Sub

    Private Sub PickHospitalAdmission()
        ' Nothing happens unless linking is allowed and the hospital group is visible, so hidden
        ' controls cannot trigger the picker.
        If Not HospitalAdmissionLinkAllowed() OrElse Not GroupHospital.Visible Then Return
        Using FrmPicker As New FrmMedicalAdmissions()
            FrmPicker.ConnectionString = MedicalClinicalSql.ConnectionString()
            FrmPicker.MinimizeBox = False
            ' Cancel or a ReturnedEnterNo of zero or less returns without touching EnterNo or
            ' loading any account.
            If FrmPicker.ShowDialog(Me) <> DialogResult.OK OrElse FrmPicker.ReturnedEnterNo <= 0 Then Return
            ' Invariant culture keeps the number as plain digits regardless of the user's regional
            ' settings.
            EnterNo.Text = FrmPicker.ReturnedEnterNo.ToString(CultureInfo.InvariantCulture)
        End Using

        ' The account load runs only after the picker has been disposed and an admission was
        ' chosen.
        LoadHospitalEnterNoAccount()
    End Sub

    Private Sub EnterNo_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EnterNo.ButtonClick
        PickHospitalAdmission()
    End Sub

    Private Sub EnterNo_DoubleClick(sender As Object, e As EventArgs) Handles EnterNo.DoubleClick
        PickHospitalAdmission()
    End Sub

    Private Sub EnterNo_KeyDown(sender As Object, e As KeyEventArgs) Handles EnterNo.KeyDown
        ' A Nothing e loads the account without moving focus; a real Enter also consumes the key
        ' and moves to CurrEsalAlQema with its text selected for typing.
        If IsNothing(e) OrElse e.KeyCode = Keys.Enter Then
            LoadHospitalEnterNoAccount()
            If Not IsNothing(e) Then
                e.Handled = True
                e.SuppressKeyPress = True
                CurrEsalAlQema.Select()
                CurrEsalAlQema.SelectAll()
            End If
        End If
    End Sub

    Private Sub BtnSearchEsal_Click(sender As Object, e As EventArgs) Handles BtnSearchEsal.Click
        ' IncludeDeletedDocuments lets deleted receipts be opened from search; their deleted state
        ' is shown by the load.
        Dim FrmSearchEsal As New FrmSearchEsal With {
            .DocumentType_Sheet = DocumentType_Sheet,
            .IncludeDeletedDocuments = True
        }
        FrmSearchEsal.ShowDialog()
        ' A returned EsalID of 0 means nothing was chosen; the dialog is disposed in either case.
        If FrmSearchEsal.EsalID <> 0 Then
            EsalID.Text = FrmSearchEsal.EsalID
            EsalID_KeyDown(Nothing, Nothing)
        End If
        FrmSearchEsal.Dispose()
    End Sub

    Private Sub EsalID_DoubleClick(sender As Object, e As EventArgs) Handles EsalID.DoubleClick
        Dim BoxText = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال رقـم الإيـصال...", "الـبـحـث عـن إيـصال", ""))
        If BoxText <> 0 Then
            ' The existence check uses only EsalID and DocumentType, so a number outside the
            ' user's branch or cost scope passes here but finds no row in the scoped load.
            If OBJ.CheckRecordExsist("SELECT EsalID FROM TblEsal WHERE EsalID=" & OBJ.ToDec(BoxText) & " AND DocumentType=" & DocumentType_Sheet & "") = True Then
                EsalID.Text = BoxText
                EsalID_KeyDown(Nothing, Nothing)
            Else
                XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الإيـصال", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
    End Sub

    Private Sub DocumentNo_DoubleClick(sender As Object, e As EventArgs) Handles DocumentNo.DoubleClick
        Dim LastGainNum As String = XtraInputBox.Show("الـرجـاء إدخـال رقـم المستند...", "الـبـحـث عـن إيـصال", "")
        If Not IsNothing(LastGainNum) AndAlso LastGainNum <> "" Then
            ' Quotes are doubled for the literal. When several documents share the number,
            ' descending order puts the highest EsalID first.
            Dim SQL = "SELECT EsalID FROM TblEsal a WHERE DocumentNo=N'" & LastGainNum.Replace("'", "''") & "' AND DocumentType=" & DocumentType_Sheet & " ORDER BY EsalID DESC"
            Dim BoxText = OBJ.ToDec(OBJ.GetValue(SQL, "EsalID"))
            If BoxText <> 0 Then
                EsalID.Text = BoxText
                EsalID_KeyDown(Nothing, Nothing)
            Else
                XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم المستند", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
    End Sub

    '************************************************************************************************************************************************************************
    Private Sub BtnPrev_Click(sender As Object, e As EventArgs) Handles BtnPrev.Click
        If DeferWhileFastSaving(Sub() BtnPrev_Click(sender, e)) Then Return
        Try
            Dim SQLWhere = VelratoBranchScope.DocumentCondition("BranchID")
            If IsNothing(UserDr) = False Then
                ' If the permission evaluator says this form type does not show other users'
                ' receipts, navigation only reaches documents saved by the current user.
                If SilaPermissionEvaluator.ShowsOtherUsersReceipts(FormType_Number) = False Then SQLWhere &= " AND SaveUser=" & User 'عرض مستندات المستخدم فقط
            End If

            If IsNothing(UserDr) = False AndAlso OBJ.ToDec(UserDr("TreeCostID")) <> 0 Then
                SQLWhere &= " AND a.TreeCostID_ma=" & OBJ.ToDec(UserDr("TreeCostID")) & " AND a.TreeCostID_da=" & OBJ.ToDec(UserDr("TreeCostID"))
            End If

            Dim Store As Integer = 0
            ' With no current EsalID the newest visible document is taken; otherwise it is the
            ' nearest lower visible one. Example: at 120, with 119 saved by another user and
            ' filtered out, it goes to 118.
            If OBJ.ToDec(EsalID.Text) = 0 Then
                Store = OBJ.ToDec(OBJ.GetValue("SELECT TOP(1) EsalID FROM TblEsal a WHERE 1=1 AND DocumentType=" & DocumentType_Sheet & SQLWhere & " ORDER BY EsalID DESC", "EsalID"))
            Else
                Dim SQL = "SELECT EsalID FROM TblEsal a WHERE EsalID<" & OBJ.ToDec(EsalID.Text) & " AND DocumentType=" & DocumentType_Sheet & " " & SQLWhere & " ORDER BY EsalID DESC"
                Store = OBJ.ToDec(OBJ.GetValue(SQL, "EsalID"))
            End If
            ' No earlier document means Store is 0, and the current form stays unchanged.
            If Store = 0 Then Exit Sub
            ' The button is disabled during the load to block repeated clicks; the Catch block
            ' enables it again if the load throws.
            BtnPrev.Enabled = False
            EsalID.Text = Store
            EsalID_KeyDown(Nothing, Nothing)
            BtnPrev.Enabled = True
        Catch ex As Exception
            BtnPrev.Enabled = True
            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.",
                                            ex, "FrmEsal.BtnPrev_Click", Me, ex.Message, "")
        End Try
    End Sub

End Class
