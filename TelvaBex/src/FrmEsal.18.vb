' Keeps a receipt and its linked invoices in step. It recomputes total, commission and net when
' the quantity or list price changes. It unlocks the report designer with the current user's
' password, and picks a book (sheet) and an invoice to link to the receipt. It adds or removes
' rows in TblEsalAndFatora. BtnSearchFatora_Click feeds SaveEsalAndFatora, and the grid's Delete
' key drives DeleteEsalAndFatora. Both refuse seeded or answered receipts in a branch database,
' log through SetUserHistory, pass the result of RefreshForReceiptCommitted to ShowSettlementNote,
' and reload the grid with FillGrid.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraReports.UI

Partial Public Class FrmEsal
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' One handler serves both editors, so a change to either one recomputes all three result
    ''' fields.
    ''' </summary>
    Private Sub WelvezoNaqlListPrice_EditValueChanged(sender As Object, e As EventArgs) Handles WelvezoHomola.EditValueChanged, WelvezoNaqlListPrice.EditValueChanged

        ' Only hajez type 1 recalculates; for any other type the total, commission and net fields
        ' keep whatever they already hold.
        If SelectedWelvezoHajezType = 1 Then

            ' For example, a quantity of 4 and a list price of 2.5 give a total of "10.000",
            ' formatted to three decimals.
            WelvezoTotal.Text = OBJ.ToDec(OBJ.ToDec(WelvezoHomola.Text, Nothing) * OBJ.ToDec(WelvezoNaqlListPrice.Text, Nothing), "n3")

            ' The commission is the total times FrmEsalHajez.NaqabaNaqelNisba; with a rate of 0.1,
            ' a total of 10 gives "1.000".
            WelvezoNisba.Text = OBJ.ToDec(WelvezoTotal.Text * FrmEsalHajez.NaqabaNaqelNisba, "n3")

            ' Net is total minus commission, so the example above gives 10 − 1 = "9.000".
            WelvezoSafy.Text = OBJ.ToDec(OBJ.ToDec(WelvezoTotal.Text, Nothing) - OBJ.ToDec(WelvezoNisba.Text, Nothing), "n3")


        End If

    End Sub

    ''' <summary>
    ''' CInt narrows the Long and throws OverflowException for values outside the Integer range.
    ''' </summary>
    Private Sub OpenReportDesigner_Grid(ByVal sheetDocumentType As Long)
        Dim reportDocumentType As Integer = CInt(sheetDocumentType)
        Dim rptName As String = "RptEsal"
        Dim rpt As XtraReport = New RptEsal()

        ' The stored layout for this report name and document type is loaded and applied to a
        ' fresh RptEsal before the designer sees it, so the designer edits the saved layout.
        Dim layoutBytes As Byte() = FrmReportsDesigner.LoadLayoutXmlBytesReadOnly(rptName, reportDocumentType)

        FrmReportsDesigner.ApplyLayoutFromXmlBytes(rpt, layoutBytes)

        ' The designer opens modeless, owned by this form, with the user name always set to
        ' "Admin".
        Dim f As New FrmReportsDesigner() With {
            .Rpt = rpt,
            .RptName = rptName,
            .DocumentType = reportDocumentType,
            .UserName = "Admin"
        }
        f.Show(Me)
    End Sub

    Private Sub BtnReportDesigner_Click(sender As Object, e As EventArgs) Handles BtnReportDesigner.Click
        ' The expected password is read from TblUser for the logged-in user number.
        Dim UserPassword As String = OBJ.GetValue("SELECT UserPassword FROM TblUser WHERE UserNo=" & User, "UserPassword")

        Dim DevPass As String = "<DEVELOPER_PASSWORD>"

        Dim args As New XtraInputBoxArgs()

        Dim txtEdit As New TextEdit()
        ' The typed password is masked in the input box.
        txtEdit.Properties.UseSystemPasswordChar = True

        args.Editor = txtEdit

        args.Caption = "إدخال كلمة مرور"
        args.Prompt = "الرجاء إدخال كلمة مرور الحساب للمتابعة..."
        args.DefaultResponse = ""

        Dim result As String = CStr(XtraInputBox.Show(args))

        ' An empty or whitespace-only entry returns quietly, with no error message.
        If IsNothing(result) OrElse result.Trim() = "" Then
            Return
        End If

        ' The trimmed entry must match the stored value exactly, including letter case; a mismatch
        ' shows a warning and stops.
        If result.Trim() <> UserPassword Then
            XtraMessageBox.Show(text:="عذراً... كلمة المرور غير صحيحة", caption:="خطأ", buttons:=System.Windows.Forms.MessageBoxButtons.OK, icon:=System.Windows.Forms.MessageBoxIcon.Warning)
            Exit Sub
        End If

        OpenReportDesigner_Grid(DocumentType_Sheet)
        Exit Sub
    End Sub

    Private Sub BtnSearchFatora_Click(sender As Object, e As EventArgs) Handles BtnSearchFatora.Click
        ' Linking only runs for a receipt that already has a nonzero ID.
        If OBJ.ToDec(EsalID.Text, Nothing) <> 0 Then


            Dim TempSheetID As Integer = 0
            Dim TempSheetName As String = ""
            Dim TempSheetNoName As String = ""
            Dim TempSheetDocumentType As Integer = 0
            Dim dt As New DataTable
            ' Form 8 searches books of document type 1 and form 9 searches type 2; any other form
            ' keeps 0.
            If FormType_Number = 8 Then
                TempSheetDocumentType = "1"
            ElseIf FormType_Number = 9 Then
                TempSheetDocumentType = "2"
            End If

            ' A form type of 0 skips the book search and shows the "no book chosen" message.
            If FormType_Number <> 0 Then
                ' The branch-scope filter applies first; a nonzero user is further limited to
                ' books assigned to that user's group.
                Dim BookSearchCondition As String = VelratoBranchScope.BookCondition("BranchID")
                If OBJ.ToDec(User, Nothing) <> 0 Then
                    BookSearchCondition &= " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & User & "))"
                End If

                ' ORDER BY is appended last, after every WHERE part, so the same condition string
                ' still works when it is reused in the FrmSearch query below.
                If VelratoBranchScope.BookOrderKey("BranchID") <> "0" Then
                    BookSearchCondition &= " ORDER BY " & VelratoBranchScope.BookOrderKey("BranchID") & ", SheetID"
                End If

                dt = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND DocumentType=" & TempSheetDocumentType & BookSearchCondition)
                If IsNothing(dt) OrElse dt.Rows.Count = 0 Then
                    XtraMessageBox.Show(text:="لا يـوجد دفـاتر لإختيـارها, يجـب إنشاء دفاتـر أولا", caption:="رسـالة", buttons:=System.Windows.Forms.MessageBoxButtons.OK, icon:=System.Windows.Forms.MessageBoxIcon.Exclamation)
                    Exit Sub
                End If

                Dim BookCount As Integer = dt.Rows.Count

                ' With several books the user picks one; with exactly one it is taken without
                ' asking.
                If BookCount > 1 Then
                    Dim search As New FrmSearch With {
                .Query = "SELECT SheetID AS i, SheetID AS no, " &
                         "SheetName AS name, TblNoName AS Col5 " &
                         "FROM TblSheet WHERE Del<>1 AND DocumentType=" & TempSheetDocumentType & BookSearchCondition
            }

                    search.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"

                    search.Height = 400
                    search.Text = "الـرجـاء إخـتـيـار دفـتـر"

                    Try
                        search.ShowDialog()
                        ' Closing the search without a pick returns here, and Finally still
                        ' disposes the dialog.
                        If search.ReturnedNo = 0 Then Return

                        TempSheetID = OBJ.ToDec(search.ReturnedNo, Nothing)
                        TempSheetName = search.ReturnedName
                        TempSheetNoName = search.ReturnedCol5
                    Finally
                        search.Dispose()
                    End Try

                    ' The chosen sheet is queried again so dt holds that single book for the final
                    ' check below.
                    dt = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND SheetID=" & TempSheetID)
                    If IsNothing(dt) OrElse dt.Rows.Count = 0 Then
                        XtraMessageBox.Show(text:="يجـب إختـيار دفـتـر أولا", caption:="رسـالة", buttons:=System.Windows.Forms.MessageBoxButtons.OK, icon:=System.Windows.Forms.MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If

                ElseIf BookCount = 1 Then
                    ' With one book, its ID, name and TblNoName come straight from the only row.
                    TempSheetID = OBJ.ToDec(dt.Rows(0)("SheetID"), Nothing)
                    TempSheetName = dt.Rows(0)("SheetName")
                    TempSheetNoName = dt.Rows(0)("TblNoName")
                End If
            Else
                XtraMessageBox.Show(text:="لم يتم إختيار دفتر", caption:="رسـالة", buttons:=System.Windows.Forms.MessageBoxButtons.OK, icon:=System.Windows.Forms.MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' A last guard: dt must have rows, the form type and DocumentType_Sheet must be
            ' nonzero, and the book must have a TblNoName.
            If IsNothing(dt) OrElse dt.Rows.Count = 0 Or FormType_Number = 0 Or DocumentType_Sheet = 0 Or TempSheetNoName = "" Then
                XtraMessageBox.Show(text:="لم يتم إختيار دفتر", caption:="رسـالة", buttons:=System.Windows.Forms.MessageBoxButtons.OK, icon:=System.Windows.Forms.MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' The chosen SheetID goes into the search form's DocumentType_Sheet, so the invoice
            ' search is limited to that book.
            FrmSearchFatoraPayShra.DocumentType_Sheet = TempSheetID
            FrmSearchFatoraPayShra.SearchFatoraPayShra = True
            FrmSearchFatoraPayShra.ShowDialog()

            Dim TempTempFatoraID As Long
            ' FatoraID is read after the modal dialog closes; 0 means no invoice was chosen and
            ' nothing is saved.
            TempTempFatoraID = FrmSearchFatoraPayShra.FatoraID

            If TempTempFatoraID <> 0 Then
                If TempSheetID <> 0 And TempSheetID <> 0 Then
                    ' The book's SheetID is passed as the invoice document type, and the
                    ' settlement status is refreshed.
                    SaveEsalAndFatora(TempTempFatoraID, TempSheetID, True)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' An empty note leaves the save hint unchanged.
    ''' </summary>
    Private Sub ShowSettlementNote(ByVal changes As System.Collections.Generic.List(Of VelratoInvoiceSettlementStatus.SettlementChange))
        Dim note As String = VelratoInvoiceSettlementStatus.StatusNote(changes)
        If note <> "" Then
            SaveStatus.ShowHint(note)
        End If
    End Sub

    Sub SaveEsalAndFatora(ByVal TempFatoraID As Long, ByVal TempFatoraDocumentType As Long, Optional ByVal refreshSettlement As Boolean = True)
        ' Both branch refusals run before the try block, so a refused receipt writes nothing and
        ' logs nothing.
        If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseSeededDocument(Me, SilaBranchHeader.Receipt, OBJ.ToDec(EsalID.Text, Nothing), DocumentType_Sheet) Then Exit Sub
        If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseAnsweredDocument(Me, SilaBranchHeader.Receipt, OBJ.ToDec(EsalID.Text, Nothing), DocumentType_Sheet) Then Exit Sub
        Try

            ' The same four values (receipt ID and type, invoice ID and type) form both the match
            ' condition and the row's fields.
            Dim Condition As String = "(EsalID=" & OBJ.ToDec(EsalID.Text, Nothing) & " AND EsalDocumentType=" & OBJ.ToDec(DocumentType.Text, Nothing) & " AND FatoraID=" & OBJ.ToDec(TempFatoraID, Nothing) & " AND FatoraDocumentType=" & OBJ.ToDec(TempFatoraDocumentType, Nothing) & ")"
            Dim FieldValueCollection As Generic.IEnumerable(Of Generic.KeyValuePair(Of String, Object)) = New Generic.Dictionary(Of String, Object) From {
                {"EsalID", OBJ.ToDec(EsalID.Text, Nothing)},
                {"EsalDocumentType", OBJ.ToDec(DocumentType.Text, Nothing)},
                {"FatoraID", OBJ.ToDec(TempFatoraID, Nothing)},
                {"FatoraDocumentType", TempFatoraDocumentType}
            }

            ERR = OBJ.ReplaceFieldRow("TblEsalAndFatora", Condition, FieldValueCollection)

            ' A non-blank ERR means the write failed; the grid is not refreshed, and no history or
            ' settlement step runs.
            If ERR.Trim <> "" Then
                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmEsal.SaveEsalAndFatora", Me, ERR, "")
                Return
            End If
            FillGrid()

            Dim UserNotesAdd As String

            UserNotesAdd = "إضافة الفاتورة [ " & TempFatoraDocumentType & " - " & TempFatoraID & " ]  على [ " &
            LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(EsalID.Text, Nothing) & " ]  عند الساعة:  " & Now & "  "

            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(EsalID.Text, Nothing), "إضافة فاتورة على إيصال", UserNotesAdd)

            ' Callers can pass False to skip the settlement refresh; the button path always passes
            ' True.
            If refreshSettlement Then
                ' An add passes False with no removed pairs, while a delete passes True with the
                ' removed (document type, invoice ID) pair.
                ShowSettlementNote(VelratoInvoiceSettlementStatus.RefreshForReceiptCommitted(OBJ.ToDec(EsalID.Text, Nothing), DocumentType_Sheet, False, Nothing))
            End If


        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", ex, "FrmEsal.SaveEsalAndFatora", Me, "", "")
        End Try
    End Sub

    Private Sub DeleteEsalAndFatora()
        Try

            ' All three keys come from the focused row's display text; if any is 0 the method
            ' exits quietly, before the branch checks and the confirmation.
            Dim IDNumber = OBJ.ToDec(GridView2.GetFocusedRowCellDisplayText(colIDNumber), Nothing)

            Dim TempFatoraID = OBJ.ToDec(GridView2.GetFocusedRowCellDisplayText(colFatoraID), Nothing)
            Dim TempFatoraDocumentType = OBJ.ToDec(GridView2.GetFocusedRowCellDisplayText(colDocumentType), Nothing)

            If OBJ.ToDec(IDNumber, Nothing) = 0 Or OBJ.ToDec(TempFatoraID, Nothing) = 0 Or OBJ.ToDec(TempFatoraDocumentType, Nothing) = 0 Then Exit Sub
            If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseSeededDocument(Me, SilaBranchHeader.Receipt, OBJ.ToDec(EsalID.Text, Nothing), DocumentType_Sheet) Then Exit Sub
            If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseAnsweredDocument(Me, SilaBranchHeader.Receipt, OBJ.ToDec(EsalID.Text, Nothing), DocumentType_Sheet) Then Exit Sub

            ' The default button is No (Button2), so pressing Enter cancels the delete.
            If XtraMessageBox.Show("هل تريد تأكـيـد حذف الفاتورة [ " & GridView2.GetFocusedRowCellDisplayText(colFatoraID) & " - " & GridView2.GetFocusedRowCellDisplayText(colTreeName) & " ] من قيد الإيصال ؟", "تأكيد الـحـذف", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                Exit Sub
            End If

            ' Only the link row is deleted, by its IDNumber; the invoice itself is not touched.
            ERR = OBJ.SqlCommand("DELETE FROM TblEsalAndFatora WHERE IDNumber=" & IDNumber & "", False)

            If ERR.Trim <> "" Then
                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال الحذف. أعد فتح المستند للتحقق من حالته وصلاحيتك قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmEsal.DeleteEsalAndFatora", Me, ERR, "")
                Return
            End If

            Dim UserNotesAdd As String

            UserNotesAdd = "حذف الفاتورة [ " & TempFatoraDocumentType & " - " & TempFatoraID & " ]  من [ " &
            LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(EsalID.Text, Nothing) & " ]  عند الساعة:  " & Now & "  "

            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(EsalID.Text, Nothing), "حذف فاتورة من إيصال", UserNotesAdd)

            If ERR.Trim = "" Then
                ' The deleted pair is passed as a key/value of invoice document type and invoice
                ' ID.
                ShowSettlementNote(VelratoInvoiceSettlementStatus.RefreshForReceiptCommitted(OBJ.ToDec(EsalID.Text, Nothing), DocumentType_Sheet, True, New System.Collections.Generic.KeyValuePair(Of Long, Long)() {New System.Collections.Generic.KeyValuePair(Of Long, Long)(TempFatoraDocumentType, TempFatoraID)}))
            End If
            ' Unlike the save path, the grid is reloaded only after history and settlement have
            ' been handled.
            FillGrid()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر إكمال الحذف. أعد فتح المستند للتحقق من حالته وصلاحيتك قبل تكرار العملية.", ex, "FrmEsal.DeleteEsalAndFatora", Me, "", "")
        End Try
    End Sub

    Private Sub GridControl2_KeyDown(sender As Object, e As KeyEventArgs) Handles GridControl2.KeyDown
        ' The Delete key on the grid removes the focused link after the user confirms.
        If e.KeyCode = Keys.Delete Then
            DeleteEsalAndFatora()
        End If
    End Sub


End Class
