' Handles the journal-entry screen's New and Print buttons. New clears the form inside a
' save-status loading scope and resets access, branch, grid, currency, cost centre and
' settlement-account defaults. It then marks the form clean so those defaults do not count as
' edits. Print checks line order and permission, reads the debit and credit total texts, and binds
' the grid to a printable link. The link is wrapped in a report frame built from the header fields
' and shown in the shared report form, then the printing objects are disposed and the print is
' logged to user history.
Imports System.Data
Imports DevExpress.Office.Utils
Imports DevExpress.XtraEditors
Imports System.Data.OleDb
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrintingLinks
Imports System.Globalization

Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    ' ملف صفحة القيد المالي - حالة القيد والسندات.


#Region "Buttons"
    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click

        ' When this returns False the click ends here, before any field or grid is touched.
        If Not QaidQuickConfirmDiscardOrder() Then Return
        SilaDeletedDocumentUi.Apply(Me, False)

        ' A direct call that passes Nothing for e skips the create-permission prompt; only calls
        ' that carry event args are checked.
        If Not IsNothing(e) Then
            If Not SilaPermissionEvaluator.CanExecuteResource("accounting.journal", "Create", True) Then
                XtraMessageBox.Show("عذرًا... ليست لديك صلاحية إنشاء قيد مالي.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
        End If

        ' All resets below run with SkipSetIsDirty raised so the many Text assignments do not flag
        ' the entry as edited; the flag is lowered and is_Dirty forced False only at the end of
        ' this block.
        Using SaveStatus.BeginLoading()

            SkipSetIsDirty = True

            OBJ.ClearControls(Me, "CLEAR")
            ' The header of the entry on screen is not tagged for clearing: left, its number makes the
            ' access check below lock the new entry as a loaded one.
            QaidID.Text = "" : QaidMalyID.Text = "" : DocumentNo.Text = "" : QaidNote.Text = ""

            QaidResetLoadedDocumentAccess()
            SilaDimensionUi.ResetDocumentBranch(BranchID, BranchName, _sheetBranchId)

            ' The quick grid resets through its own path; otherwise the plain grid gets a fresh
            ' empty table and the bound id is zeroed so the grid is tied to no saved entry.
            If QaidQuickGridEnabled Then
                QaidQuickResetForNewJournal()
            Else
                GridControl1.DataSource = QaidGridCreateEmptyTable()
                QaidGridBoundQaidID = 0
            End If

            ' SaveUser keeps this cleared value, while SaveDate and SaveTime are overwritten just
            ' below.
            SaveUser.Text = DBNull.Value.ToString()
            SaveDate.Text = DBNull.Value.ToString()
            SaveTime.Text = DBNull.Value.ToString()

            DocumentType.Text = DocumentType_Sheet

            SaveDate.Text = Format(Now, SysDateFormat)
            ' Settlement-date mode stores minutes only, e.g. 14:05 rather than 14:05:37.
            If IsQaidTaswyaDateMode() Then
                SaveTime.Text = Format(Now, "HH:mm")
            Else
                SaveTime.Text = Format(Now, "HH:mm:ss")
            End If
            DocumentWait.Text = "1"

            ' The wait handler is called by hand so the new value of 1 takes effect during the
            ' reset.
            DocumentWait_TextChanged(Nothing, Nothing)

            DocumentDate.EditValue = Now.Date

            GridView1.ClearColumnsFilter()
            GridView1.ClearFindFilter()

            GridView1.ClearGrouping()
            GridView1.ClearSorting()

            ' Amount inputs, totals and the difference all restart at zero with three decimals,
            ' and the captured output totals are reset to match.
            Currma.Text = "0.000"
            Currda.Text = "0.000"

            Currma.ReadOnly = False
            Currda.ReadOnly = False

            CaptureQaidOutputTotals(0D, 0D)

            SumMa.Text = "0.000"
            SumDa.Text = "0.000"

            AlfarqAlmaly.Text = "0.000"
            LblAlfarqAlmaly.Text = LblAlfarqAlmaly.Tag & " :"

            ' A sheet-level currency fixes the entry's currency at its stored rate, shown with n4
            ' formatting after the name, and locks the name field; the system-currency branch uses
            ' rate 1 and does not reset ReadOnly.
            If Sheet_QaidCurrID <> 0 Then
                Dim curr = CurrencyNameCached(Sheet_QaidCurrID)

                CurrSarf.Text = OBJ.ToDec(StoredCurrencyRateOrOne(Sheet_QaidCurrID), "n4")
                CurrName.Text = curr & " - " & OBJ.ToDec(CurrSarf.Text, "n4")

                CurrID.Text = Sheet_QaidCurrID

                CurrName.ReadOnly = True
            Else
                CurrSarf.Text = OBJ.ToDec(1, "n4")
                CurrName.Text = SysCurrName & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
                CurrID.Text = SysCurrID

            End If

            GroupDefultCurrQema.Visible = False
            GroupDefultCurrQema.Text = "القيمة بـ : " & SysCurrName

            ' HasCurr False marks a single-currency entry, so the print frame omits the
            ' multi-currency line; the currency change handler is then called by hand so dependent
            ' fields follow CurrID.
            HasCurr = False

            CurrID_EditValueChanged(Nothing, Nothing)


            BtnQaidDon.Enabled = True
            BtnDelete.Enabled = False

            GroupQaidRow.Enabled = True
            KhazenaMelsavelAlbaky.Enabled = True

            DocumentDate.ReadOnly = False
            QaidNote.ReadOnly = False

            BtnPrev.Enabled = True
            BtnNext.Enabled = True

            'لو تم فتح القيد من زر من الازارير لجلب تسلسل لمركز فعلي
            If Not Sheet_QaidTreeCostID = 0 Then
                TreeCostID.Text = Sheet_QaidTreeCostID
                TreeCostName.Text = TreeCostNameCached(Sheet_QaidTreeCostID)

            Else
                ' Without a sheet cost centre, the user's own one is used when nonzero; with no
                ' user row or a zero value the field keeps what the clear left.
                If Not IsNothing(UserDr) Then

                    If Not OBJ.ToDec(UserDr("TreeCostID")) = 0 Then
                        TreeCostID.Text = UserDr("TreeCostID")
                        TreeCostName.Text = TreeCostNameCached(OBJ.ToDec(UserDr("TreeCostID")))
                    End If

                End If
            End If

            ' The cost centre is locked when cost-centre form access is denied or the user row
            ' forbids changing it; a missing user row alone does not lock it.
            If Not GlobalVariables.FormAccess("مراكز التكلفة", False) OrElse (Not IsNothing(UserDr) AndAlso OBJ.ToDec(UserDr("ChangeTreeCost")) = 0) Then
                TreeCostName.ReadOnly = True
                TreeCostName.TabStop = False
            Else
                TreeCostName.ReadOnly = False
                TreeCostName.TabStop = True
            End If

            ' Settlement mode takes the revenue account from the tree row by settlement type; any
            ' other type leaves treeErad at 0, so the name lookup runs for TreeID 0.
            If BarQaidTaswya Then
                Dim treeErad As Long = 0

                If BarQaidTaswya_Type = "QaidTaswyaKhazena" Then
                    treeErad = OBJ.ToDec(TreeDr("TreeID_EradKhazena"))
                ElseIf BarQaidTaswya_Type = "QaidTaswyaCard" Then
                    treeErad = OBJ.ToDec(TreeDr("TreeID_EradCard"))
                End If

                TreeID_Erad.Text = treeErad
                TreeName_Erad.Text = OBJ.GetValue("SELECT TreeName FROM TblTree WHERE TreeID=" & treeErad, "TreeName")

            End If

            If QaidQuickGridEnabled Then
                QaidQuickFocusQaidNote()
            Else
                QaidGridQueueQaidNoteFocus(True)
            End If

            BtnQaidDon.Enabled = True
            BtnDelete.Enabled = False
            BtnPrev.Enabled = True
            BtnNext.Enabled = True
            DeletedDocumentLable.Visible = False
            DonDocumentLable.Visible = False
            ' With the skip flag lowered and is_Dirty forced False, the defaults set above count
            ' as an unchanged new entry before the edit state is refreshed.
            SkipSetIsDirty = False
            is_Dirty = False

            QaidGridRefreshEditState()

            BtnQaidDon.Text = "ترحيل"
        End Using

        ' Reported after the loading scope is disposed, so the new-entry status follows the
        ' finished reset.
        SaveStatus.ReportNew()
    End Sub

    Private Function BuildQaidPrintFrame(ByVal titlePrefix As String, ByVal debitText As String, ByVal creditText As String) As VelratoReportFrameInfo
        ' An automatic entry has an entry id but no sequence, e.g. QaidMalyID 0 with QaidID 57;
        ' its title says so and the document-number line is left out.
        Dim isAutoQaid = OBJ.ToDec(QaidMalyID.Text) = 0 AndAlso OBJ.ToDec(QaidID.Text) <> 0
        Dim frame = New VelratoReportFrameInfo() With {
            .Title = If(isAutoQaid, "قيد آلي", titlePrefix & QaidMalyID.Text),
            .Kind = VelratoReportFrameKind.Document,
            .BranchId = _sheetBranchId,
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now,
            .SignatureText = Sheet_QaidDocumentSing
        }

        ' Each header line is added only when its field has text; a Date value prints as
        ' yyyy-MM-dd in the invariant culture, any other non-Nothing value as its raw text.
        If LblTitel.Text.Trim.Length > 0 Then
            frame.FilterLines.Add("الدفتر: " & LblTitel.Text.Trim)
        End If
        If Not isAutoQaid AndAlso DocumentNo.Text.Trim.Length > 0 Then
            frame.FilterLines.Add("رقم المستند: " & DocumentNo.Text.Trim)
        End If
        If QaidID.Text.Trim.Length > 0 Then
            frame.FilterLines.Add("رقم القيد: " & QaidID.Text.Trim)
        End If
        If TypeOf DocumentDate.EditValue Is Date Then
            frame.FilterLines.Add("تاريخ القيد: " & CDate(DocumentDate.EditValue).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
        ElseIf DocumentDate.EditValue IsNot Nothing Then
            frame.FilterLines.Add("تاريخ القيد: " & Convert.ToString(DocumentDate.EditValue))
        End If
        If HasCurr = True Then
            frame.FilterLines.Add("نوع القيد: بأكثر من عملة")
        End If
        If QaidNote.Text.Trim.Length > 0 Then
            frame.FilterLines.Add("البيان: " & QaidNote.Text.Trim)
        End If

        ' Both totals use the texts passed in by the caller rather than recomputing them from the
        ' grid.
        frame.AddTotal("إجمالي القيد", "المدين", debitText, Nothing)
        frame.AddTotal("إجمالي القيد", "الدائن", creditText, Nothing)
        Return frame
    End Function

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        ' Printing is refused while the quick grid holds an unsaved line order, so the printout
        ' cannot show an order that differs from the saved one.
        If QaidQuickGridEnabled AndAlso _qaidQuickBook IsNot Nothing AndAlso _qaidQuickBook.OrderDirty Then
            XtraMessageBox.Show("احفظ ترتيب الأسطر قبل الطباعة.", "الطباعة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        If Not SilaPermissionEvaluator.CanExecuteResource("accounting.journal", "Print", True) Then
            XtraMessageBox.Show("عذرًا... ليست لديك صلاحية طباعة القيد المالي.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim debitTotalText As String = ""
        Dim creditTotalText As String = ""

        ' If the totals cannot be read, the print is aborted and only the exception type name is
        ' traced.
        Try
            CaptureQaidReportTotalTexts(debitTotalText, creditTotalText)
        Catch ex As Exception
            Trace.TraceWarning("QaidNumberFooterUnavailable: " & ex.GetType().Name)
            XtraMessageBox.Show("تعذرت قراءة إجماليات القيد. أعد فتح القيد ثم حاول طباعته.", "الطباعة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End Try


        ' A fresh printing system and link are made for each print; both are disposed after the
        ' dialog closes.
        Dim printingSystem1 As New DevExpress.XtraPrinting.PrintingSystem()

        Dim printableComponentLink1 As New DevExpress.XtraPrinting.PrintableComponentLink(printingSystem1)
        printingSystem1.Links.Add(printableComponentLink1)

        printableComponentLink1.Component = GridControl1

        SilaGridPrint.PrepareRightToLeft(printableComponentLink1)

        ' The column plan, when present, adjusts the link before the report frame is applied.
        If QaidColumnPlan IsNot Nothing Then
            QaidColumnPlan.PreparePrint(printableComponentLink1)
        End If

        printableComponentLink1.RightToLeftLayout = True

        Dim Title As String = "القيد المالي رقم "


        ' Settlement modes replace the title, e.g. a cash settlement with sequence 12 is titled
        ' and saved as "تسوية خزينة رقم 12".
        If BarQaidTaswya Then
            If BarQaidTaswya_Type = "QaidTaswyaKhazena" Then
                Title = "تسوية خزينة رقم "
            ElseIf BarQaidTaswya_Type = "QaidTaswyaCard" Then
                Title = "تسوية بطاقة رقم "
            End If

        End If

        printableComponentLink1.PrintingSystem.ExportOptions.PrintPreview.DefaultFileName = Title & QaidMalyID.Text

        VelratoReportFrame.Apply(printableComponentLink1, BuildQaidPrintFrame(Title, debitTotalText, creditTotalText))

        ' The viewer is bound before the document is generated and refreshed both before and after
        ' generation.
        FrmReport.docViewer.DocumentSource = printableComponentLink1
        FrmReport.docViewer.Refresh()
        printableComponentLink1.CreateDocument()
        FrmReport.docViewer.Refresh()

        FrmReport.DocumentTitel = Title & QaidMalyID.Text
        FrmReport.DocumentNo = ""
        FrmReport.HesabNum = ""
        FrmReport.reciver_number = ""
        ' ShowDialog blocks, so clearing the viewer source, disposing the link and logging the
        ' print all happen only after the user closes the report.
        FrmReport.ShowDialog()
        FrmReport.docViewer.DocumentSource = Nothing
        printableComponentLink1.Dispose()
        printingSystem1.Dispose()

        'تسجيل تاريخ العمل
        SetUserHistory(DocumentType_Sheet, OBJ.ToDec(QaidMalyID.Text), "طباعة قيد", "طباعة [ القيد المالي ] رقـم تسلسل: [ " & QaidMalyID.Text & " ]  عند الساعة: " & Now & " ")
    End Sub

#End Region

End Class
