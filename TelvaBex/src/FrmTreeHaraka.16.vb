' Builds and shows a printed account-movement statement from the rows currently in GridView1 when
' the print button is clicked. The handler first makes sure the statement scope is valid and the
' search result is current, rerunning the search if needed. It then fills either the portrait
' RptTreeHaraka or one of two landscape layouts chosen by HospitalColumns. Both branches set
' branch header texts, a signature image, currency and work-order subtitles, and header and footer
' balance text. The same number snapshot from _numberSearchSource, plus _numberFinal,
' _numberBefore and _numberPeriod, feeds both the footer text and VelratoNumberOutputOnly.Prepare.
' The finished document is shown modally in FrmReport.
Imports DevExpress.XtraReports.UI

Partial Public Class FrmTreeHaraka
    Inherits DevExpress.XtraEditors.XtraForm


    ''' <summary>
    ''' Async Sub, so the awaited search runs before any report is built. A failed scope check ends
    ''' the handler silently.
    ''' </summary>
    Private Async Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        If Not EnsureStatementScopeForAction() Then Exit Sub
        ' A stale result is refreshed first so the grid rows and the balance fields match the
        ' current filters.
        If Not StatementResultIsCurrent() Then
            Await PerformSearchAsync()
        End If

        ' Checked again after the search; if the result is still not current, nothing is printed
        ' and no message is shown.
        If StatementResultIsCurrent() Then
            ' Unchecked prints the portrait layout, whose controls are used directly as typed
            ' members; checked takes the landscape branch below.
            If ChLandPrint.Checked = False Then

                Dim rpt As New RptTreeHaraka
                ' The report's data source is a table of the grid's current rows. CopyGridAliases
                ' gets the table, the grid it came from, the key columns IDNumber and QaidID, and
                ' the three __Number_ column names.
                Dim statementPrintSource As DataTable = OBJ.GetDtFromGridView(GridView1)
                VelratoNumberOutputOnly.CopyGridAliases(statementPrintSource, GridView1,
                    {"IDNumber", "QaidID"},
                    {"__Number_ma", "__Number_da", "__Number_Melsavel"})
                rpt.DataSource = statementPrintSource

                ' Empty defaults mean the report parameters get empty text when branch info is
                ' missing or has no rows.
                Dim Fatora_Titel As String = ""
                Dim Fatora_SubTitel As String = ""
                Dim Fatora_Adress As String = ""
                Dim Fatora_Titel_2 As String = ""
                Dim Fatora_SubTitel_2 As String = ""
                Dim Fatora_Adress_2 As String = ""
                Dim Note As String = ""
                Dim LogoSetting As String = ""
                ' Only the first row of the branch info is read.
                Dim DtBranchInfo As DataTable = VelratoBranchInfoProvider.ReadInfo(BranchID.Text)
                If Not IsNothing(DtBranchInfo) Then
                    If DtBranchInfo.Rows.Count > 0 Then
                        Fatora_Titel = DtBranchInfo.Rows(0)("Titel").ToString
                        Fatora_SubTitel = DtBranchInfo.Rows(0)("SubTitel").ToString
                        Fatora_Adress = DtBranchInfo.Rows(0)("Adress").ToString
                        Fatora_Titel_2 = DtBranchInfo.Rows(0)("Titel_2").ToString
                        Fatora_SubTitel_2 = DtBranchInfo.Rows(0)("SubTitel_2").ToString
                        Fatora_Adress_2 = DtBranchInfo.Rows(0)("Adress_2").ToString
                        Note = DtBranchInfo.Rows(0)("Note").ToString
                        ' LogoSetting is a String, so the decimal from ToDec is stored as its text
                        ' form.
                        LogoSetting = OBJ.ToDec(DtBranchInfo.Rows(0)("LogoSetting"))
                    End If
                End If
                ' Called even when DtBranchInfo is Nothing or empty, with LogoSetting still empty
                ' in that case.
                ApplyTreeHarakaReportLogo(rpt, LogoSetting, DtBranchInfo)

                rpt.Parameters("FatoraTitel").Value = Fatora_Titel
                rpt.Parameters("FatoraSubTitel").Value = Fatora_SubTitel
                rpt.Parameters("Adress").Value = Fatora_Adress
                rpt.Parameters("FatoraTitel_2").Value = Fatora_Titel_2
                rpt.Parameters("FatoraSubTitel_2").Value = Fatora_SubTitel_2
                rpt.Parameters("Adress_2").Value = Fatora_Adress_2
                rpt.Parameters("Note").Value = Note

                ' Looks up the signature file name stored for the current User.
                Dim UserSingPath As String = OBJ.GetValue("SELECT UserSingPath FROM TblUser WHERE UserNo=" & User, "UserSingPath")

                ' The image URL is always set, even when the path is empty, in which case it
                ' points only at the \rsc\ folder.
                rpt.UserSingImage.ImageUrl = Application.StartupPath & "\rsc\" & UserSingPath
                ' The placeholder label is hidden only when the user has a signature file.
                If UserSingPath <> "" Then rpt.XrLabelUserSing.Visible = False

                ' The form caption becomes the report title and is reused for the display name and
                ' FrmReport.DocumentTitel.
                rpt.Parameters("ReportTitel").Value = Me.Text

                Dim CurrncyDescription As Object = SysCurrName
                Dim CurrencySubTitel As String = ""
                ' Captured once so the footer amounts and Prepare all read the same number state,
                ' even if _numberSearchSource changes later.
                Dim statementPrintSearchSource As VelratoNumberFormat.Snapshot = VelratoNumberFormat.Capture(_numberSearchSource)
                Dim statementPrintFinalNumber As Decimal = _numberFinal

                ' Starts from the balance text shown on the form, formatted to three decimals;
                ' StatementFinalPrintBalance replaces it below using the snapshot and the final
                ' number.
                Dim PrintBalance As Object = OBJ.ToDec(TreeMelsavel.Text, "n3")
                ' With a currency selected, the text before the first "-" of CurrName is used,
                ' trimmed. For example, "USD - Dollar" gives "USD". Otherwise the system currency
                ' name stays.
                If OBJ.ToDec(CurrID.Text) <> 0 Then
                    CurrencySubTitel = vbCrLf & vbCrLf & "عملـة التقرير : " & CurrName.Text.Split("-")(0).Trim
                    CurrncyDescription = CurrName.Text.Split("-")(0).Trim
                End If

                PrintBalance = StatementFinalPrintBalance(CDec(PrintBalance), statementPrintSearchSource, statementPrintFinalNumber)
                Dim EmployeeSubTitel As String = ""
                ' The work-order line is added only when a work order is selected.
                If OBJ.ToDec(GarmetraAmalID.Text) <> 0 Then
                    EmployeeSubTitel = vbCrLf & vbCrLf & "اسـم أمـر الـعـمــــل : " & GarmetraAmalName.Text
                End If

                ' The sign of this value picks the colour below: positive is red, negative is
                ' green, and zero keeps the designer's colour.
                Dim BeforePosting As Object = OBJ.ToDec(TreeMelsavelBtween + TreeMelsavelBefore, "n3")

                rpt.Parameters("TreeMelsavel").Value = BeforePosting

                If BeforePosting > 0 Then
                    rpt.XrTableTreeMelsavel.ForeColor = Color.Red
                ElseIf BeforePosting < 0 Then
                    rpt.XrTableTreeMelsavel.ForeColor = Color.Green
                End If

                Dim FooterCurrencyBalances As String = vbCrLf & vbCrLf
                ' The scope constraint is appended to the per-currency query after the waiting and
                ' deleted filters.
                Dim GarmetraAmalCND As String = StatementScopeQaidConstraint("a.TreeID", "a.GarmetraAmalID")
                ' Sums Currma minus Currda per currency over the account's entries that are not
                ' waiting and not deleted, giving one row per CurrID.
                Dim dtFooter As DataTable = StatementFinalCurrencyBalances("SELECT (SELECT CurrName FROM TblCurrency WHERE CurrID=a.CurrID) AS CurrName, SUM(Currma-Currda) AS CurrMelsavel FROM TblQaid a WHERE TreeID=" & OBJ.ToDec(TreeID.Text) & " AND a.DocumentWait<>1 AND a.Del<>1 " & GarmetraAmalCND & " GROUP BY CurrID")
                If Not IsNothing(dtFooter) Then
                    ' Per-currency lines are added only when more than one currency has entries. A
                    ' single currency leaves only the two leading line breaks.
                    If dtFooter.Rows.Count > 1 Then
                        For i As Integer = 0 To dtFooter.Rows.Count - 1
                            ' Each line shows the currency name, the amount text built from the
                            ' raw sum with a three-decimal fallback, and the name again.
                            FooterCurrencyBalances &= "الرصيد الـنـهــائـــــي - " & dtFooter.Rows(i)("CurrName") & " : " & "[ " & StatementPrintAmountText(statementPrintSearchSource, dtFooter.Rows(i)("CurrMelsavel"), OBJ.ToDec(dtFooter.Rows(i)("CurrMelsavel"), "n3")) & " ]" & dtFooter.Rows(i)("CurrName") & vbCrLf
                        Next
                    End If
                End If

                Dim DatePeriod As String = ""

                ' The date range is used only when both dates are filled.
                If FromDate.EditValue <> Nothing And ToDate.EditValue <> Nothing Then
                    DatePeriod = " من تاريخ: " & FromDate.EditValue & " -  إلى تاريخ: " & ToDate.EditValue
                End If

                ' A journal-number range with both ends nonzero overrides the date text. One end
                ' alone is ignored.
                If OBJ.ToDec(FromQaidID.Text) <> 0 And OBJ.ToDec(ToQaidID.Text) <> 0 Then
                    DatePeriod = " من رقم قيد: " & FromQaidID.Text & " -  إلى رقم قيد: " & ToQaidID.Text
                End If

                ' The header joins the subject, the period, the currency and work-order subtitles,
                ' and the branch description when there is one.
                rpt.Parameters("Header").Value = "تقرير حركة حسـاب - " & StatementSubject() & " | " & DatePeriod & " " & CurrencySubTitel & EmployeeSubTitel & If(StatementBranchDescription() <> "", vbCrLf & StatementBranchDescription(), "")

                ' The footer lists the period balance, the final balance (tagged with the branch
                ' when set), the per-currency lines and the current-balance text, each followed by
                ' the currency description.
                rpt.Parameters("Footer").Value = "الرصيد خلال الفترة : [ " & StatementPrintAmountText(statementPrintSearchSource, _numberPeriod, TreeMelsavelBtween) & " ] " & CurrncyDescription & "" & vbCrLf & "الرصيد الـنـهــائـــــي" & If(StatementBranchDescription() <> "", " — " & StatementBranchDescription(), "") & " : " & "[ " & StatementPrintAmountText(statementPrintSearchSource, statementPrintFinalNumber, PrintBalance) & " ]" & " " & CurrncyDescription & FooterCurrencyBalances & StatementCurrentBalanceText(statementPrintSearchSource, CurrncyDescription)

                rpt.Parameters("UserName").Value = UserCaption
                ' The print is recorded in the user history before the report is shown.
                SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ] للحساب: [ " & TreeName.Text.Trim & " ]  عند الساعة: " & Now & " ")


                rpt.DisplayName = rpt.Parameters("ReportTitel").Value

                ' FrmReport fields are set before the dialog opens. HesabNum carries the account
                ' id and reciver_number the account's mobile number.
                FrmReport.DocumentTitel = rpt.Parameters("ReportTitel").Value
                FrmReport.DocumentNo = ""
                FrmReport.HesabNum = TreeID.Text
                FrmReport.reciver_number = MobileNo.Text

                ' Key matching is ordinal and must equal the report parameter name
                ' "TreeMelsavel". The value is before plus period, the same sum as BeforePosting
                ' but taken from the number fields. Example: 100 before and -30 in the period
                ' give 70.
                Dim statementPrintExtras As New Dictionary(Of String, Decimal)(StringComparer.Ordinal) From {
                    {"TreeMelsavel", _numberBefore + _numberPeriod}
                }
                ' Runs after every parameter is set and before CreateDocument, so the prepared
                ' numbers go into the generated pages.
                VelratoNumberOutputOnly.Prepare(rpt, statementPrintSearchSource, statementPrintExtras, Nothing)

                ' The document is generated before it is handed to the viewer, and ShowDialog
                ' blocks this handler until the preview is closed.
                rpt.CreateDocument()
                FrmReport.docViewer.DocumentSource = rpt
                FrmReport.docViewer.Refresh()
                FrmReport.ShowDialog()

            Else
                ' Typed as the base XtraReport so the hospital and plain landscape layouts share
                ' one path. Their controls are therefore found by name instead of through typed
                ' members.
                Dim rpt As XtraReport
                If HospitalColumns Then
                    rpt = New RptTreeHarakaHospital_Land()
                Else
                    rpt = New RptTreeHaraka_Land()
                End If

                ' Branding footer is applied only in the landscape branch.
                VelratoReportBranding.ApplyFooter(rpt)

                ' Same grid snapshot and alias copy as the portrait branch.
                Dim statementLandPrintSource As DataTable = OBJ.GetDtFromGridView(GridView1)
                VelratoNumberOutputOnly.CopyGridAliases(statementLandPrintSource, GridView1,
                    {"IDNumber", "QaidID"},
                    {"__Number_ma", "__Number_da", "__Number_Melsavel"})
                rpt.DataSource = statementLandPrintSource

                Dim Fatora_Titel As String = ""
                Dim Fatora_SubTitel As String = ""
                Dim Fatora_Adress As String = ""
                Dim Fatora_Titel_2 As String = ""
                Dim Fatora_SubTitel_2 As String = ""
                Dim Fatora_Adress_2 As String = ""
                Dim Note As String = ""
                Dim LogoSetting As String = ""
                Dim DtBranchInfo As DataTable = VelratoBranchInfoProvider.ReadInfo(BranchID.Text)
                If Not IsNothing(DtBranchInfo) Then
                    If DtBranchInfo.Rows.Count > 0 Then
                        Fatora_Titel = DtBranchInfo.Rows(0)("Titel").ToString
                        Fatora_SubTitel = DtBranchInfo.Rows(0)("SubTitel").ToString
                        Fatora_Adress = DtBranchInfo.Rows(0)("Adress").ToString
                        Fatora_Titel_2 = DtBranchInfo.Rows(0)("Titel_2").ToString
                        Fatora_SubTitel_2 = DtBranchInfo.Rows(0)("SubTitel_2").ToString
                        Fatora_Adress_2 = DtBranchInfo.Rows(0)("Adress_2").ToString
                        Note = DtBranchInfo.Rows(0)("Note").ToString
                        LogoSetting = OBJ.ToDec(DtBranchInfo.Rows(0)("LogoSetting"))
                    End If
                End If
                ' Same branch-info reading and logo call as the portrait branch.
                ApplyTreeHarakaReportLogo(rpt, LogoSetting, DtBranchInfo)

                Dim UserSingPath As String = OBJ.GetValue("SELECT UserSingPath FROM TblUser WHERE UserNo=" & User, "UserSingPath")

                ' Recursive lookup by name. If the layout has no such picture box, the signature
                ' image is skipped without error.
                Dim UserSingImageLand = TryCast(rpt.FindControl("UserSingImage", True), XRPictureBox)
                If UserSingImageLand IsNot Nothing Then
                    UserSingImageLand.ImageUrl = Application.StartupPath & "\rsc\" & UserSingPath
                End If
                Dim XrLabelUserSingLand = TryCast(rpt.FindControl("XrLabelUserSing", True), XRLabel)
                ' The label is hidden only when a signature exists and the layout contains the
                ' label.
                If UserSingPath <> "" AndAlso XrLabelUserSingLand IsNot Nothing Then XrLabelUserSingLand.Visible = False

                rpt.Parameters("FatoraTitel").Value = Fatora_Titel
                rpt.Parameters("FatoraSubTitel").Value = Fatora_SubTitel
                rpt.Parameters("Adress").Value = Fatora_Adress
                rpt.Parameters("FatoraTitel_2").Value = Fatora_Titel_2
                rpt.Parameters("FatoraSubTitel_2").Value = Fatora_SubTitel_2
                rpt.Parameters("Adress_2").Value = Fatora_Adress_2
                rpt.Parameters("Note").Value = Note

                rpt.Parameters("ReportTitel").Value = Me.Text

                Dim CurrncyDescription As Object = SysCurrName
                Dim CurrencySubTitel As String = ""
                ' One snapshot serves the landscape footer and Prepare, as in the portrait branch.
                Dim statementLandPrintSearchSource As VelratoNumberFormat.Snapshot = VelratoNumberFormat.Capture(_numberSearchSource)
                Dim statementLandPrintFinalNumber As Decimal = _numberFinal

                Dim PrintBalance As Object = OBJ.ToDec(TreeMelsavel.Text, "n3")
                If OBJ.ToDec(CurrID.Text) <> 0 Then
                    CurrencySubTitel = vbCrLf & vbCrLf & "عملـة التقرير : " & CurrName.Text.Split("-")(0).Trim
                    CurrncyDescription = CurrName.Text.Split("-")(0).Trim
                End If

                ' Same final-balance replacement as the portrait branch.
                PrintBalance = StatementFinalPrintBalance(CDec(PrintBalance), statementLandPrintSearchSource, statementLandPrintFinalNumber)
                Dim EmployeeSubTitel As String = ""
                If OBJ.ToDec(GarmetraAmalID.Text) <> 0 Then
                    EmployeeSubTitel = vbCrLf & vbCrLf & "اسـم أمـر الـعـمــــل : " & GarmetraAmalName.Text
                End If

                Dim BeforePosting As Object = OBJ.ToDec(TreeMelsavelBtween + TreeMelsavelBefore, "n3")

                rpt.Parameters("TreeMelsavel").Value = BeforePosting

                ' The balance cell is looked up by name; when it is absent, no colour is applied.
                Dim XrTableTreeMelsavelLand = TryCast(rpt.FindControl("XrTableTreeMelsavel", True), XRTableCell)

                If BeforePosting > 0 AndAlso XrTableTreeMelsavelLand IsNot Nothing Then
                    XrTableTreeMelsavelLand.ForeColor = Color.Red
                ElseIf BeforePosting < 0 AndAlso XrTableTreeMelsavelLand IsNot Nothing Then
                    XrTableTreeMelsavelLand.ForeColor = Color.Green
                End If

                Dim FooterCurrencyBalances As String = vbCrLf & vbCrLf
                Dim LandGarmetraAmalCND As String = StatementScopeQaidConstraint("a.TreeID", "a.GarmetraAmalID")
                ' Same per-currency query and more-than-one-currency rule as the portrait footer.
                Dim dtFooter As DataTable = StatementFinalCurrencyBalances("SELECT (SELECT CurrName FROM TblCurrency WHERE CurrID=a.CurrID) AS CurrName, SUM(Currma-Currda) AS CurrMelsavel FROM TblQaid a WHERE TreeID=" & OBJ.ToDec(TreeID.Text) & " AND a.DocumentWait<>1 AND a.Del<>1 " & LandGarmetraAmalCND & " GROUP BY CurrID")
                If Not IsNothing(dtFooter) Then
                    If dtFooter.Rows.Count > 1 Then
                        For i As Integer = 0 To dtFooter.Rows.Count - 1
                            FooterCurrencyBalances &= "الرصيد الـنـهــائـــــي - " & dtFooter.Rows(i)("CurrName") & " : " & "[ " & StatementPrintAmountText(statementLandPrintSearchSource, dtFooter.Rows(i)("CurrMelsavel"), OBJ.ToDec(dtFooter.Rows(i)("CurrMelsavel"), "n3")) & " ]" & dtFooter.Rows(i)("CurrName") & vbCrLf
                        Next
                    End If
                End If

                Dim DatePeriod As String = ""

                ' Journal-number range again overrides the date range when both of its ends are
                ' nonzero.
                If FromDate.EditValue <> Nothing And ToDate.EditValue <> Nothing Then
                    DatePeriod = " من تاريخ: " & FromDate.EditValue & " -  إلى تاريخ: " & ToDate.EditValue
                End If

                If OBJ.ToDec(FromQaidID.Text) <> 0 And OBJ.ToDec(ToQaidID.Text) <> 0 Then
                    DatePeriod = " من رقم قيد: " & FromQaidID.Text & " -  إلى رقم قيد: " & ToQaidID.Text
                End If

                rpt.Parameters("Header").Value = "تقرير حركة حسـاب - " & StatementSubject() & " | " & DatePeriod & " " & CurrencySubTitel & EmployeeSubTitel & If(StatementBranchDescription() <> "", vbCrLf & StatementBranchDescription(), "")


                ' Same footer composition as the portrait branch, using the landscape snapshot and
                ' final number.
                rpt.Parameters("Footer").Value = "الرصيد خلال الفترة : [ " & StatementPrintAmountText(statementLandPrintSearchSource, _numberPeriod, TreeMelsavelBtween) & " ] " & CurrncyDescription & "" & vbCrLf & "الرصيد الـنـهــائـــــي" & If(StatementBranchDescription() <> "", " — " & StatementBranchDescription(), "") & " : " & "[ " & StatementPrintAmountText(statementLandPrintSearchSource, statementLandPrintFinalNumber, PrintBalance) & " ]" & " " & CurrncyDescription & FooterCurrencyBalances & StatementCurrentBalanceText(statementLandPrintSearchSource, CurrncyDescription)

                rpt.Parameters("UserName").Value = UserCaption
                SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ] للحساب: [ " & TreeName.Text.Trim & " ]  عند الساعة: " & Now & " ")


                rpt.DisplayName = rpt.Parameters("ReportTitel").Value

                FrmReport.DocumentTitel = rpt.Parameters("ReportTitel").Value
                FrmReport.DocumentNo = ""
                FrmReport.HesabNum = TreeID.Text
                FrmReport.reciver_number = MobileNo.Text

                ' Same ordinal key and before-plus-period value as the portrait extras.
                Dim statementLandPrintExtras As New Dictionary(Of String, Decimal)(StringComparer.Ordinal) From {
                    {"TreeMelsavel", _numberBefore + _numberPeriod}
                }
                ' Prepared before CreateDocument, as in the portrait branch.
                VelratoNumberOutputOnly.Prepare(rpt, statementLandPrintSearchSource, statementLandPrintExtras, Nothing)

                ' Generated, assigned to the viewer and shown modally, exactly as the portrait
                ' report is.
                rpt.CreateDocument()
                FrmReport.docViewer.DocumentSource = rpt
                FrmReport.docViewer.Refresh()
                FrmReport.ShowDialog()
            End If
        End If

    End Sub
End Class
