' Prints barcode labels, either for one code typed into the form or for every row of TempFatoraDT.
' In single mode the code is first inserted into or updated in TblBarcodeCreator and then one of
' two label reports is filled from the form's text fields. A left click, or a call with no mouse
' arguments, prints a user-chosen number of copies, and a right click previews the label in
' FrmReport. In multi mode each table row builds its own label, and the copy count comes from that
' row. Double-clicking GridView1 loads a saved record back into the fields.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns

Partial Public Class FrmBarcodeCreator
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' e may be Nothing when the handler is called from code. That case is treated as a left click,
    ''' and in multi mode it also skips the confirmation prompt.
    ''' </summary>
    Private Sub BtnPrint_MouseDown(sender As Object, e As Windows.Forms.MouseEventArgs) Handles BtnPrint.MouseDown
        Try
            '****************************************************************************************************************
            If ISMultiCode = False Then
                ' A blank barcode neither saves nor prints anything.
                If Barcode.Text.Trim = "" Then : Exit Sub : End If
                ' Doubling apostrophes keeps the typed code inside the SQL literal, and the N
                ' prefix keeps Unicode text. The existence check decides between an insert and an
                ' update keyed on Barcode.
                If OBJ.CheckRecordExsist("SELECT IDNumber FROM TblBarcodeCreator WHERE Barcode=N'" & Barcode.Text.Trim.Replace("'", "''") & "'") = False Then
                    ' A failed save only shows the error; execution falls through and the label is
                    ' still printed.
                    ERR = OBJ.AddNewRowByTableName("TblBarcodeCreator", Me, False, Nothing)
                    If ERR <> "" Then FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmBarcodeCreator.BtnPrint_MouseDown", Me, MessageBoxIcon.Exclamation)
                Else
                    ERR = OBJ.UpdateRowByTableName("TblBarcodeCreator", "Barcode", Barcode.Text.Trim, Me, True, False, Nothing)
                    If ERR <> "" Then FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmBarcodeCreator.BtnPrint_MouseDown", Me, MessageBoxIcon.Exclamation)
                End If
                '****************************************************************************************************************
                If Me.CodeLabelSize.SelectedIndex = 0 Then
                    Dim REP As New RptBarcodeLabel
                    REP.Parameters.Item("Titel").Value = Me.Titel.Text.Trim
                    REP.Parameters.Item("barcode").Value = Me.Barcode.Text.Trim
                    REP.Parameters.Item("Text1").Value = Me.Text1.Text.Trim
                    REP.Parameters.Item("Text2").Value = Me.Text2.Text.Trim
                    ' OrElse short-circuits, so e.Button is never read when e is Nothing.
                    If IsNothing(e) OrElse e.Button = System.Windows.Forms.MouseButtons.Left Then
                        ' Without a printer the method exits, but the record has already been
                        ' saved above.
                        If Me.CodePrinter.Text.Trim = "" Then : Exit Sub : End If
                        REP.PrinterName = Me.CodePrinter.Text
                        ' The prompt defaults to 1. If the entered value converts to 0 or a
                        ' negative number, the loop below runs zero times and nothing prints.
                        Dim CountPrint As Integer = OBJ.ToDec(XtraInputBox.Show(Of Integer)("الـرجـاء إدخـال عدد النسخ للطـباعة", "عدد النسخ", 1), Nothing)
                        ' Turning off the status and margin dialogs lets several copies go out
                        ' without a prompt for each one.
                        REP.PrintingSystem.ShowPrintStatusDialog = False
                        REP.PrintingSystem.ShowMarginsWarning = False
                        For I As Integer = 1 To CountPrint
                            REP.Print(Me.CodePrinter.Text)
                        Next
                    ElseIf e.Button = System.Windows.Forms.MouseButtons.Right Then 'عرض التقرير
                        ' A right click only builds the document and shows it in a modal viewer;
                        ' nothing is printed. Other mouse buttons do nothing.
                        REP.CreateDocument()
                        FrmReport.docViewer.DocumentSource = REP
                        FrmReport.docViewer.Refresh()
                        FrmReport.ShowDialog()
                    End If
                ElseIf Me.CodeLabelSize.SelectedIndex = 1 Then
                    ' IsHozmaCode hands the second label size over to the summary-print handler
                    ' instead of printing a single label here.
                    If IsHozmaCode = False Then

                        Dim REP As New RptBarcodeLabel2
                        REP.Parameters.Item("Titel").Value = Me.Titel.Text.Trim
                        REP.Parameters.Item("barcode").Value = Me.Barcode.Text.Trim
                        REP.Parameters.Item("Text1").Value = Me.Text1.Text.Trim
                        REP.Parameters.Item("Text2").Value = Me.Text2.Text.Trim
                        If IsNothing(e) OrElse e.Button = System.Windows.Forms.MouseButtons.Left Then
                            If Me.CodePrinter.Text.Trim = "" Then : Exit Sub : End If
                            REP.PrinterName = Me.CodePrinter.Text
                            Dim CountPrint As Integer = OBJ.ToDec(XtraInputBox.Show(Of Integer)("الـرجـاء إدخـال عدد النسخ للطـباعة", "عدد النسخ", 1), Nothing)
                            REP.PrintingSystem.ShowPrintStatusDialog = False
                            REP.PrintingSystem.ShowMarginsWarning = False
                            For I As Integer = 1 To CountPrint
                                REP.Print(Me.CodePrinter.Text)
                            Next
                        ElseIf e.Button = System.Windows.Forms.MouseButtons.Right Then 'عرض التقرير
                            REP.CreateDocument()
                            FrmReport.docViewer.DocumentSource = REP
                            FrmReport.docViewer.Refresh()
                            FrmReport.ShowDialog()
                        End If

                    ElseIf IsHozmaCode = True Then
                        ' If(e, ...) replaces a missing e with a synthetic left-click, so the
                        ' called handler always gets non-null arguments.
                        BtnPrintHozmaSummary_MouseDown(Me.BtnPrintHozmaSummary, If(e, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)))
                    End If
                End If
            ElseIf ISMultiCode = True Then
                ' The same prompt text is used by both label sizes below.
                Dim Msg As String = "سيتم طباعة الباركود للأصناف المحددة بالكامل, هل تريد الإستمرار ؟"
                '**********************************************************
                If Me.CodeLabelSize.SelectedIndex = 0 Then
                    ' For the first size the printer is checked before asking for confirmation.
                    ' The second size only checks it inside its loop.
                    If Me.CodePrinter.Text.Trim = "" Then : Exit Sub : End If
                    If Not IsNothing(e) Then
                        If XtraMessageBox.Show(Msg, "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then : Exit Sub : End If
                    End If
                    For I As Integer = 0 To TempFatoraDT.Rows.Count - 1
                        Dim REP As New RptBarcodeLabel
                        ' The expiry date is read from the grid's display text rather than from
                        ' the table.
                        Dim slahiaDate As String = GridView2.GetRowCellDisplayText(GridView2.GetRowHandle(I), colSlahiaDate).ToString.Trim
                        Dim MyText2 As String = ""
                        ' The price line ends with a newline so the expiry date falls on a second
                        ' line. The Trim when Text2 is set removes the trailing newline when no
                        ' date follows.
                        If ChHideSar.Checked = False Then
                            MyText2 = "سعر البيع: " & OBJ.ToDec(TempFatoraDT.Rows(I)("ItemSar"), Nothing) & vbNewLine
                        End If
                        ' The expiry date is added only when its column is visible and the cell is
                        ' not blank.
                        If GridView2.Columns.ColumnByName(colSlahiaDate.Name).Visible = True AndAlso slahiaDate <> "" Then
                            MyText2 &= "تاريخ الصلاحية: " & slahiaDate
                        End If
                        ' In sheet mode the price and expiry text is replaced completely by length
                        ' × width = area, with the product taken from the converted values. For
                        ' example, 2.5 and 1.2 give an area of 3.
                        If Me.Sheet_ShowCysarex = 1 Then
                            Dim Val1 As Object = OBJ.ToDec(TempFatoraDT.Rows(I)("Altol"), "0.00"), Val2 As Object = OBJ.ToDec(TempFatoraDT.Rows(I)("Alard"), "0.00"), Val3 As Object = OBJ.ToDec(OBJ.ToDec(TempFatoraDT.Rows(I)("Altol"), Nothing) * OBJ.ToDec(TempFatoraDT.Rows(I)("Alard"), Nothing), "0.00")
                            MyText2 = Val1 & " × " & Val2 & " = " & Val3
                        End If
                        REP.Parameters.Item("Titel").Value = Me.Titel.Text.Trim
                        ' The title is shared by every label, while the barcode and item name come
                        ' from each row.
                        REP.Parameters.Item("barcode").Value = TempFatoraDT.Rows(I)("DefultItemBarcode").ToString.Trim
                        REP.Parameters.Item("Text1").Value = TempFatoraDT.Rows(I)("ItemName").ToString.Trim
                        REP.Parameters.Item("Text2").Value = MyText2.Trim
                        ' A blank printer ends the whole run, so labels already printed for
                        ' earlier rows stay printed.
                        If Me.CodePrinter.Text.Trim = "" Then : Exit Sub : End If
                        REP.PrinterName = Me.CodePrinter.Text
                        ' In sheet mode the copy count comes from the grid's colAladad cell,
                        ' otherwise from the column named by KmiaFeild. A blank or zero count
                        ' skips that row.
                        Dim CountPrint As Integer = 0
                        If Me.Sheet_ShowCysarex = 1 Then
                            CountPrint = OBJ.ToDec(GridView2.GetRowCellDisplayText(GridView2.GetRowHandle(I), colAladad), Nothing)
                        Else
                            CountPrint = OBJ.ToDec(TempFatoraDT.Rows(I)(KmiaFeild), Nothing)
                        End If
                        REP.PrintingSystem.ShowPrintStatusDialog = False
                        REP.PrintingSystem.ShowMarginsWarning = False
                        For J As Integer = 1 To CountPrint
                            REP.Print(Me.CodePrinter.Text)
                        Next
                    Next
                ElseIf Me.CodeLabelSize.SelectedIndex = 1 Then
                    If Not IsNothing(e) Then
                        If XtraMessageBox.Show(Msg, "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then : Exit Sub : End If
                    End If
                    '****************************************************************************************************************
                    For I As Integer = 0 To TempFatoraDT.Rows.Count - 1
                        ' This loop matches the first-size loop but uses RptBarcodeLabel2, and it
                        ' has no printer check before the confirmation prompt.
                        Dim REP As New RptBarcodeLabel2
                        Dim slahiaDate As String = GridView2.GetRowCellDisplayText(GridView2.GetRowHandle(I), colSlahiaDate).ToString.Trim
                        Dim MyText2 As String = ""
                        If ChHideSar.Checked = False Then
                            MyText2 = "سعر البيع: " & OBJ.ToDec(TempFatoraDT.Rows(I)("ItemSar"), Nothing) & vbNewLine
                        End If
                        If GridView2.Columns.ColumnByName(colSlahiaDate.Name).Visible = True AndAlso slahiaDate <> "" Then
                            MyText2 &= "تاريخ الصلاحية: " & slahiaDate
                        End If
                        If Me.Sheet_ShowCysarex = 1 Then
                            Dim Val1 As Object = OBJ.ToDec(TempFatoraDT.Rows(I)("Altol"), "0.00"), Val2 As Object = OBJ.ToDec(TempFatoraDT.Rows(I)("Alard"), "0.00"), Val3 As Object = OBJ.ToDec(OBJ.ToDec(TempFatoraDT.Rows(I)("Altol"), Nothing) * OBJ.ToDec(TempFatoraDT.Rows(I)("Alard"), Nothing), "0.00")
                            MyText2 = Val1 & " × " & Val2 & " = " & Val3
                        End If
                        REP.Parameters.Item("Titel").Value = Me.Titel.Text.Trim
                        REP.Parameters.Item("barcode").Value = TempFatoraDT.Rows(I)("DefultItemBarcode").ToString.Trim
                        REP.Parameters.Item("Text1").Value = TempFatoraDT.Rows(I)("ItemName").ToString.Trim
                        REP.Parameters.Item("Text2").Value = MyText2.Trim
                        If Me.CodePrinter.Text.Trim = "" Then : Exit Sub : End If
                        REP.PrinterName = Me.CodePrinter.Text
                        Dim CountPrint As Integer = 0
                        If Me.Sheet_ShowCysarex = 1 Then
                            CountPrint = OBJ.ToDec(GridView2.GetRowCellDisplayText(GridView2.GetRowHandle(I), colAladad), Nothing)
                        Else
                            CountPrint = OBJ.ToDec(TempFatoraDT.Rows(I)(KmiaFeild), Nothing)
                        End If
                        REP.PrintingSystem.ShowPrintStatusDialog = False
                        REP.PrintingSystem.ShowMarginsWarning = False
                        For J As Integer = 1 To CountPrint
                            REP.Print(Me.CodePrinter.Text)
                        Next
                    Next
                    '****************************************************************************************************************
                End If
            End If
        Catch ex As Exception
            ' Any exception stops the remaining rows and copies; labels already sent to the
            ' printer are not undone.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmBarcodeCreator.BtnPrint_MouseDown", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub
    ''' <summary>
    ''' Copies the focused saved record into the edit fields. Because Barcode is filled too, the
    ''' next print finds the existing row and updates it instead of inserting a new one.
    ''' </summary>
    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs)
        ' IDNumber is passed through ToDec, so the ID is shown in its converted numeric form
        ' rather than as raw grid text.
        IDNumber.Text = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(GridIDNumber), Nothing)
        Barcode.Text = GridView1.GetFocusedRowCellDisplayText(GridBarcode)
        Titel.Text = GridView1.GetFocusedRowCellDisplayText(GridTitel)
        Text1.Text = GridView1.GetFocusedRowCellDisplayText(GridText1)
        Text2.Text = GridView1.GetFocusedRowCellDisplayText(GridText2)
    End Sub
End Class
