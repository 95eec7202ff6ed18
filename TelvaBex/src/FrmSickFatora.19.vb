' Handles discount entry, record navigation and invoice printing on the form. Leaving total,
' alkhasm or alkhasm_nisba rounds the amounts to three decimals and checks alkhasm against a limit
' picked by alkhasm_type, against the user's AlkhasmNisba allowance, and against the paid amount
' kept in total_almadfo.Tag. Skip_Event is shared state: total_Leave raises it while alkhasm is
' being checked, and the percentage and type handlers then do nothing. The previous and next
' buttons move FatoraID through TblKhedma and reload through FatoraID_KeyDown. The print handlers
' all go through BtnPrint_MouseDown, and PrepareInvoicePrint checks rights and saved state first,
' saving the invoice when needed.
Imports System.Data.SqlClient
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors

Partial Public Class FrmSickFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' One handler serves three fields, but only a sender of alkhasm raises Skip_Event. Each early
    ''' Exit Sub lowers it again for that sender, so any new exit path must do the same or the flag
    ''' stays raised.
    ''' </summary>
    Private Sub total_Leave(sender As Object, e As EventArgs) Handles total.Leave, alkhasm.Leave, alkhasm_nisba.Leave
        Dim txt As TextEdit = TryCast(sender, TextEdit)
        If txt.Name = alkhasm.Name Then
            Skip_Event = True
        End If
        total.Text = OBJ.ToDec(total.Text, "n3")
        total_almadfo.Text = OBJ.ToDec(total_almadfo.Text, "n3")
        If OBJ.ToDec(alkhasm.Text) <> 0 Then
            alkhasm.Text = OBJ.ToDec(alkhasm.Text, "n3")
        Else
            alkhasm.Text = OBJ.ToDec(0, "n3")
        End If
        If alkhasm_type.SelectedIndex = 0 Then
            Dim ok As Integer = 0
            If Not IsNothing(UserDr) Then
                ' ok keeps the text before the first "%" of the user's allowance, so "15%" gives
                ' 15. With no user row, ok is 100, which the next check treats as no limit.
                ok = OBJ.ToDec(UserDr("AlkhasmNisba").ToString.Split("%")(0))
            Else
                ok = 100
            End If
            ' With ok = 20 and alkhasm_nisba at "25 %", 25 > 20, so the warning shows and alkhasm
            ' goes to zero. alkhasm_nisba itself keeps its text.
            If ok <> 100 AndAlso ok < OBJ.ToDec(alkhasm_nisba.Text.Split("%")(0)) Then
                XtraMessageBox.Show("عـذراً... قيـمـة الـخـصـم أكـبـر مـن القيمة المسموحة لـك", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                alkhasm.Text = OBJ.ToDec(0, "n3")
                If txt.Name = alkhasm.Name Then Skip_Event = False
                Exit Sub
            ElseIf OBJ.ToDec(alkhasm.Text) <> 0 AndAlso OBJ.ToDec(alkhasm.Text) > OBJ.ToDec(total.Text) Then
                XtraMessageBox.Show("عـذراً... قيـمـة الـخـصـم أكـبـر مـن إجمـالي الـفـاتـورة", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                alkhasm.Text = OBJ.ToDec(0, "n3")
                If txt.Name = alkhasm.Name Then Skip_Event = False
                Exit Sub
            End If
        ElseIf alkhasm_type.SelectedIndex = 1 Then
            ' Here and for index 2 the amount is capped at the section's share (all_eiada_sar) or
            ' the doctor's share (all_doc_sar), not zeroed.
            If OBJ.ToDec(alkhasm.Text) <> 0 AndAlso OBJ.ToDec(alkhasm.Text) > OBJ.ToDec(all_eiada_sar.Text) Then
                XtraMessageBox.Show("عـذراً... قيـمـة الـخـصـم أكـبـر مـن نصـيـب الـقـسـم", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                alkhasm.Text = OBJ.ToDec(all_eiada_sar.Text, "n3")
                If txt.Name = alkhasm.Name Then Skip_Event = False
                Exit Sub
            End If
        ElseIf alkhasm_type.SelectedIndex = 2 Then
            If OBJ.ToDec(alkhasm.Text) <> 0 AndAlso OBJ.ToDec(alkhasm.Text) > OBJ.ToDec(all_doc_sar.Text) Then
                XtraMessageBox.Show("عـذراً... قيـمـة الـخـصـم أكـبـر مـن نصـيـب الـطـبـيـب", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                alkhasm.Text = OBJ.ToDec(all_doc_sar.Text, "n3")
                If txt.Name = alkhasm.Name Then Skip_Event = False
                Exit Sub
            End If
        End If

        ' This applies when the pay method value is 1 or a paid amount sits in the Tag. With
        ' method 1 and a Tag of 0, any nonzero alkhasm is capped down to 0.
        If CurrentPayMethodValue() = 1 OrElse OBJ.ToDec(total_almadfo.Tag) <> 0 Then
            If OBJ.ToDec(alkhasm.Text) <> 0 AndAlso OBJ.ToDec(alkhasm.Text) > OBJ.ToDec(total_almadfo.Tag) Then
                XtraMessageBox.Show("عـذراً... قيـمـة الـخـصـم أكـبـر مـن القيمة المدفوعة للمريض", "خــطــأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                alkhasm.Text = OBJ.ToDec(total_almadfo.Tag, "n3")
                If txt.Name = alkhasm.Name Then Skip_Event = False
                Exit Sub
            End If
        End If

        ' Normal path: the flag is lowered here for the alkhasm sender.
        If txt.Name = alkhasm.Name Then
            Skip_Event = False
        End If
    End Sub
    ''' <summary>
    ''' Setting txt.Text below raises this event again. On that second pass the text already holds "
    ''' %", so neither branch runs and the recursion stops.
    ''' </summary>
    Private Sub alkhasm_nisba_TextChanged(sender As Object, e As EventArgs) Handles alkhasm_nisba.TextChanged
        Dim txt As TextEdit = TryCast(sender, TextEdit)
        If txt.Text = "" Then
            alkhasm.Text = OBJ.ToDec(0, "n3")
        ElseIf Not (txt.Text = "" Or txt.Text.Contains(" %")) Then
            Dim nok = OBJ.ToDec(txt.Text.Split("%")(0))
            txt.Text = nok & " %"
            ' The caret goes just before the two-character " %" suffix, so typing carries on in
            ' the number.
            txt.SelectionStart = txt.Text.Length - 2
            If OBJ.ToDec(total.Text) > 0 Then
                If Not Skip_Event Then
                    ' The amount is percent × total / 100, rounded to a whole number and then
                    ' shown with three decimals. For example, 10 % of 1234 gives 123.4, which
                    ' becomes "123.000". Nothing happens while total_Leave holds Skip_Event or
                    ' total is not positive.
                    alkhasm.Text = Format(Math.Round(OBJ.ToDec(alkhasm_nisba.Text.Split("%")(0)) * OBJ.ToDec(total.Text) / 100, 0), "n3")
                End If
            End If
        End If
    End Sub
    Private Sub alkhasm_KeyPress(sender As Object, e As KeyPressEventArgs) Handles alkhasm.KeyPress, alkhasm_nisba.KeyPress
        Dim txt As TextEdit = TryCast(sender, TextEdit)
        OBJ.AllowDicemal(txt, e, 3)
    End Sub
    ''' <summary>
    ''' Selecting everything lets new typing replace the whole value, including the " %" suffix.
    ''' </summary>
    Private Sub alkhasm_nisba_Enter(sender As Object, e As EventArgs) Handles alkhasm_nisba.Enter
        Dim txt As TextEdit = TryCast(sender, TextEdit)
        txt.SelectAll()
    End Sub
    ''' <summary>
    ''' Changes made while total_Leave holds Skip_Event are ignored. Index 0 clears the amount, and
    ''' indexes 1 and 2 prefill it with the section or doctor share. For a company invoice the share
    ''' is capped at the paid Tag: all_eiada_sar 800 with a Tag of 500 gives 500. If neither box is
    ''' checked, alkhasm is left as it is.
    ''' </summary>
    Private Sub alkhasm_type_SelectedIndexChanged(sender As Object, e As EventArgs) Handles alkhasm_type.SelectedIndexChanged
        If Skip_Event Then Exit Sub
        If alkhasm_type.SelectedIndex = 0 Then
            alkhasm.Text = OBJ.ToDec(0, "n3")
        ElseIf alkhasm_type.SelectedIndex = 1 Then
            If ch_private.Checked Then
                alkhasm.Text = all_eiada_sar.Text
            ElseIf ch_company.Checked Then
                If OBJ.ToDec(all_eiada_sar.Text) > OBJ.ToDec(total_almadfo.Tag) Then
                    alkhasm.Text = total_almadfo.Tag
                Else
                    alkhasm.Text = all_eiada_sar.Text
                End If
            End If
        ElseIf alkhasm_type.SelectedIndex = 2 Then
            If ch_private.Checked Then
                alkhasm.Text = all_doc_sar.Text
            ElseIf ch_company.Checked Then
                If OBJ.ToDec(all_doc_sar.Text) > OBJ.ToDec(total_almadfo.Tag) Then
                    alkhasm.Text = total_almadfo.Tag
                Else
                    alkhasm.Text = all_doc_sar.Text
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' The branches compare the control Name strings "ChPrivate" and "ChCompany". Unchecking one
    ''' box checks the other, so after a user change one box stays checked. The nested
    ''' CheckedChanged events this raises find the boxes already in that state and change nothing
    ''' more.
    ''' </summary>
    Private Sub ch_private_CheckedChanged(sender As Object, e As EventArgs) Handles ch_private.CheckedChanged, ch_company.CheckedChanged
        If Skip_Checked Then Exit Sub
        Dim txt As CheckEdit = TryCast(sender, CheckEdit)
        If txt.Name = "ChPrivate" Then
            If ch_private.Checked = False Then
                ch_company.Checked = True
                ch_private.Checked = False
            Else
                ch_private.Checked = True
                ch_company.Checked = False
            End If
        ElseIf txt.Name = "ChCompany" Then
            If ch_company.Checked = False Then
                ch_private.Checked = True
                ch_company.Checked = False
            Else
                ch_company.Checked = True
                ch_private.Checked = False
            End If
        End If
    End Sub
    Private Sub btn_prev_Click(sender As Object, e As EventArgs) Handles btn_prev.Click
        If MedicalOrderMode Then Return
        ' With no FatoraID, this goes to the highest FatoraID; otherwise to the next lower one. If
        ' k is 0 no row was found and the form is left unchanged. FatoraID_KeyDown is called with
        ' Nothing for both arguments to reload the record.
        Dim k As Integer = 0
        If OBJ.ToDec(FatoraID.Text) = 0 Then
            k = OBJ.ToDec(OBJ.GetValue("SELECT TOP(1) FatoraID FROM TblKhedma WHERE 1=1 ORDER BY FatoraID DESC", "FatoraID"))
        Else
            k = OBJ.ToDec(OBJ.GetValue("SELECT TOP(1) FatoraID FROM TblKhedma WHERE FatoraID<" & OBJ.ToDec(FatoraID.Text) & " ORDER BY FatoraID DESC", "FatoraID"))
        End If
        If Not k = 0 Then
            FatoraID.Text = k
            FatoraID_KeyDown(Nothing, Nothing)
        End If
    End Sub
    Private Sub btn_next_Click(sender As Object, e As EventArgs) Handles btn_next.Click
        If MedicalOrderMode Then Return
        ' This mirrors btn_prev: the lowest FatoraID when none is shown, otherwise the next higher
        ' one.
        Dim k As Integer = 0
        If OBJ.ToDec(FatoraID.Text) = 0 Then
            k = OBJ.ToDec(OBJ.GetValue("SELECT TOP(1) FatoraID FROM TblKhedma WHERE 1=1 ORDER BY FatoraID", "FatoraID"))
        Else
            k = OBJ.ToDec(OBJ.GetValue("SELECT TOP(1) FatoraID FROM TblKhedma WHERE FatoraID>" & OBJ.ToDec(FatoraID.Text) & " ORDER BY FatoraID", "FatoraID"))
        End If
        If Not k = 0 Then
            FatoraID.Text = k
            FatoraID_KeyDown(Nothing, Nothing)
        End If
    End Sub
    Private Sub btn_copy_fat_Click(sender As Object, e As EventArgs) Handles btn_copy_fat.Click
        If MedicalOrderMode Then Return
        ' Only the saved identifiers are cleared and the other entries stay, so
        ' PrepareInvoicePrint then treats the form as unsaved.
        FatoraID.Text = ""
        QaidID.Text = ""
        esal_no.Text = ""
    End Sub
    Private Sub VisitFatra_SelectedIndexChanged(sender As Object, e As EventArgs) Handles VisitFatra.SelectedIndexChanged
        ' Only changes made while the list has focus update SelectedVisitFatra, so values set by
        ' code during a load do not overwrite it.
        If VisitFatra.Focused Then
            SelectedVisitFatra = VisitFatra.Text.Trim()
        End If
    End Sub
    Friend Property InvoicePrintDeliverySink As Action(Of Object, String)

    ''' <summary>
    ''' Returns Nothing for a non-positive id, for any query error, or when the count is not exactly
    ''' one row. The row returned carries only the FatoraID column.
    ''' </summary>
    Private Function ReadSavedInvoicePrintHeader() As DataRow
        Dim savedFatoraId As Long = OBJ.ToDec(FatoraID.Text)
        If savedFatoraId <= 0 Then Return Nothing
        Dim dt As New DataTable
        Try
            Using command As New SqlCommand("SELECT TOP(1) f.FatoraID FROM dbo.TblKhedma f WHERE f.FatoraID=@id", OBJ.SQLconn)
                command.Parameters.Add("@id", SqlDbType.BigInt).Value = savedFatoraId
                Using adapter As New SqlDataAdapter(command)
                    adapter.Fill(dt)
                End Using
            End Using
        Catch
            Return Nothing
        End Try
        If dt.Rows.Count <> 1 Then Return Nothing
        Return dt.Rows(0)
    End Function
    ''' <summary>
    ''' 0, 1 and 2 map to the same payment names as the CASE in CreateInvoiceSummaryReport. Any
    ''' other value gives an empty string.
    ''' </summary>
    Private Function SavedPayMethodText(savedPayMethod As Object) As String
        Select Case OBJ.ToDec(savedPayMethod)
            Case 0 : Return "نقدي"
            Case 1 : Return "آجل"
            Case 2 : Return "بطاقة"
            Case Else : Return ""
        End Select
    End Function
    ''' <summary>
    ''' Returns the 1-based position of the header's FatoraID among invoices with the same EiadaNo,
    ''' DocNo, date and VisitFatra, ordered by IDNumber. If the header is the second of three
    ''' matches, it returns 2. It returns 0 for a null header or no match. Quotes in VisitFatra are
    ''' doubled, and the date is written as yyyy-MM-dd.
    ''' </summary>
    Private Function DailyDoctorVisitOrderForSaved(savedHeader As DataRow) As Long
        If savedHeader Is Nothing Then Return 0
        Dim query = "SELECT a.FatoraID FROM TblKhedma a WHERE a.EiadaNo=" &
            OBJ.ToDec(savedHeader("PrintHeaderEiadaNo")) &
            " AND a.DocNo=" & OBJ.ToDec(savedHeader("PrintHeaderDocNo")) &
            " AND a.SaveDate='" & Format(CDate(savedHeader("PrintHeaderSaveDate")), "yyyy-MM-dd") & "'" &
            " AND a.VisitFatra=N'" & Convert.ToString(savedHeader("PrintHeaderVisitFatra")).Trim.Replace("'", "''") &
            "' ORDER BY a.IDNumber"
        Dim dt As DataTable = OBJ.GetDataTable(query)
        If IsNothing(dt) OrElse dt.Rows.Count = 0 Then Return 0
        Dim headerFatoraId = OBJ.ToDec(savedHeader("PrintHeaderFatoraID"))
        For i = 0 To dt.Rows.Count - 1
            If OBJ.ToDec(dt.Rows(i)("FatoraID")) = headerFatoraId Then Return i + 1
        Next
        Return 0
    End Function

    ''' <summary>
    ''' The checks run in order. Order mode or a doctor user returns False with no message; then
    ''' permission, a save in progress, and deletion recovery. An invoice already saved returns True
    ''' at once. A positive FatoraID with no saved row is refused. Only an invoice with no id is
    ''' offered save-then-print, with No as the default button.
    ''' </summary>
    Private Function PrepareInvoicePrint() As Boolean
        If MedicalOrderMode OrElse MedicalFinancialVisibility.IsDoctorUser Then Return False
        ' A User value of 0 skips the permission check. The last argument tells whether the user's
        ' BarHospitalKhedma is nonzero.
        If Not CDbl(User) = 0 AndAlso Not SilaPermissionEvaluator.CanExecuteResource(
            "hospital.invoice",
            "Print",
            OBJ.ToDec(UserDr("BarHospitalKhedma")) <> 0) Then
            XtraMessageBox.Show("عذرًا... ليست لديك صلاحية طباعة هذا المستند.",
                                "الصلاحيات",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Exclamation)
            Return False
        End If

        If InvoiceSaveInProgress Then Return False
        If MedicalDeletionRecoveryMode Then
            XtraMessageBox.Show("هذه الفاتورة في استكمال الحذف. استخدم زر الحذف لإكمال العملية أولاً.",
                                "رسـالة",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Exclamation)
            Return False
        End If
        If ReadSavedInvoicePrintHeader() IsNot Nothing Then Return True

        If CLng(OBJ.ToDec(FatoraID.Text)) > 0 Then
            XtraMessageBox.Show("هذه الفاتورة غير محفوظة أو لم يكتمل حفظها؛ أكمل الحفظ أولًا قبل الطباعة.",
                                "الطباعة",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Exclamation)
            Return False
        End If
        If XtraMessageBox.Show("الفاتورة غير محفوظة، سيتم حفظها ثم طباعتها. هل تريد المتابعة؟",
                               "الحفظ والطباعة",
                               MessageBoxButtons.YesNo,
                               MessageBoxIcon.Question,
                               MessageBoxDefaultButton.Button2) <> System.Windows.Forms.DialogResult.Yes Then Return False

        ' The save runs through the button handler, and its result is read from
        ' LastInvoiceSaveSucceeded. The header is then read again, so a save that reports success
        ' but leaves no row still blocks printing.
        BtnSave_Click(Nothing, Nothing)
        If Not LastInvoiceSaveSucceeded Then Return False
        Return ReadSavedInvoicePrintHeader() IsNot Nothing
    End Function
    Private Sub PrintInvoiceClick(sender As Object, e As EventArgs) Handles BtnPrint.Click
        ' A left click prints through BtnPrint_MouseDown with no mouse arguments. A right-button
        ' release passes its arguments instead.
        BtnPrint_MouseDown(sender, Nothing)
    End Sub
    Private Sub PreviewInvoiceRightClick(sender As Object, e As MouseEventArgs) Handles BtnPrint.MouseUp
        If e.Button = MouseButtons.Right Then BtnPrint_MouseDown(sender, e)
    End Sub
    Private Sub PrintArrowClick(sender As Object, e As EventArgs) Handles BtnPrint.ArrowButtonClick
        If MedicalOrderMode OrElse MedicalFinancialVisibility.IsDoctorUser Then Return
        ' BeginInvoke puts off the popup until the current click has been handled. The IsDisposed
        ' and Opened checks stop it from showing on a closed form or opening twice. It appears
        ' just below the button's left edge.
        BeginInvoke(New MethodInvoker(Sub()
                                          If Not IsDisposed AndAlso Not InvoicePrintMenu.Opened Then
                                              InvoicePrintMenu.ShowPopup(BtnPrint.PointToScreen(New Point(0, BtnPrint.Height)))
                                          End If
                                      End Sub))
    End Sub
    Private Sub InvoicePrintCommandClick(sender As Object, e As ItemClickEventArgs) Handles PrintSummaryCommand.ItemClick, PreviewInvoiceCommand.ItemClick, PreviewSummaryCommand.ItemClick
        If MedicalOrderMode OrElse MedicalFinancialVisibility.IsDoctorUser Then Return
        ' Invoice preview sends made-up right-button arguments. The two summary commands raise
        ' PrintInvoiceAsSummary only while BtnPrint_MouseDown runs, and Finally lowers it even on
        ' an exception.
        If e.Item Is PreviewInvoiceCommand Then BtnPrint_MouseDown(sender, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)) : Return
        PrintInvoiceAsSummary = True
        Try
            If e.Item Is PrintSummaryCommand Then
                BtnPrint_MouseDown(sender, Nothing)
            Else
                BtnPrint_MouseDown(sender, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))
            End If
        Finally
            PrintInvoiceAsSummary = False
        End Try
    End Sub
    Private Function CreateInvoiceSummaryReport() As RptHospitalInvoiceSummary
        Dim dt As New DataTable
        ' A new connection is built from the shared connection string, so this query does not
        ' touch the state of OBJ.SQLconn. Remaining is Alsafy minus TotalAlmadfo, with nulls read
        ' as 0: a net of 1000 with 400 paid gives 600.
        Using con As New SqlConnection(OBJ.SQLconn.ConnectionString)
            Using cmd As New SqlCommand("SELECT f.FatoraID AS InvoiceNo,f.SaveDate AS InvoiceDate,f.SickNo AS FileNo,s.SickName AS Patient,d.DocName AS Doctor,c.EiadaName AS Clinic,f.Total AS Gross,f.Alkhasm AS Discount,f.Alsafy AS Net,f.TotalAlmadfo AS Paid,ISNULL(f.Alsafy,0)-ISNULL(f.TotalAlmadfo,0) AS Remaining,CASE f.PayMethod WHEN 0 THEN N'نقدي' WHEN 1 THEN N'آجل' WHEN 2 THEN N'بطاقة' ELSE N'' END AS PaymentName,(SELECT TOP(1) Titel FROM TblInfo) AS Facility FROM TblKhedma f LEFT JOIN TblSick s ON s.SickNo=f.SickNo LEFT JOIN TblDoctor d ON d.DocNo=f.DocNo LEFT JOIN TblEiada c ON c.EiadaNo=f.EiadaNo WHERE f.FatoraID=@id", con)
                cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = CLng(OBJ.ToDec(FatoraID.Text))
                Using ada As New SqlDataAdapter(cmd)
                    ada.Fill(dt)
                End Using
            End Using
        End Using
        ' Anything other than exactly one row throws. CurrencyName is added after the fill because
        ' it comes from SysCurrName, not from the database.
        If dt.Rows.Count <> 1 Then Throw New InvalidOperationException("لم يتم العثور على الفاتورة المحفوظة.")
        dt.Columns.Add("CurrencyName", GetType(String))
        dt.Rows(0)("CurrencyName") = SysCurrName
        Dim rpt As New RptHospitalInvoiceSummary With {.DataSource = dt, .DisplayName = "فاتورة خدمات مختصرة"}
        VelratoDocumentStateMark.ApplyToReport(rpt, Me)
        Return rpt
    End Function
End Class
