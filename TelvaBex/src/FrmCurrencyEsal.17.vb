' Prints or previews a currency exchange receipt when the print button is pressed. The handler
' loads the receipt row and its lookup names from a captured company source. It checks that a
' print snapshot is allowed, then fills the report from branch info, the user's signature and
' on-screen fields. Form types 19 and 20 decide which side (ma or da) supplies the currency,
' account names, rate and value bindings. An account balance is read asynchronously, with a
' fallback read, and the snapshot is checked again after the awaits before the report is printed
' directly or shown in FrmReport.
Imports System.Data.SqlClient
Imports System.Linq
Imports Bunifu
Imports DevExpress.XtraEditors.Mask.Design
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraReports.Wizards
Imports DevExpress.XtraReports.Wizards3

Partial Public Class FrmCurrencyEsal
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Sub BtnPrint_MouseDown(sender As Object, e As MouseEventArgs) Handles BtnPrint.MouseDown
        ' DeferWhileFastSaving gets a lambda that calls this handler again with the same sender
        ' and event; when it returns True, or a print is already running, this call does nothing.
        ' The busy flag stops a second click from starting another print while this one is
        ' suspended at an await.
        If DeferWhileFastSaving(Sub() BtnPrint_MouseDown(sender, e)) OrElse _currencyPrintBusy Then Return
        _currencyPrintBusy = True
        Try
            ' A fresh PrinterSettings gives the default printer name, which only the direct-print
            ' branch uses.
            Dim MyPrinterSettings As New Printing.PrinterSettings
            Dim DefaultPrinterName As String = MyPrinterSettings.PrinterName
            Dim SourceKey As Long
            Dim DocumentType As Long
            Dim FormType As Long
            Dim UserNo As Long
            Dim ReportBranchId As Long
            ' The company source is captured once and passed to the query, both snapshot checks
            ' and both balance reads, so every step uses the same source even though the handler
            ' awaits in between.
            Dim SourceCompany As String = VelratoReadOnlyDataLoader.CaptureCompanySource()
            SourceKey = CLng(OBJ.ToDec(EsalID.Text, Nothing))
            DocumentType = CLng(OBJ.ToDec(DocumentType_Sheet, Nothing))
            FormType = CLng(FormType_Number)
            UserNo = CLng(User)
            ' The branch is kept now so that it can be compared with CurrentBranchID after the
            ' balance reads; a change while awaiting cancels the print.
            ReportBranchId = CurrentBranchID
            Dim SystemCurrencyId As Long = CLng(SysCurrID)
            Dim SystemCurrencyName As String = CStr(SysCurrName)

            ' Form type 20 takes the ma-side hide checkbox and every other type takes the da side;
            ' when the result is True, the balance reads are skipped.
            Dim ChkHideTreeRasedvar As Boolean = If(FormType = 20,
                     ChHideTreeMelsavel_ma.Checked,
                     ChHideTreeMelsavel_da.Checked)
            Dim ChkHideTreeMelsavel As Boolean = ChkHideTreeRasedvar
            Dim printNumberFormat = VelratoNumberFormat.Capture(SourceCompany)

            Dim rep As New RptEsal
            ' Correlated subqueries turn the stored IDs into display names. The __Sila aliases for
            ' receipt type and currency names are read further down. The account names go through
            ' AccountDisplaySql, with TreeNum-TreeName as the fallback expression.
            Dim SelectQuery As String = "SELECT a.*, " &
            "(SELECT DocumentType FROM TblSheet WHERE SheetID=a.DocumentType) AS __SilaReceiptType, " &
            "(SELECT CurrName FROM TblCurrency WHERE CurrID=a.CurrID_ma) AS __SilaCurrencyMa, " &
            "(SELECT CurrName FROM TblCurrency WHERE CurrID=a.CurrID_da) AS __SilaCurrencyDa, " &
            VelratoPartyLinkService.AccountDisplaySql("a.TreeID_ma", "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_ma)") & " AS TreeName_ma, " &
            VelratoPartyLinkService.AccountDisplaySql("a.TreeID_da", "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_da)") & " AS TreeName_da, " &
            "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_Customer) AS TreeName_Customer, " &
            "(SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID_ma) AS TreeCostName_ma, (SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID_da) AS TreeCostName_da, " &
            "(SELECT ProjectName FROM TblProject WHERE ProjectID=a.ProjectID) AS ProjectName, " &
            "(SELECT BranchName FROM TblBranch WHERE BranchID=a.BranchID) AS BranchName " &
            "FROM TblEsal a WHERE EsalID=" & SourceKey & " AND DocumentType=" & DocumentType_Sheet & ""
            Dim dt As DataTable = VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection(SelectQuery, 30, SourceCompany, Nothing)
            ' If the loaded snapshot is not allowed, the report is disposed and the handler
            ' returns before any history entry is written or any output is made.
            If Not CurrencyReceiptPrintSnapshotAllowed(dt, SourceKey, DocumentType, FormType, UserNo, SourceCompany) Then
                rep.Dispose()
                Return
            End If
            ' Charges are added to the note inside the loaded table before it becomes the report's
            ' data source.
            AppendChargesToPrintNote(dt)

            ' A history entry with the title, receipt number and current time is only written for
            ' a nonzero receipt number.
            If OBJ.ToDec(EsalID.Text, Nothing) <> 0 Then
                Dim HistoryNote As String = "طباعة [ " + LblTitel.Text + " ] رقم: [ " & OBJ.ToDec(EsalID.Text, Nothing) & " ]  عند الساعة: " & Now & " "
                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(EsalID.Text, Nothing), "طباعة إيصال  ", HistoryNote)

            End If

            rep.DataSource = dt

            Dim FatoraTitel As String = ""
            Dim FatoraSubTitel As String = ""
            Dim Adress As String = ""
            Dim FatoraTitel_2 As String = ""
            Dim FatoraSubTitel_2 As String = ""
            Dim Adress_2 As String = ""
            Dim Note As String = ""
            Dim LogoSetting As String = ""
            ' Branch header fields stay empty when the branch info table is Nothing or has no
            ' rows.
            Dim Tbl As DataTable = VelratoBranchInfoProvider.ReadInfo(BranchID.Text)
            If Not IsNothing(Tbl) Then
                If Tbl.Rows.Count > 0 Then
                    FatoraTitel = Tbl.Rows(0)("Titel").ToString
                    FatoraSubTitel = Tbl.Rows(0)("SubTitel").ToString
                    Adress = Tbl.Rows(0)("Adress").ToString
                    FatoraTitel_2 = Tbl.Rows(0)("Titel_2").ToString
                    FatoraSubTitel_2 = Tbl.Rows(0)("SubTitel_2").ToString
                    Adress_2 = Tbl.Rows(0)("Adress_2").ToString
                    Note = Tbl.Rows(0)("Note").ToString
                    ' LogoSetting holds the numeric setting converted to text, so it is empty only
                    ' when no branch row was read.
                    LogoSetting = OBJ.ToDec(Tbl.Rows(0)("LogoSetting"), Nothing)
                End If
            End If

            rep.Logo.ImageUrl = Application.StartupPath + "\rsc\" & VelratoBranchInfoProvider.LogoFile(BranchID.Text)
            rep.Parameters("FatoraTitel").Value = FatoraTitel
            rep.Parameters("FatoraSubTitel").Value = FatoraSubTitel
            rep.Parameters("Adress").Value = Adress

            rep.Parameters("FatoraTitel_2").Value = FatoraTitel_2
            rep.Parameters("FatoraSubTitel_2").Value = FatoraSubTitel_2
            rep.Parameters("Adress_2").Value = Adress_2

            rep.Parameters("Note").Value = Note

            ' An empty setting leaves the report's own logo alignment; 0 centres it, 1 puts it on
            ' the right and 2 on the left.
            If LogoSetting = "" Then
            ElseIf LogoSetting = 0 Then

                rep.Logo.ImageAlignment = ImageAlignment.MiddleCenter
            ElseIf LogoSetting = 1 Then

                rep.Logo.ImageAlignment = ImageAlignment.MiddleRight
            ElseIf LogoSetting = 2 Then

                rep.Logo.ImageAlignment = ImageAlignment.MiddleLeft
            End If

            ' The signature path is resolved under the rsc folder; a non-empty path hides the
            ' placeholder label.
            Dim UserSing As String = OBJ.GetValue("SELECT UserSingPath FROM TblUser WHERE UserNo=" & UserNo, "UserSingPath")
            rep.UserSingImage.ImageUrl = Application.StartupPath + "\rsc\" & UserSing

            If UserSing <> "" Then
                rep.XrLabelUserSing.Visible = False
            End If

            ' The title currency is the text before the first "-" in the currency box, trimmed, so
            ' "USD - Dollar" becomes "USD". Form type 19 takes the ma box and any other type the
            ' da box.
            If FormType_Number = 19 Then
                rep.Parameters("ReportTitel").Value = LblTitel.Text & " - " & CurrName_ma.Text.Split("-")(0).Trim
            Else
                rep.Parameters("ReportTitel").Value = LblTitel.Text & " - " & CurrName_da.Text.Split("-")(0).Trim
            End If
            rep.Parameters("UserName").Value = UserCaption
            rep.XrLabelAlkhasm.Text = "سـعر الصـرف :"

            ' The rate and value labels are re-bound to one side's columns: type 20 uses the _da
            ' columns with TreeName from ma, and type 19 does the reverse. Other form types keep
            ' the bindings defined in the report.
            If FormType_Number = 20 Then
                rep.Parameters("TreeName").Value = TreeName_ma.Text
                rep.Parameters("TreeName2").Value = TreeName_da.Text
                Dim RepXrAlkhasm As XRControl = CType(rep.FindControl("XrAlkhasm", True), XRLabel)
                RepXrAlkhasm.ExpressionBindings.Clear()
                RepXrAlkhasm.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "[CurrSarf_da]"))

                Dim RepXrEsalAlQema As XRControl = CType(rep.FindControl("XrEsalAlQema", True), XRLabel)
                RepXrEsalAlQema.ExpressionBindings.Clear()
                RepXrEsalAlQema.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "[CurrEsalAlQema_da]"))
            ElseIf FormType_Number = 19 Then
                rep.Parameters("TreeName").Value = TreeName_da.Text
                rep.Parameters("TreeName2").Value = TreeName_ma.Text
                Dim RepXrAlkhasm As XRControl = CType(rep.FindControl("XrAlkhasm", True), XRLabel)
                RepXrAlkhasm.ExpressionBindings.Clear()
                RepXrAlkhasm.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "[CurrSarf_ma]"))

                Dim RepXrEsalAlQema As XRControl = CType(rep.FindControl("XrEsalAlQema", True), XRLabel)
                RepXrEsalAlQema.ExpressionBindings.Clear()
                RepXrEsalAlQema.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "[CurrEsalAlQema_ma]"))


            End If
            ' The amount in words uses the same side choice as the title: ma only for type 19. The
            ' Arabic literal passed with it is the name of the fractional unit.
            Dim cur As String = If(FormType_Number = 19, CurrName_ma.Text.Split("-")(0).Trim, CurrName_da.Text.Split("-")(0).Trim)
            Dim Amount As Object = If(FormType_Number = 19, OBJ.ToDec(CurrEsalAlQema_ma.Text, Nothing), OBJ.ToDec(CurrEsalAlQema_da.Text, Nothing))
            rep.Parameters("CharTotal").Value = VelratoNumberDisplayHooks.AmountWords(printNumberFormat, Amount, cur, "جزء", Function(v, c, p) OBJ.NumericStrings(v, c, p))

            rep.Parameters("Sig").Value = "اسم المستلم والتوقيع"

            ' The balance side follows FormType rather than FormType_Number: type 20 reads the ma
            ' account and currency, and any other type reads da.
            Dim side As String = If(FormType = 20, "ma", "da")
            Dim printBalanceAccountId As Long = CLng(OBJ.ToDec(dt.Rows(0)("TreeID_" & side), Nothing))
            Dim printBalanceCurrencyId As Long = CLng(OBJ.ToDec(dt.Rows(0)("CurrID_" & side), Nothing))
            ' A zero or missing currency falls back to the system currency; its name is replaced
            ' by SysCurrName only when it is the system currency and the looked-up name is blank.
            If printBalanceCurrencyId <= 0 Then printBalanceCurrencyId = SystemCurrencyId
            Dim printBalanceCurrencyName As String = Convert.ToString(
                dt.Rows(0)(If(FormType = 20, "__SilaCurrencyMa", "__SilaCurrencyDa")))
            If printBalanceCurrencyId = SystemCurrencyId AndAlso String.IsNullOrWhiteSpace(printBalanceCurrencyName) Then
                printBalanceCurrencyName = SystemCurrencyName
            End If
            Dim printBalanceSnapshot As SilaScopedAccountBalanceResult = Nothing
            ' A failed balance read is logged, and the snapshot stays Nothing, which later
            ' triggers the fallback read.
            If Not ChkHideTreeMelsavel AndAlso printBalanceAccountId > 0 Then
                Try
                    printBalanceSnapshot = Await SilaScopedAccountBalance.ReadCurrentAsync(SourceCompany, printBalanceAccountId, printBalanceCurrencyId, SystemCurrencyId)
                Catch ex As Exception
                    VelratoFailureDiagnostics.Capture(ex, "CurrencyReceipt.BranchBalancePrint", "", Nothing)
                End Try
            End If
            ' The form can change during the await, so the branch and the snapshot permission are
            ' checked again, and the report is disposed if either no longer holds.
            If ReportBranchId <> CurrentBranchID OrElse
               Not CurrencyReceiptPrintSnapshotAllowed(
                    dt, SourceKey, DocumentType, FormType, UserNo, SourceCompany) Then
                rep.Dispose()
                Return
            End If
            Dim printBalanceFallback As Decimal? = Nothing
            ' The fallback is read only when the balance is shown, the account is set, the session
            ' is not restricted, and the snapshot is missing, incomplete or not current.
            If Not ChkHideTreeMelsavel AndAlso printBalanceAccountId > 0 AndAlso
               Not SilaDocumentClassification.IsRestrictedSession() AndAlso
               (printBalanceSnapshot Is Nothing OrElse Not printBalanceSnapshot.IsComplete OrElse
                Not SilaScopedAccountBalance.IsCurrent(printBalanceSnapshot)) Then
                Try
                    ' Values are copied into locals so that the lambda running on the thread pool
                    ' captures fixed values and not form state.
                    Dim companySource = SourceCompany
                    Dim accountId = printBalanceAccountId
                    Dim currencyId = printBalanceCurrencyId
                    Dim systemCurrencyIdSnapshot = SystemCurrencyId
                    printBalanceFallback = Await Task.Run(Function()
                                                               Return SilaInventoryAtomicOperations.ReadAccountBalance(
                                                                   companySource, accountId, currencyId, systemCurrencyIdSnapshot)
                                                           End Function)
                Catch ex As Exception
                    VelratoFailureDiagnostics.Capture(ex, "CurrencyReceipt.PrintBalanceFallback", "", Nothing)
                End Try
            End If
            ' The output policy gets both the snapshot and the fallback; either one may be
            ' Nothing.
            ApplyCurrencyReceiptBranchBalanceOutputPolicyWithFallback(
                rep, printBalanceSnapshot, printBalanceCurrencyName, ChkHideTreeMelsavel, printBalanceFallback)
            ' When PaperType is 1, the report is set to A5 landscape, fitted to one page wide with
            ' 20-unit side margins.
            If Not IsNothing(UserDr) AndAlso OBJ.ToDec(ProgDr("PaperType"), Nothing) = 1 Then
                rep.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A5
                rep.Landscape = True
                rep.PrintingSystem.Document.AutoFitToPagesWidth = 1
                rep.Margins.Right = 20
                rep.Margins.Left = 20
            End If
            ' The number format captured at the start is applied to the report's number output
            ' before any print or preview.
            VelratoNumberOutputOnly.Prepare(rep, printNumberFormat, Nothing, Nothing)

            ' With direct printing on, or with no mouse event, a left click or missing event
            ' prints silently to the default printer and a right click opens the preview. Any
            ' other button does nothing. With direct printing off, every button previews.
            If ProgDr("PrintFatoraDirect") = 1 OrElse IsNothing(e) Then
                If IsNothing(e) OrElse e.Button = MouseButtons.Left Then
                    rep.PrintingSystem.ShowPrintStatusDialog = False
                    rep.PrintingSystem.ShowMarginsWarning = False
                    VelratoNumberDisplayHooks.PrepareBound(rep)
                    VelratoDocumentStateMark.ApplyToReport(rep, Me)
                    rep.Print(DefaultPrinterName)
                ElseIf e.Button = MouseButtons.Right Then
                    ' The preview gets the title and number; HesabNum takes the account from the
                    ' side opposite to the ma/da rebinding above (da for 20, ma for 19).
                    rep.DisplayName = LblTitel.Text + " رقـم " & EsalID.Text
                    FrmReport.DocumentTitel = LblTitel.Text + " رقـم "
                    FrmReport.DocumentNo = EsalID.Text
                    If FormType_Number = 20 Then
                        FrmReport.HesabNum = TreeID_da.Text
                    ElseIf FormType_Number = 19 Then
                        FrmReport.HesabNum = TreeID_ma.Text

                    End If

                    FrmReport.reciver_number = MobileNo.Text

                    VelratoDocumentStateMark.ApplyToReport(rep, Me)
                    ' The document is built before it is handed to the viewer, and ShowDialog
                    ' blocks until the preview closes.
                    rep.CreateDocument()
                    FrmReport.docViewer.DocumentSource = rep
                    FrmReport.docViewer.Refresh()
                    FrmReport.ShowDialog()
                End If
            Else
                ' Same preview setup as the right-click path, used when direct printing is off.
                rep.DisplayName = LblTitel.Text + " رقـم " & EsalID.Text
                FrmReport.DocumentTitel = LblTitel.Text + " رقـم "
                FrmReport.DocumentNo = EsalID.Text
                If FormType_Number = 20 Then
                    FrmReport.HesabNum = TreeID_da.Text
                ElseIf FormType_Number = 19 Then
                    FrmReport.HesabNum = TreeID_ma.Text

                End If

                FrmReport.reciver_number = MobileNo.Text

                VelratoDocumentStateMark.ApplyToReport(rep, Me)
                rep.CreateDocument()
                FrmReport.docViewer.DocumentSource = rep
                FrmReport.docViewer.Refresh()
                FrmReport.ShowDialog()
            End If

            ' The form closes itself after output only when its minimize box is disabled.
            If Not MinimizeBox Then
                Me.Close()
            End If
        Finally
            ' The busy flag is reset even after an early return or an exception, so that printing
            ' stays possible.
            _currencyPrintBusy = False
        End Try
    End Sub



End Class
