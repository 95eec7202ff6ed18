' Loads and prints documents stored in TblEsal under this form's DocumentType_Sheet. The print
' handler first makes sure the on-screen document is saved or reloaded. It then builds the report
' from a stored layout and a fresh database read, adds branch header data, the user's signature
' and form fields, logs the print, flags the row as printed, and either prints or previews each
' copy. Loading goes through EsalID_KeyDown, which wraps LoadEsalHeader and a batched read of
' extras in a SaveStatus loading scope. Both entry points defer themselves while a fast save is
' running and re-enter with the same arguments once it ends.
Imports DevExpress.XtraEditors
Imports System.Drawing.Printing

Partial Public Class FrmEsalHajez
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Print Section"

    ''' <summary>
    ''' Left click prints straight to the default printer when direct printing is on, right click
    ''' opens a preview, and a call with a Nothing event is treated like a left click.
    ''' </summary>
    Private Sub BtnPrint_MouseDown(sender As Object, e As MouseEventArgs) Handles BtnPrint.MouseDown
        ' If a fast save is in progress, the same call with the same sender and event is queued
        ' and this run stops.
        If DeferWhileFastSaving(Sub() BtnPrint_MouseDown(sender, e)) Then Exit Sub
        ' The flag is set elsewhere when a fast save finishes before this print, so the
        ' save/reload block is skipped once, and clearing it makes the next click run normally.
        If _printAfterFastSave Then _printAfterFastSave = False : GoTo PrintNow
        '========================================
        If OBJ.ToDec(EsalID.Text) = 0 Then
            ' A new document (ID 0) is saved first so the print query below has a row to read; if
            ' that save is still pending, printing is deferred and resumes after it.
            BtnSave_Click(Nothing, Nothing)
            If FastSaveGate.Pending Then FastSaveGate.Defer(Sub() BtnPrint_MouseDown(sender, e)) : Exit Sub
        ElseIf Not IsNothing(UserDr) AndAlso UserDr("ChEditHaraka") = 1 Then
            ' Users with ChEditHaraka = 1 have their current edits saved before printing; for
            ' other users the document is reloaded from the database instead.
            BtnSave_Click(Nothing, Nothing)
        Else
            ' A Nothing event makes the key handler reload the document as if Enter had been
            ' pressed.
            EsalID_KeyDown(Nothing, Nothing)
        End If
        '========================================
