' Builds a hospital service invoice report for the invoice number on the form, then prints it,
' previews it, or hands it to a delivery hook. BtnPrint_MouseDown loads the saved lines together
' with the invoice header, patient, clinic and doctor data. It can collapse them into one summary
' row through CollapseToSummaryLine, then rewrites the numeric text columns through
' ProjectSavedServiceNumberText. That rewrite uses a number-format snapshot taken from the current
' connection, which is checked again before output. DailyDoctorVisitOrder gives a patient's
' position among the same day's visits for a clinic, doctor and visit period.
Imports System.Drawing.Printing
Imports System.Globalization
Imports DevExpress.XtraEditors
Imports DevExpress.XtraReports.UI

Partial Public Class FrmSickFatora
    Inherits XtraForm

    ''' <summary>
    ''' A left click or a Nothing argument prints the report and a right click previews it; both
    ''' paths log the action to user history and print laboratory labels afterwards. Medical order
    ''' mode, doctor users and a False result from PrepareInvoicePrint end the handler before any
    ''' query runs.
    ''' </summary>
    Private Sub BtnPrint_MouseDown(sender As Object, e As MouseEventArgs)

        If Me.MedicalOrderMode OrElse MedicalFinancialVisibility.IsDoctorUser() Then
            Exit Sub
        End If

        Try

            If Not PrepareInvoicePrint() Then
                Exit Sub
            End If

            Dim connectionString As String = OBJ.SQLconn.ConnectionString
            ' The snapshot is taken before the query so the check at the end can detect that the
            ' connection changed while the report was being built.
            Dim numberSnapshot As VelratoNumberFormat.Snapshot = VelratoNumberFormat.Capture(connectionString)
            ' Each numeric column is read twice: as formatted text under its own name and as
            ' decimal(28,6) under a "__Number_" prefix. ProjectSavedServiceNumberText pairs the
            ' two by that prefix. Hidden rows are filtered out unless the deleted-document label
            ' is visible. ROW_NUMBER supplies the printed line number i in IDNumber order, and f.*
            ' adds header columns such as Total, TotalAlmadfo and SickNo, which are used further
            ' down.
            Dim DT As DataTable = VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection("SELECT a.ItemID, a.ItemName, " &
            "a.EiadaTypeNo, a.EiadaNo, a.DocNo, " &
            "f.FatoraID AS PrintHeaderFatoraID, " &
            "f.Alsafy AS PrintHeaderAlsafy, " &
            "f.TotalAlmadfo AS PrintHeaderTotalAlmadfo, " &
            "f.PayMethod AS PrintHeaderPayMethod, " &
            "f.ComNo AS PrintHeaderComNo, " &
            "COALESCE(f.ChCompany, s.ChCompany) AS PrintHeaderChCompany, " &
            "f.SickNo AS PrintHeaderSickNo, f.EiadaNo AS PrintHeaderEiadaNo, f.DocNo AS PrintHeaderDocNo, " &
            "f.SaveDate AS PrintHeaderSaveDate, f.VisitFatra AS PrintHeaderVisitFatra, " &
            "FORMAT(a.Kmia, '0.000') AS Kmia, " &
            "FORMAT(a.Sar, 'n3') AS ItemSar, " &
            "FORMAT(Sum, 'n3') AS Sum, " &
            "FORMAT(a.Almadfo, 'n3') AS Almadfo, " &
            "FORMAT(a.SumAlmadfo, 'n3') AS SumAlmadfo, " &
            "CAST(a.Kmia AS decimal(28,6)) AS __Number_Kmia, " &
            "CAST(a.Sar AS decimal(28,6)) AS __Number_ItemSar, " &
            "CAST(a.Sum AS decimal(28,6)) AS __Number_Sum, " &
            "CAST(a.Almadfo AS decimal(28,6)) AS __Number_Almadfo, " &
            "CAST(a.SumAlmadfo AS decimal(28,6)) AS __Number_SumAlmadfo, " &
            "a.KhedmaDate, a.LineIndex, c.EiadaTypeName, b.EiadaName, " &
            "(SELECT TOP(1) SickName FROM TblSick WHERE SickNo=f.SickNo) AS SickName, " &
            "(SELECT TOP(1) SickBarcode FROM TblSick WHERE SickNo=f.SickNo) AS SickBarcode, " &
            "(SELECT TOP(1) TreeID FROM TblSick WHERE SickNo=f.SickNo) AS TreeID, " &
            "(SELECT TOP(1) BirthDate FROM TblSick WHERE SickNo=f.SickNo) AS BirthDate, " &
            "(SELECT TOP(1) SickComID FROM TblSick WHERE SickNo=f.SickNo) AS SickComID, " &
            "(SELECT TOP(1) ComName FROM TblCompany WHERE ComNo=f.ComNo) AS ComName, " &
            "(SELECT TOP(1) DocName FROM TblDoctor WHERE DocNo=a.DocNo) AS DocName, e.ExamNo, " &
            "f.*, " &
            "ROW_NUMBER() OVER (ORDER BY a.IDNumber) AS i " &
            "FROM TblFatoraHaraka a JOIN TblEiada b ON a.EiadaNo =b.EiadaNo " &
            "JOIN TblEiadaType c ON b.EiadaTypeNo=c.EiadaTypeNo " &
            "JOIN TblItem e ON a.ItemID=e.ItemID " &
            "JOIN TblKhedma f ON a.FatoraID=f.FatoraID " &
            "LEFT JOIN TblSick s ON s.SickNo=f.SickNo " &
            "WHERE a.FatoraID=" & OBJ.ToDec(FatoraID.Text, Nothing) & " " &
            "AND a.DocumentType=" & CLng(DocumentType_Sheet) & " " &
            If(DeletedDocumentLable.Visible, "", "AND (a.HideRow=0 OR a.HideRow IS NULL) ") &
            "AND a.HospitalInfo=N'fat_khedma' " &
            "ORDER BY IDNumber", 30,
                                                                            connectionString, Nothing)

            ' No rows means the invoice was not found for this number and document type; the
            ' message asks the user to save the invoice first.
            If DT.Rows.Count = 0 Then
                XtraMessageBox.Show("عذراً... هــذه الـفـاتـورة غـيـر مـوجـودة, الرجاء التـأكـد مـن حـفـظ الـفـاتـورة", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' Only rows after the first are removed by the collapse, so this DataRow stays in the
            ' table and becomes the summary row.
            Dim row As DataRow = DT.Rows(0)
            If Me.PrintInvoiceAsSummary Then
                Me.CollapseToSummaryLine(DT)
            End If

            ' The numeric companions must match the summary text; otherwise the projection below
            ' would write the first line's own quantity and price back over it. For example, a
            ' header Total of 250 gives quantity 1, price 250 and sum 250.
            If Me.PrintInvoiceAsSummary Then
                DT.Rows(0)("__Number_Kmia") = 1D
                Dim total As Decimal = VelratoNumberOutputOnly.DecimalField(row, "Total")
                DT.Rows(0)("__Number_ItemSar") = total
                DT.Rows(0)("__Number_Sum") = total
            End If

            If Me.MedicalOrderMode OrElse MedicalFinancialVisibility.IsDoctorUser() Then
                Exit Sub
            End If

            ' Runs after the summary adjustments so the formatted text follows the final numeric
            ' values.
            ProjectSavedServiceNumberText(DT, numberSnapshot)

            ' طباعة
            Dim MyPS As New PrinterSettings()
            ' A new PrinterSettings reports the system default printer, which is used for both the
            ' report and the print tool.
            Dim prnName As String = MyPS.PrinterName
            Dim Rpt As New Rpt_esal_khedma
            VelratoReportBranding.ApplyFooter(Rpt)
            Rpt.DataSource = DT
            Rpt.PrinterName = prnName

            Dim BirthDate As String = OBJ.GetValue("SELECT BirthDate FROM TblSick WHERE SickNo=" & OBJ.ToDec(DT.Rows(0).Item("SickNo"), Nothing), "BirthDate")
            Dim AgeMonths As String = OBJ.GetValue("SELECT AgeMonths FROM TblSick WHERE SickNo=" & OBJ.ToDec(DT.Rows(0).Item("SickNo"), Nothing), "AgeMonths")
            Rpt.Parameters("age").Value = VelratoPatientAge.PrintParameter(BirthDate, AgeMonths, Now.Date)
            ' The remaining amount is net minus paid, for example 150.000 − 100.000 = 50.000,
            ' formatted n3.
            Rpt.Parameters("albaqe").Value = OBJ.ToDec(OBJ.ToDec(row("PrintHeaderAlsafy"), Nothing) - OBJ.ToDec(row("PrintHeaderTotalAlmadfo"), Nothing), "n3")
            ' The paid total is turned into words with the system currency and a fractional-unit
            ' name, and a fixed closing phrase is appended.
            Rpt.Parameters("CharTotal").Value = VelratoNumberDisplayHooks.AmountWords(numberSnapshot, OBJ.ToDec(DT.Rows(0).Item("TotalAlmadfo"), Nothing), SysCurrName, "جـزء",
                                                                                  Function(amount As Decimal, currency As String, subcurrency As String) OBJ.NumericStrings(amount, currency, subcurrency)) & " فقط لاغير"
            Rpt.Parameters("HajezNo").Value = DailyDoctorVisitOrderForSaved(row)

            ' ChCompany comes from the invoice header, falling back to the patient record, and
            ' only a nonzero value shows the company details table.
            If OBJ.ToDec(row("PrintHeaderChCompany"), Nothing) <> 0 Then
                Rpt.TableComDetails.Visible = True
            End If

            ' The balance is looked up through the patient's TreeID in TblTree. A positive or a
            ' negative value selects one of two label texts, while zero leaves both the label and
            ' the amount empty.
            Dim treeMelsavel = OBJ.ToDec(OBJ.GetValue("SELECT TreeMelsavel FROM TblTree WHERE TreeID=" & OBJ.ToDec(OBJ.GetValue("SELECT TOP(1) TreeID FROM TblSick WHERE SickNo=" & OBJ.ToDec(row("PrintHeaderSickNo"), Nothing), "TreeID"), Nothing), "TreeMelsavel"), "n3")
            Dim Melsavel2 As String = Convert.ToString(treeMelsavel)

            If OBJ.ToDec(treeMelsavel, Nothing) > 0 Then
                Rpt.Parameters("LblMelsavel").Value = "يوجد عليكم رصيد بقيمة :"
                Rpt.Parameters("melsavel").Value = "[ " & Melsavel2 & " ] " & SysCurrName
            ElseIf OBJ.ToDec(treeMelsavel, Nothing) < 0 Then
                Rpt.Parameters("LblMelsavel").Value = "يوجد لديكم رصيد بقيمة :"
                Rpt.Parameters("melsavel").Value = "[ " & Melsavel2 & " ] " & SysCurrName
            Else
                Rpt.Parameters("LblMelsavel").Value = ""
                Rpt.Parameters("melsavel").Value = ""
            End If
            ' The checkbox hides the balance panel whatever its value.
            If ch_hide_melsavel.Checked = True Then
                Rpt.MelsavelPanel.Visible = False
            End If

            Rpt.Parameters("PayMethod").Value = SavedPayMethodText(row("PrintHeaderPayMethod"))
            Rpt.Parameters("UserName").Value = User
            Rpt.Parameters("name1").Value = OBJ.GetValue("SELECT Titel AS name1 FROM TblInfo", "name1")
            Rpt.Parameters("name2").Value = OBJ.GetValue("SELECT SubTitel AS name2 FROM TblInfo", "name2")
            Rpt.Parameters("address").Value = OBJ.GetValue("SELECT Adress AS address FROM TblInfo", "address")
            ' The logo file name stored in TblInfo is resolved under the application's rsc folder.
            Rpt.PicLogo.ImageUrl = Application.StartupPath & "\rsc\" & OBJ.GetValue("SELECT ImagePath AS image_path FROM TblInfo", "image_path")

            Rpt.XrTotal.TextFormatString = "{0:n3}"
            Rpt.XrAlkhasm.TextFormatString = "{0:n3}"
            Rpt.XrAlsafy.TextFormatString = "{0:n3}"
            Rpt.XrTotalAlmadfo.TextFormatString = "{0:n3}"
            VelratoDocumentStateMark.ApplyToReport(Rpt,
                                                Me)

            ' If the active connection no longer matches the captured snapshot, the exception is
            ' caught below and shown instead of producing a report.
            If Not numberSnapshot.BelongsTo(OBJ.SQLconn.ConnectionString) Then
                Throw New InvalidOperationException("ReportCompanyChanged")
            End If

            If Me.MedicalOrderMode OrElse MedicalFinancialVisibility.IsDoctorUser() Then
                Exit Sub
            End If

            ' The number formatting is prepared before CreateDocument so the generated pages use
            ' the snapshot's formats.
            VelratoNumberOutputOnly.Prepare(Rpt,
                                         numberSnapshot, Nothing, Nothing)
            Rpt.CreateDocument()
            If (IsNothing(e) OrElse e.Button = MouseButtons.Left) Then
                ' When a delivery sink is set, it receives the report and printer name in place of
                ' direct printing; the report is disposed only on the direct-print path.
                Dim deliverySink As Action(Of Object, String) = InvoicePrintDeliverySink
                If deliverySink IsNot Nothing Then
                    deliverySink.Invoke(Rpt, prnName)
                Else
                    Rpt.PrinterName = prnName
                    Using printTool As New ReportPrintTool(Rpt, False)
                        printTool.Print(prnName)
                    End Using
                    Rpt.Dispose()
                End If

                Dim Fdesc = "طباعة فاتورة خدمة مستشفى رقم [ " & OBJ.ToDec(FatoraID.Text, Nothing) & " ]  عند الساعة: " & Now & " "
                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text, Nothing), "طباعة فاتورة خدمة مستشفى", Fdesc)
                PrintLaboratoryLabelsAfterReceipt()

            ElseIf e.Button = MouseButtons.Right Then
                ' In preview, the sink receives an empty printer name, which separates it from the
                ' print call above.
                Dim previewSink As Action(Of Object, String) = InvoicePrintDeliverySink
                If previewSink IsNot Nothing Then
                    previewSink.Invoke(Rpt, "")
                Else
                    My.Forms.FrmReport.docViewer.DocumentSource = Rpt
                    My.Forms.FrmReport.docViewer.Refresh()
                    My.Forms.FrmReport.ShowDialog()
                End If

                Dim Fdesc = "عرض فاتورة خدمة مستشفى رقم [ " & OBJ.ToDec(FatoraID.Text, Nothing) & " ]  عند الساعة: " & Now & " "
                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text, Nothing), "عرض فاتورة خدمة مستشفى", Fdesc)
                PrintLaboratoryLabelsAfterReceipt()
            End If

        Catch ex As Exception
            ' Any failure in the query, lookups or output is reported through the error details
            ' form with the handler's name as its source.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmSickFatora.BtnPrint_MouseDown", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try

    End Sub
    ''' <summary>
    ''' Loads every visit for the form's clinic, doctor, save date and visit period in IDNumber
    ''' order, then finds the form's patient among them. When the patient appears more than once,
    ''' the last match wins. With the patient in the third row, the index is 2 and the result is 3;
    ''' with no match, OrderNumber stays 0 and the result is 1.
    ''' </summary>
    Private Function DailyDoctorVisitOrder() As Long
        Dim Q As Object
        Dim OrderNumber As Long
        Dim obj_t As DataRow()

        ' Single quotes in the visit period are doubled before the text is placed inside the N''
        ' literal.
        Q = "SELECT a.SickNo FROM TblKhedma a WHERE EiadaNo=" & OBJ.ToDec(EiadaNo.Text, Nothing) & " AND DocNo=" & OBJ.ToDec(DocNo.Text, Nothing) & " AND SaveDate='" & Format(CType(SaveDate.EditValue, Date), "yyyy-MM-dd") & "'" & " AND VisitFatra=N'" & VisitFatra.Text.Trim.Replace("'", "''") & "' ORDER BY IDNumber"
        Dim DT As DataTable = OBJ.GetDataTable(Q)

        obj_t = DT.Select("SickNo=" & OBJ.ToDec(SickNo.Text, Nothing) & "")
        For Each row In obj_t
            OrderNumber = DT.Rows.IndexOf(row)
        Next

        DailyDoctorVisitOrder = OrderNumber + 1

    End Function

    ''' <summary>
    ''' The two arrays are parallel: fieldNames(i) is formatted as numberKinds(i), so they must keep
    ''' the same length and order. For each row, every text column is rebuilt from its "__Number_"
    ''' decimal companion, and the text read from the database is passed along with it.
    ''' </summary>
    Private Shared Sub ProjectSavedServiceNumberText(table As DataTable, snapshot As VelratoNumberFormat.Snapshot)
        Dim fieldNames As String() = {
        "Kmia",
        "ItemSar",
        "Sum",
        "Almadfo",
        "SumAlmadfo"
    }
        Dim numberKinds As VelratoNumberKind() = {
        VelratoNumberKind.Quantity,
        VelratoNumberKind.Price,
        VelratoNumberKind.Amount,
        VelratoNumberKind.Amount,
        VelratoNumberKind.Amount
    }

        For Each row As DataRow In table.Rows
            For index As Integer = 0 To fieldNames.Length - 1
                Dim fieldName As String = fieldNames(index)
                Dim databaseText As String = Convert.ToString(row(fieldName),
                                                              CultureInfo.CurrentCulture)
                row(fieldName) = VelratoNumberOutputOnly.Text(snapshot,
                                                           numberKinds(index),
                                                           row("__Number_" & fieldName),
                                                           databaseText)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Clinic and doctor names are gathered into sets before the extra rows are deleted, so their
    ''' distinct counts still cover all lines. Only the first row is kept and relabelled as the
    ''' total.
    ''' </summary>
    Private Sub CollapseToSummaryLine(reportData As DataTable)
        If reportData Is Nothing OrElse reportData.Rows.Count = 0 Then
            Return
        End If

        ' For example, lines from two clinics with one doctor give a multiple-departments label
        ' and keep that doctor's name; two doctors blank the doctor name.
        Dim eiadaNames As New HashSet(Of String)
        Dim doctorNames As New HashSet(Of String)
        For Each reportRow As DataRow In reportData.Rows
            eiadaNames.Add(Convert.ToString(reportRow("EiadaName")))
            doctorNames.Add(Convert.ToString(reportRow("DocName")))
        Next

        While reportData.Rows.Count > 1
            reportData.Rows.RemoveAt(reportData.Rows.Count - 1)
        End While

        Dim summaryRow As DataRow = reportData.Rows(0)
        ' Total comes from the invoice header columns that every row carries through f.*, so it is
        ' the whole invoice total rather than the first line's amount.
        Dim grandTotal = OBJ.ToDec(summaryRow("Total"), "n3")

        summaryRow("ItemName") = "إجمالي الخدمات الطبية"
        summaryRow("EiadaName") = If(eiadaNames.Count = 1,
    summaryRow("EiadaName"),
    "عدة أقسام")
        summaryRow("DocName") = If(doctorNames.Count = 1,
    summaryRow("DocName"),
    "")
        ' This text matches the numeric value 1 that the caller writes into __Number_Kmia.
        summaryRow("Kmia") = "1.000"
        summaryRow("ItemSar") = grandTotal
        summaryRow("Sum") = grandTotal
        summaryRow("i") = 1
        ' AcceptChanges commits the edits so the table holds a single unchanged row when it is
        ' bound to the report.
        reportData.AcceptChanges()
    End Sub


End Class
