' Prints or previews one receipt when the print button is pressed. The handler first reads the
' receipt number, document type, form type, user, branch and company source. It loads the report
' layout and the receipt row for that company source and checks print rights. It then fills the
' report from branch settings, the user's signature and the account balance, and either prints to
' the default printer or opens a preview. Branch, user and company source are captured before any
' Await, so the permission and branch checks can be repeated after each await; the report is
' disposed and the handler exits if the state has moved on.
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports DevExpress.Docs.Model
Imports System.Data
Imports DevExpress.Spreadsheet.Commands.Internal
Imports CalbeRo

Partial Public Class FrmEsal
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Sub BtnPrint_MouseDown(sender As Object, e As MouseEventArgs) Handles BtnPrint.MouseDown
        ' A True result means the click was queued to run again later through the closure, with
        ' the same sender and event, so this pass must stop.
        If DeferWhileFastSaving(Sub() BtnPrint_MouseDown(sender, e)) Then Exit Sub
        Dim EsalID As Long = OBJ.ToDec(Me.EsalID.Text)
        Dim DocumentType As Long = OBJ.ToDec(Me.DocumentType_Sheet)
        Dim FormType As Long = Me.FormType_Number
        Dim UserID As Long = User
        Dim BranchID As Long = CurrentBranchID
        Dim CompanySource As String = VelratoReadOnlyDataLoader.CaptureCompanySource()
        ' An empty company source stops the print silently, before anything is loaded.
        If String.IsNullOrWhiteSpace(CompanySource) Then Exit Sub
        Dim CompanyFormat As VelratoNumberFormat.Snapshot = VelratoNumberFormat.Capture(CompanySource)
        ' A zero or negative number or document type means there is no saved receipt to print, so
        ' nothing is shown.
        If EsalID <= 0 OrElse DocumentType <= 0 Then Exit Sub
        If Not SilaPermissionEvaluator.CanExecuteReceipt(FormType, "Print") Then DevExpress.XtraEditors.XtraMessageBox.Show("عذرًا... ليست لديك صلاحية طباعة هذا الإيصال.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub

        ' A new PrinterSettings holds the system default printer, which the direct-print branch
        ' prints to.
        Dim StteingPrint As New PrinterSettings()
        Dim PrinterName As String = StteingPrint.PrinterName

        Dim Rpt As New RptEsal
        ' The stored layout for "RptEsal" and this document type, read from the captured company
        ' source, replaces the report's built-in layout.
        FrmReportsDesigner.ApplyLayoutFromXmlBytes(Rpt, Await FrmReportsDesigner.LoadLayoutXmlBytesReadOnlyCapturedAsync("RptEsal", CInt(DocumentType), CompanySource))

        ' The query returns the receipt row plus display names resolved by subqueries. A null or
        ' zero CurrID falls back to SysCurrID for the currency name: NULL becomes 0 through
        ' ISNULL, so the CASE picks the system currency. Numbers are written with the invariant
        ' culture so the SQL text never gets local digit or group separators.
        Dim SqlP As String = "SELECT " & VelratoPartyLinkService.AccountDisplaySql("a.TreeID_ma", "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_ma)") & " AS TreeName_ma, " & VelratoPartyLinkService.AccountDisplaySql("a.TreeID_da", "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_da)") & " AS TreeName_da, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID_ma) AS TreeCostName_ma, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID_da) AS TreeCostName_da, (SELECT ProjectName FROM TblProject WHERE ProjectID=a.ProjectID) AS ProjectName, (SELECT BranchName FROM TblBranch WHERE BranchID=a.BranchID) AS BranchName, (SELECT CurrName FROM dbo.TblCurrency WHERE CurrID=CASE WHEN ISNULL(a.CurrID,0)=0 THEN " & CLng(SysCurrID).ToString(Globalization.CultureInfo.InvariantCulture) & " ELSE a.CurrID END) AS __VelratoBalanceCurrencyName, s.DocumentType AS __VelratoReceiptType, a.* FROM TblEsal a INNER JOIN TblSheet s ON s.SheetID=a.DocumentType WHERE a.EsalID=" & EsalID.ToString(Globalization.CultureInfo.InvariantCulture) & " AND a.DocumentType=" & DocumentType.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim Dr As DataTable = Await VelratoReadOnlyDataLoader.ExecuteCapturedDataTableAsync(SqlP, CompanySource)

        ' With no matching row, the report is disposed and the print is dropped with no message.
        If IsNothing(Dr) OrElse Dr.Rows.Count = 0 Then Rpt.Dispose() : Exit Sub

        If Not Me.ReceiptPrintSnapshotAllowed(Dr, EsalID, DocumentType, FormType, UserID, CompanySource) Then
            Rpt.Dispose()
            DevExpress.XtraEditors.XtraMessageBox.Show("تعذر طباعة هذا السجل ضمن صلاحياتك ودفاترك الحالية، أو تغيّر الإيصال أثناء التحميل.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' The history entry is written here, before the later branch and snapshot rechecks, so it
        ' stays logged even if those rechecks stop the print.
        If EsalID <> 0 Then
            Dim Msg As String = "طباعة [ " & Me.LblTitel.Text & " ] رقم: [ " & EsalID & " ]  عند الساعة: " & Now & " "
            SetUserHistory(DocumentType, EsalID, "طباعة إيصال  ", Msg)
        End If

        Rpt.DataSource = Dr
        Dim FatoraTitel As String = "", FatoraSubTitel As String = "", Adress As String = "", FatoraTitel_2 As String = "", FatoraSubTitel_2 As String = "", Adress_2 As String = "", Note As String = "", LogoSetting As String = ""
        ' Branch settings come from the branch stored on the receipt row, not from the user's
        ' current branch.
        Dim BranchData As DataTable = VelratoBranchInfoProvider.ReadInfo(Convert.ToString(Dr.Rows(0)("BranchID"), System.Globalization.CultureInfo.InvariantCulture))
        Dim ImagePath As String = ""
        If Not IsNothing(BranchData) AndAlso BranchData.Rows.Count > 0 Then
            ' ImagePath is read only when that column exists, so a branch table without it still
            ' prints with an empty logo file name.
            FatoraTitel = BranchData.Rows(0)("Titel").ToString : FatoraSubTitel = BranchData.Rows(0)("SubTitel").ToString : Adress = BranchData.Rows(0)("Adress").ToString : FatoraTitel_2 = BranchData.Rows(0)("Titel_2").ToString : FatoraSubTitel_2 = BranchData.Rows(0)("SubTitel_2").ToString : Adress_2 = BranchData.Rows(0)("Adress_2").ToString : Note = BranchData.Rows(0)("Note").ToString : LogoSetting = OBJ.ToDec(BranchData.Rows(0)("LogoSetting")) : If BranchData.Columns.Contains("ImagePath") Then ImagePath = Convert.ToString(BranchData.Rows(0)("ImagePath"))
        End If
        ' These parameters are set even when no branch row was found. They are then empty strings,
        ' and the logo URL points at the rsc folder itself.
        Rpt.Logo.ImageUrl = Application.StartupPath & "\rsc\" & ImagePath : Rpt.Parameters("FatoraTitel").Value = FatoraTitel : Rpt.Parameters("FatoraSubTitel").Value = FatoraSubTitel : Rpt.Parameters("Adress").Value = Adress : Rpt.Parameters("FatoraTitel_2").Value = FatoraTitel_2 : Rpt.Parameters("FatoraSubTitel_2").Value = FatoraSubTitel_2 : Rpt.Parameters("Adress_2").Value = Adress_2 : Rpt.Parameters("Note").Value = Note
        If LogoSetting <> "" Then
            ' A setting of 0 centres the logo, 1 aligns it right and 2 aligns it left; any other
            ' value keeps the layout's own alignment.
            If LogoSetting = 0 Then Rpt.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleCenter Else If LogoSetting = 1 Then Rpt.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleRight Else If LogoSetting = 2 Then Rpt.Logo.ImageAlignment = DevExpress.XtraPrinting.ImageAlignment.MiddleLeft
        End If

        Dim UserSing As String = Convert.ToString(VelratoReadOnlyDataLoader.ExecuteScalar("SELECT UserSingPath FROM TblUser WHERE UserNo=" & CLng(User).ToString(Globalization.CultureInfo.InvariantCulture)))
        Rpt.UserSingImage.ImageUrl = Application.StartupPath & "\rsc\" & UserSing

        ' A stored signature path hides the signature label, so the image appears in place of the
        ' printed placeholder.
        If UserSing <> "" Then Rpt.XrLabelUserSing.Visible = False

        ' Only the text before the first hyphen of the currency field is used; for example, "USD -
        ' Dollar" gives "USD".
        Rpt.Parameters("ReportTitel").Value = Me.LblTitel.Text & " - " & Me.CurrName.Text.Split("-"c)(0).Trim
        Rpt.Parameters("UserName").Value = UserCaption


        ' Form types 8 and 12 show the da account first and type 9 shows the ma account first;
        ' other types keep the layout's defaults.
        If Me.FormType_Number = 8 Or Me.FormType_Number = 12 Then
            Rpt.Parameters("TreeName").Value = Dr.Rows(0)("TreeName_da")
            Rpt.Parameters("TreeName2").Value = Dr.Rows(0)("TreeName_ma")
        ElseIf Me.FormType_Number = 9 Then
            Rpt.Parameters("TreeName").Value = Dr.Rows(0)("TreeName_ma")
            Rpt.Parameters("TreeName2").Value = Dr.Rows(0)("TreeName_da")
        End If

        ' The amount in words is built from the amount text on the form, using the company's
        ' number format and the short currency name.
        Rpt.Parameters("CharTotal").Value = VelratoNumberDisplayHooks.AmountWords(CompanyFormat, CDec(OBJ.ToDec(Me.CurrEsalAlQema.Text)), Me.CurrName.Text.Split("-"c)(0).Trim, "جزء", Function(amount, currency, part) OBJ.NumericStrings(amount, currency, part))
        ' The balance account is TreeID_ma for type 9 and TreeID_da otherwise, matching the
        ' account shown first for types 8, 9 and 12.
        Dim BalanceTreeID As Long = OBJ.ToDec(Dr.Rows(0)(If(FormType = 9, "TreeID_ma", "TreeID_da")))
        Dim BalanceCurrencyID As Long = OBJ.ToDec(Dr.Rows(0)("CurrID"))
        If BalanceCurrencyID <= 0 Then BalanceCurrencyID = SysCurrID
        Dim BalanceResult As SilaScopedAccountBalanceResult = Await SilaScopedAccountBalance.ReadCurrentAsync(CompanySource, BalanceTreeID, BalanceCurrencyID, SysCurrID)
        ' This repeats the check after the balance await: a branch switch or a change to the
        ' receipt during the wait drops the print.
        If BranchID <> CurrentBranchID OrElse Not Me.ReceiptPrintSnapshotAllowed(Dr, EsalID, DocumentType, FormType, UserID, CompanySource) Then Rpt.Dispose() : Exit Sub

        Dim BalanceCurrencyName As String = Convert.ToString(Dr.Rows(0)("__VelratoBalanceCurrencyName"))
        Dim BalanceFallback As Nullable(Of Decimal) = Nothing
        ' A fallback balance is computed only when balances are shown, an account exists, the
        ' session is not restricted, and the scoped result is missing, incomplete or stale. It
        ' uses today's date as both range ends, and the values are copied into locals first so the
        ' background task does not read form state. Any failure is logged and leaves
        ' BalanceFallback as Nothing.
        If Not Me.ChHideTreeMelsavel.Checked AndAlso BalanceTreeID > 0 AndAlso Not SilaDocumentClassification.IsRestrictedSession() AndAlso (BalanceResult Is Nothing OrElse Not BalanceResult.IsComplete OrElse Not SilaScopedAccountBalance.IsCurrent(BalanceResult)) Then
            Try
                Dim CapturedSaheehSource As String = CompanySource, CapturedBalanceTreeID As Long = BalanceTreeID, CapturedBalanceCurrencyID As Long = BalanceCurrencyID, CapturedSysCurrencyID As Long = SysCurrID
                BalanceFallback = Await Task.Run(Function() Mali.MaliCurrTree(CapturedBalanceCurrencyID, CapturedBalanceTreeID, CapturedSysCurrencyID, Date.Now.Date, Date.Now.Date, Mali.TreeInitMode.SahehOnly, CapturedSaheehSource))
            Catch ex As Exception
                VelratoFailureDiagnostics.Capture(ex, "Receipt.PrintBalanceFallback")
            End Try
        End If
        Me.ApplyReceiptBranchBalanceOutputPolicyWithFallback(Rpt, BalanceResult, BalanceCurrencyName, Me.ChHideTreeMelsavel.Checked, BalanceFallback)
        Rpt.Parameters("Sig").Value = "اسم المستلم والتوقيع"


        If Not IsNothing(UserDr) Then
            ' A PaperType of 2, which minus one equals 1, switches the report to A5 landscape,
            ' fitted to one page wide with 20-unit side margins.
            If OBJ.ToDec(ProgDr("PaperType")) - 1 = 1 Then
                Rpt.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A5
                Rpt.Landscape = True
                Rpt.PrintingSystem.Document.AutoFitToPagesWidth = 1
                Rpt.Margins.Right = 20
                Rpt.Margins.Left = 20
            End If

        End If

        ' This is the third recheck, needed because the fallback await may have let the branch or
        ' the receipt change.
        If BranchID <> CurrentBranchID OrElse Not Me.ReceiptPrintSnapshotAllowed(Dr, EsalID, DocumentType, FormType, UserID, CompanySource) Then Rpt.Dispose() : Exit Sub
        ' The balance fields are hidden only when neither a current scoped balance nor a fallback
        ' value exists.
        If Not SilaScopedAccountBalance.IsCurrent(BalanceResult) AndAlso Not BalanceFallback.HasValue Then
            VelratoCustomerPrintFields.HideUnavailableBalance(Rpt)
        End If

        VelratoNumberDisplayHooks.BindOutput(Rpt, New VelratoNumberDisplayHooks.OutputContext(CompanyFormat))
        VelratoNumberDisplayHooks.PrepareBound(Rpt)
        ' Direct mode applies when PrintFatoraDirect is 1 or when the handler is called with no
        ' mouse event. A left click, or no event, prints silently to the default printer, and a
        ' right click opens the preview instead.
        If ProgDr("PrintFatoraDirect") = 1 OrElse IsNothing(e) Then
            If IsNothing(e) OrElse e.Button = Windows.Forms.MouseButtons.Left Then
                Rpt.PrintingSystem.ShowPrintStatusDialog = False
                Rpt.PrintingSystem.ShowMarginsWarning = False
                VelratoNumberDisplayHooks.PrepareBound(Rpt)
                VelratoDocumentStateMark.ApplyToReport(Rpt, Me)

                Rpt.Print(PrinterName)
            ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                ' The shared FrmReport fields take the title, number, account (da for 8 and 12, ma
                ' for 9) and mobile number before the document is built and shown modally.
                Rpt.DisplayName = Me.LblTitel.Text & " رقـم " & Me.EsalID.Text
                FrmReport.DocumentTitel = Me.LblTitel.Text & " رقـم " : FrmReport.DocumentNo = Me.EsalID.Text
                If Me.FormType_Number = 8 Or Me.FormType_Number = 12 Then
                    FrmReport.HesabNum = Me.TreeID_da.Text
                ElseIf Me.FormType_Number = 9 Then
                    FrmReport.HesabNum = Me.TreeID_ma.Text
                End If
                FrmReport.reciver_number = Me.MobileNo.Text
                VelratoDocumentStateMark.ApplyToReport(Rpt, Me)
                Rpt.CreateDocument()

                FrmReport.docViewer.DocumentSource = Rpt : FrmReport.docViewer.Refresh()
                FrmReport.ShowDialog()
            End If
        Else
            ' Outside direct mode, any mouse button opens the same modal preview as the
            ' right-click path.
            Rpt.DisplayName = Me.LblTitel.Text & " رقـم " & Me.EsalID.Text
            FrmReport.DocumentTitel = Me.LblTitel.Text & " رقـم " : FrmReport.DocumentNo = Me.EsalID.Text
            If Me.FormType_Number = 8 Or Me.FormType_Number = 12 Then
                FrmReport.HesabNum = Me.TreeID_da.Text
            ElseIf Me.FormType_Number = 9 Then
                FrmReport.HesabNum = Me.TreeID_ma.Text
            End If
            FrmReport.reciver_number = Me.MobileNo.Text
            VelratoDocumentStateMark.ApplyToReport(Rpt, Me)
            Rpt.CreateDocument()

            FrmReport.docViewer.DocumentSource = Rpt : FrmReport.docViewer.Refresh()
            FrmReport.ShowDialog()
        End If

        ' After printing or preview, the form closes itself when its MinimizeBox is turned off.
        If Not Me.MinimizeBox Then Me.Close()

    End Sub

End Class