PrintNow:
        Dim PrinterName As String
        ' A new PrinterSettings reports the system default printer, which is used later for direct
        ' printing.
        PrinterName = New PrinterSettings().PrinterName
        '========================================
        Dim RepName As String = "RptEsalHajez"
        Dim DocType As Integer = DocumentType_Sheet
        Dim RPT As New RptEsalHajez()
        ' The layout is read from the designer's store by report name and document type and
        ' applied before any data or parameters are set.
        Dim layoutBytes As Byte() = FrmReportsDesigner.LoadLayoutXmlBytesReadOnly(RepName, DocType)
        FrmReportsDesigner.ApplyLayoutFromXmlBytes(RPT, layoutBytes)
        '========================================
        Dim sqlSTR As String = ("SELECT *, " & VelratoPartyLinkService.AccountDisplaySql("a.TreeID_ma", "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_ma)") & " AS TreeName_ma, " & VelratoPartyLinkService.AccountDisplaySql("a.TreeID_da", "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_da)") & " AS TreeName_da, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID_ma) AS TreeCostName_ma, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID_da) AS TreeCostName_da, (SELECT ProjectName FROM TblProject WHERE ProjectID=a.ProjectID) AS ProjectName, (SELECT BranchName FROM TblBranch WHERE BranchID=a.BranchID) AS BranchName FROM TblEsal a WHERE EsalID=" & OBJ.ToDec(EsalID.Text) & " AND DocumentType=" & DocumentType_Sheet & "")

        ' The report data is read back from the database, not from the controls; if no row matches
        ' (for example ID 0 after a failed save), nothing is printed and nothing is logged.
        Dim Sheet As DataTable = OBJ.GetDataTable(sqlSTR)
        If IsNothing(Sheet) OrElse Sheet.Rows.Count = 0 Then Exit Sub
        RPT.DataSource = Sheet
        ''========================================
        Dim FatoraTitel As String = ""
        Dim FatoraSubTitel As String = ""
        Dim Adress As String = ""
        Dim FatoraTitel_2 As String = ""
        Dim FatoraSubTitel_2 As String = ""
        Dim Adress_2 As String = ""
        Dim Note As String = ""
        Dim LogoSetting As String = ""
        ' All header values stay empty when the branch has no info row.
        Dim BranchData As DataTable = VelratoBranchInfoProvider.ReadInfo(BranchID.Text)
        If Not IsNothing(BranchData) AndAlso BranchData.Rows.Count > 0 Then
            FatoraTitel = BranchData.Rows(0)("Titel").ToString()
            FatoraSubTitel = BranchData.Rows(0)("SubTitel").ToString()
            Adress = BranchData.Rows(0)("Adress").ToString()
            FatoraTitel_2 = BranchData.Rows(0)("Titel_2").ToString()
            FatoraSubTitel_2 = BranchData.Rows(0)("SubTitel_2").ToString()
            Adress_2 = BranchData.Rows(0)("Adress_2").ToString()
            Note = BranchData.Rows(0)("Note").ToString()
            ' The decimal setting is held as text, so "" means no branch row and leaves the
            ' layout's logo alignment untouched; 0, 1 and 2 select centre, right and left.
            LogoSetting = OBJ.ToDec(BranchData.Rows(0)("LogoSetting"))
        End If
        RPT.Logo.ImageUrl = Application.StartupPath & "\rsc\" & VelratoBranchInfoProvider.LogoFile(BranchID.Text)

        RPT.Parameters("FatoraTitel").Value = FatoraTitel
        RPT.Parameters("FatoraSubTitel").Value = FatoraSubTitel
        RPT.Parameters("Adress").Value = Adress
        RPT.Parameters("FatoraTitel_2").Value = FatoraTitel_2
        RPT.Parameters("FatoraSubTitel_2").Value = FatoraSubTitel_2
        RPT.Parameters("Adress_2").Value = Adress_2
        RPT.Parameters("Note").Value = Note
        If LogoSetting = "" Then
        ElseIf LogoSetting = 0 Then
            RPT.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleCenter
        ElseIf LogoSetting = 1 Then
            RPT.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleRight
        ElseIf LogoSetting = 2 Then
            RPT.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleLeft
        End If
        Dim UserSingPath As String = OBJ.GetValue("SELECT UserSingPath FROM TblUser WHERE UserNo=" & User, "UserSingPath")
        RPT.UserSingImage.ImageUrl = Application.StartupPath & "\rsc\" & UserSingPath
        ' The signature image URL is set even when the path is empty; the signature label is
        ' hidden only when a path exists.
        If UserSingPath <> "" Then RPT.XrLabelUserSing.Visible = False
        ' The driver and union labels and cells are shown only when the city name contains one
        ' fixed city; otherwise all four are hidden.
        If Not WelvezoNaqlCityName.Text.Trim.Contains("زليتن") Then
            RPT.XrLabelDriver.Visible = False : RPT.XrLabelCellDriver.Visible = False : RPT.XrLabelNaqaba.Visible = False : RPT.XrLabelCellNaqaba.Visible = False
        End If
        RPT.Parameters("ReportTitel").Value = LblTitel.Text
        RPT.Parameters("UserName").Value = UserCaption
        ' TreeName comes from the box the user fills: TreeName_da for form 21, TreeName_ma for form
        ' 22. TreeName2 comes from the stored row: ma for form 21, da for form 22. Other form
        ' types leave both parameters unset.
        If FormType_Number = 21 Then
            RPT.Parameters("TreeName").Value = TreeName_da.Text.Trim
            RPT.Parameters("TreeName2").Value = Sheet.Rows(0)("TreeName_ma")
        ElseIf FormType_Number = 22 Then
            RPT.Parameters("TreeName").Value = TreeName_ma.Text.Trim
            RPT.Parameters("TreeName2").Value = Sheet.Rows(0)("TreeName_da")
        End If
        RPT.Parameters("WelvezoAlsefa").Value = WelvezoAlsefa.Text.Trim
        RPT.Parameters("WelvezoHajezType").Value = WelvezoHajezType.Text.Trim
        RPT.Parameters("WelvezoNaqlCityName").Value = WelvezoNaqlCityName.Text.Trim
        ' The amount in EsalAlQema is converted to its written-out form using the system currency
        ' name.
        RPT.Parameters("CharTotal").Value = OBJ.NumericStrings(OBJ.ToDec(EsalAlQema.Text), SysCurrName, "جزء")
        '========================================
        'So This for Documents that Printed Since Adding Field PrintCopy recoded when It Printd
        Dim PrintRepeater As Double = Val(OBJ.GetValue("SELECT TOP(1) EsalPrinted FROM TblEsal WHERE Del<>1 AND EsalID=" & OBJ.ToDec(EsalID.Text) & " AND DocumentType=" & DocumentType_Sheet & "", "EsalPrinted"))
        ' EsalPrinted = 1 means an earlier print already flagged the row, so this print carries
        ' the repeat caption; on a first print the parameter keeps its layout value.
        If PrintRepeater = 1 Then RPT.Parameters("PrintRepeater").Value = "طباعة مكررة"
        ' The history entry differs for a repeat versus a first print, and none is written for ID
        ' 0.
        If PrintRepeater = 1 Then
            If OBJ.ToDec(EsalID.Text) <> 0 Then
                Dim LogHistoryName As String = "طباعة مكررة لـ" & " [ " & LblTitel.Text & " ]  رقم: [ " & OBJ.ToDec(EsalID.Text) & " ]  عند الساعة: " & Now & " "
                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(EsalID.Text), "طباعة طباعة مكررة  ", LogHistoryName)
            End If
        Else
            If OBJ.ToDec(EsalID.Text) <> 0 Then
                Dim LogHistoryName As String = "طباعة [ " & LblTitel.Text & " ]" & " رقم: [ " & OBJ.ToDec(EsalID.Text) & " ]  عند الساعة: " & Now & " "
                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(EsalID.Text), "طباعة إيصال  ", LogHistoryName)
            End If
        End If
        ' The row is flagged only after the flag was read above; reversing the order would mark
        ' even the first print as a repeat. Rows with Del = 1 are neither read nor flagged.
        Dim SqlSTR1 As String = "UPDATE  TblEsal SET EsalPrinted=1 WHERE Del<>1 AND EsalID=" & OBJ.ToDec(EsalID.Text) & " AND DocumentType=" & DocumentType_Sheet & ""
        OBJ.SqlCommand(SqlSTR1, False)
        '========================================
        Dim CopyCount As Long = Sheet_EsalHajezPrintCopy
        If CopyCount = 0 Then CopyCount = 1
        For i As Integer = 1 To CopyCount
            RPT.Parameters("PrintCaption").Value = "إيــصـال قـبـــض"
            ' A PaperType of 2 (2 - 1 = 1) switches every copy to landscape A5 with 20-unit left
            ' and right margins.
            If Not IsNothing(UserDr) AndAlso OBJ.ToDec(ProgDr("PaperType")) - 1 = 1 Then
                RPT.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A5
                RPT.Landscape = True
                RPT.PrintingSystem.Document.AutoFitToPagesWidth = 1
                RPT.Margins.Right = 20
                RPT.Margins.Left = 20
            End If
            ''========================================
            If ProgDr("PrintFatoraDirect") = 1 OrElse IsNothing(e) Then
                ' In direct mode a left click or a Nothing event prints, a right click previews,
                ' and any other button does nothing.
                Dim CanPrint As Boolean = (IsNothing(e) OrElse e.Button = Windows.Forms.MouseButtons.Left)
                If CanPrint Then
                    VelratoDocumentStateMark.ApplyToReport(RPT, Me)
                    RPT.CreateDocument()
                    RPT.PrintingSystem.ShowPrintStatusDialog = False
                    RPT.PrintingSystem.ShowMarginsWarning = False
                    VelratoDocumentStateMark.ApplyToReport(RPT, Me)
                    RPT.Print(PrinterName)
                ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                    ' The preview form receives the title, document number, mobile number and
                    ' account ID: TreeID_da for form 21, TreeID_ma for form 22, and none for other
                    ' form types.
                    RPT.DisplayName = LblTitel.Text & " رقـم " & EsalID.Text
                    FrmReport.DocumentTitel = LblTitel.Text & " رقـم "
                    FrmReport.DocumentNo = EsalID.Text
                    If FormType_Number = 21 Then
                        FrmReport.HesabNum = TreeID_da.Text
                    ElseIf FormType_Number = 22 Then
                        FrmReport.HesabNum = TreeID_ma.Text
                    End If
                    FrmReport.reciver_number = MobileNo.Text
                    VelratoDocumentStateMark.ApplyToReport(RPT, Me)
                    RPT.CreateDocument()
                    FrmReport.docViewer.DocumentSource = RPT
                    FrmReport.docViewer.Refresh()
                    FrmReport.ShowDialog()
                End If
            Else
                ' With direct printing off, any mouse button opens the preview dialog.
                RPT.DisplayName = LblTitel.Text & " رقـم " & EsalID.Text
                FrmReport.DocumentTitel = LblTitel.Text & " رقـم "
                FrmReport.DocumentNo = EsalID.Text
                If FormType_Number = 21 Then
                    FrmReport.HesabNum = TreeID_da.Text
                ElseIf FormType_Number = 22 Then
                    FrmReport.HesabNum = TreeID_ma.Text
                End If
                FrmReport.reciver_number = MobileNo.Text
                VelratoDocumentStateMark.ApplyToReport(RPT, Me)
                RPT.CreateDocument()
                FrmReport.docViewer.DocumentSource = RPT
                FrmReport.docViewer.Refresh()
                FrmReport.ShowDialog()
            End If
        Next
        ''========================================

        If MinimizeBox = False Then Me.Close()
    End Sub
#End Region

    ''' <summary>
    ''' Opens the linked journal entry as a modal dialog, provided the user's BarQaidMaly permission
    ''' is not 0.
    ''' </summary>
    Private Sub QaidID_DoubleClick(sender As Object, e As EventArgs) Handles QaidID.DoubleClick
        If Not IsNothing(UserDr) AndAlso UserDr("BarQaidMaly") = 0 Then
            XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub
        End If
        If OBJ.ToDec(QaidID.Text) <> 0 Then
            ' The entry form is opened with document and form type 11 and MinimizeBox = False.
            Dim FrmName = New FrmQaidMaly With {
                .SelectedQaidID = OBJ.ToDec(QaidID.Text),
                .MinimizeBox = False,
                .DocumentType_Sheet = 11,
                .FormType_Number = 11
            }
            FrmName.ShowDialog()
            ' The dialog is disposed as soon as ShowDialog returns.
            FrmName.Dispose()
        Else
            ' With no linked entry, only a User value of 0 may type an ID, which is converted with
            ' ToDec.
            If OBJ.ToDec(User) = 0 Then QaidID.Text = OBJ.ToDec(DevExpress.XtraEditors.XtraInputBox.Show("الـرجـاء إدخـال رقـم القيد...", "رقم القيد", ""))
        End If
    End Sub

    ''' <summary>
    ''' Reloads the document in EsalID when Enter is pressed or when called with a Nothing event;
    ''' other keys are ignored.
    ''' </summary>
    Private Sub EsalID_KeyDown(sender As Object, e As KeyEventArgs, Optional SkipSetUserHistory As Boolean = False) Handles EsalID.KeyDown
        If IsNothing(e) OrElse e.KeyCode = Keys.Enter Then
            If DeferWhileFastSaving(Sub() EsalID_KeyDown(sender, e, SkipSetUserHistory)) Then Exit Sub
            Dim LoadOK As Boolean
            ' The loading scope is disposed by Using before ReportLoaded runs, so the loaded
            ' status is reported only after loading has fully ended.
            Using SaveStatus.BeginLoading()
                LoadOK = LoadEsalHeader()
                ' Extras are read in one batch over the main connection string, and only when the
                ' header loaded and passed the access checks.
                If LoadOK Then ApplyEsalExtras(SilaFastSaveGate.ReadBatch(OBJ.SQLconn.ConnectionString, EsalExtrasQueries()), SkipSetUserHistory)
                ' The deleted-document UI is applied even when loading failed, using whatever is
                ' in Del at that point.
                SilaDeletedDocumentUi.Apply(Me, OBJ.ToDec(Del.Text) = 1)
            End Using
            If LoadOK Then SaveStatus.ReportLoaded()
        End If
    End Sub

    ''' <summary>
    ''' Returns False for ID 0 or denied access, and True otherwise, even when the query reports an
    ''' error.
    ''' </summary>
    Private Function LoadEsalHeader() As Boolean
        If OBJ.ToDec(EsalID.Text) = 0 Then Return False
        Dim CurrEsalID = OBJ.ToDec(EsalID.Text)
        ' BtnNew_Click resets the whole form, EsalID included, so the ID is saved beforehand and
        ' written back afterwards.
        Call BtnNew_Click(Nothing, Nothing)
        EsalID.Text = CurrEsalID
        SkipSetNisba = True
        ' This check applies only to users with ShowHideTree = 0, and only when either account on
        ' the receipt is hidden. Form 21 allows the receipt only if the user's KhazenaID equals
        ' TreeID_ma. Form 22 allows it only if the user's KhazenaID equals TreeID_da.
        If Not IsNothing(UserDr) AndAlso UserDr("ShowHideTree") = 0 Then
            Dim SQLSTR0 As String = "SELECT HideTree FROM TblTree WHERE TreeID=( SELECT TOP(1) TreeID_ma FROM TblEsal a WHERE EsalID=" & EsalID.Text & "  AND DocumentType=" & DocumentType_Sheet & " )"
            Dim SQLSTR1 As String = "SELECT HideTree FROM TblTree WHERE TreeID=( SELECT TOP(1) TreeID_da FROM TblEsal a WHERE EsalID=" & EsalID.Text & "  AND DocumentType=" & DocumentType_Sheet & " )"
            Dim HideTree As Object = OBJ.ToDec(OBJ.GetValue(SQLSTR0, "HideTree"))
            Dim HideTree1 As Object = OBJ.ToDec(OBJ.GetValue(SQLSTR1, "HideTree"))
            ' For example, on form 21 with a hidden account, a user whose KhazenaID is 15 sees a
            ' document with TreeID_ma = 15, but is refused at 16. Other form types pass this
            ' check.
            If HideTree = 1 OrElse HideTree1 = 1 Then
                If FormType_Number = 21 Then
                    Dim SqlSTR2 As String = "SELECT TOP(1) TreeID_ma FROM TblEsal a WHERE EsalID=" & EsalID.Text & "  AND DocumentType=" & DocumentType_Sheet & ""
                    Dim TreeID_ma As Object = OBJ.ToDec(OBJ.GetValue(SqlSTR2, "TreeID_ma"))
                    If OBJ.ToDec(UserDr("KhazenaID")) <> TreeID_ma Then
                        XtraMessageBox.Show("لا يمكن عرض هذا المستند, الرجاء التحقق من الصلاحيات والأمان", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return False
                    End If
                ElseIf FormType_Number = 22 Then
                    Dim SqlSTR2 As String = "SELECT TOP(1) TreeID_da FROM TblEsal a WHERE EsalID=" & EsalID.Text & "  AND DocumentType=" & DocumentType_Sheet & ""
                    Dim TreeID_da As Object = OBJ.ToDec(OBJ.GetValue(SqlSTR2, "TreeID_da"))
                    If OBJ.ToDec(UserDr("KhazenaID")) <> TreeID_da Then
                        XtraMessageBox.Show("لا يمكن عرض هذا المستند, الرجاء التحقق من الصلاحيات والأمان", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return False
                    End If
                End If
            End If
        End If
        '========================================
        Dim CondIDArea As String = VelratoBranchScope.DocumentCondition("a.BranchID")
        If Not IsNothing(UserDr) AndAlso UserDr("TreeCostID") <> 0 Then
            CondIDArea = CondIDArea & " AND a.TreeCostID_ma=" & OBJ.ToDec(UserDr("TreeCostID")) & " AND a.TreeCostID_da=" & OBJ.ToDec(UserDr("TreeCostID"))
        End If
        '========================================
        SkipSetCurrSarf = True
        Dim sqlSTR As String = "Select *, " & VelratoPartyLinkService.AccountDisplaySql("a.TreeID_ma", "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_ma)") & " As TreeName_ma, " & VelratoPartyLinkService.AccountDisplaySql("a.TreeID_da", "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_da)") & " As TreeName_da, (Select TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID_ma) As TreeCostName_ma, (Select TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID_da) As TreeCostName_da, (Select WelvezoNaqlListName FROM TblWelvezoNaqlList WHERE WelvezoNaqlListID=a.WelvezoNaqlListID) As WelvezoNaqlListName, (Select WelvezoNaqlCityName FROM TblWelvezoNaqlCity WHERE WelvezoNaqlCityID=a.WelvezoNaqlCityID) As WelvezoNaqlCityName, (SELECT ProjectName FROM TblProject WHERE ProjectID=a.ProjectID) AS ProjectName, (SELECT BranchName FROM TblBranch WHERE BranchID=a.BranchID) AS BranchName FROM TblEsal a WHERE EsalID=" & EsalID.Text & "  AND DocumentType=" & DocumentType_Sheet & "" & CondIDArea
        ' The returned text is empty on success; a non-empty value is shown in the error dialog,
        ' and the method still returns True.
        ERR = OBJ.GetDataRowByQuery(sqlSTR, Me)
        If ERR <> "" Then FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmEsalHajez.LoadEsalHeader", Me, MessageBoxIcon.Error)
        SkipSetCurrSarf = False
        ' Focus goes to the account box the user fills: da for form 21, ma for form 22.
        If FormType_Number = 21 Then
            TreeName_da.Select()
        ElseIf FormType_Number = 22 Then
            TreeName_ma.Select()
        End If
        Return True
    End Function


End Class
