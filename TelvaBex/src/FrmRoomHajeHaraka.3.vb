' Opens the invoice behind a room-booking grid cell when the user double-clicks a day column. The
' handler works out the calendar date from the column name and the month in FromDate, and finds a
' live invoice for that room whose check-in to check-out range covers the date. It then resolves
' the invoice's sheet to a document type and checks the current user's per-type flag and group
' sheet access. Only sale and price-quote types open FrmFatora as an owned window, and any
' exception goes to the shared error dialog.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports System.Data.SqlClient

Partial Public Class FrmRoomHajeHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Try
            ' تحويل الحدث إلى DXMouseEventArgs للحصول على الموقع الصحيح
            Dim mouseEventArgs As DXMouseEventArgs = TryCast(e, DXMouseEventArgs)

            ' حساب معلومات النقر
            Dim hitInfo As GridHitInfo = TryCast(sender, DevExpress.XtraGrid.Views.Grid.GridView).CalcHitInfo(mouseEventArgs.Location)

            ' Double-clicks on headers, group rows or empty space end here, because only data rows
            ' can map to a room.
            If Not hitInfo.InRow Then Exit Sub

            If hitInfo.InRowCell Then
                Dim fieldName As String = hitInfo.Column.FieldName
                ' The room key is read from colItemID of the clicked row, not from the clicked
                ' cell, so any day cell in a row queries the same room.
                Dim cellValue As Object = OBJ.ToDec(GridView1.GetRowCellValue(hitInfo.RowHandle, colItemID), Nothing)

                ' تحقق من أن العمود هو عمود تاريخ (مثل "colDay1", "colDay2")
                Dim dayNum As Integer
                ' Only columns named colDay followed by digits count as days, so colDay15 gives
                ' 15. Every other column is ignored.
                If fieldName.StartsWith("colDay") AndAlso Integer.TryParse(fieldName.Substring("colDay".Length), dayNum) Then
                    ' 1. استخرج السنة والشهر من FromDate
                    Dim selectedMonthYear As DateTime = CDate(FromDate.EditValue)

                    ' 2. بداية الشهر
                    Dim monthStartDate As New DateTime(selectedMonthYear.Year, selectedMonthYear.Month, 1)

                    ' 3. اليوم المطلوب داخل الشهر
                    Dim targetDate As New DateTime(monthStartDate.Year, monthStartDate.Month, dayNum)

                    ' 4. تنسيق التاريخ إلى yyyy-MM-dd
                    Dim formattedDate As Date = CDate(targetDate.ToString("yyyy-MM-dd"))

                    ' Zero in either variable means no matching invoice was found, and the check
                    ' below relies on that.
                    Dim FatoraID As Int64 = 0
                    Dim DocumentTypeID As Int64 = 0

                    Dim sss As String
                    ' BETWEEN includes both ends, so the check-out day still counts as covered.
                    ' Deleted rows and rows with DocumentWait set are skipped. If several invoices
                    ' cover the date, TOP(1) without ORDER BY returns any one of them.
                    sss = "SELECT TOP(1) FatoraID, DocumentType " &
                          "FROM TblFatora " &
                          "WHERE Del <> 1 AND DocumentWait <> 1 AND RoomID=@RoomID " &
                          "AND @TargetDate BETWEEN CheckInDate AND CheckOutDate"

                    Using sql As New SqlConnection(VelratoDocumentClassificationRuntime.DisplaySource(OBJ.SQLconn.ConnectionString))
                        Using cmd As New SqlCommand(sss, sql)
                            cmd.Parameters.AddWithValue("@RoomID", cellValue)
                            ' 5. إضافة التاريخ بالمعامل الصحيح
                            cmd.Parameters.AddWithValue("@TargetDate", formattedDate)

                            sql.Open()
                            Dim dr As SqlDataReader = cmd.ExecuteReader()
                            ' TOP(1) limits this loop to at most one pass, and when no row comes
                            ' back both IDs stay zero.
                            While dr.Read
                                FatoraID = OBJ.ToDec(dr("FatoraID"), Nothing)
                                DocumentTypeID = OBJ.ToDec(dr("DocumentType"), Nothing)
                            End While
                            sql.Close()
                        End Using
                    End Using

                    ' Nothing happens unless both an invoice and its sheet were found.
                    If FatoraID <> 0 And DocumentTypeID <> 0 Then
                        ' The invoice's DocumentType column holds a TblSheet SheetID, and the real
                        ' document type is read from that sheet.
                        Dim DocumentType = OBJ.ToDec(OBJ.GetValue("SELECT DocumentType FROM TblSheet WHERE SheetID=" & DocumentTypeID, "DocumentType"), Nothing)
                        ' A sheet with no type, or no matching sheet, ends the handler without any
                        ' message.
                        If DocumentType = 0 Then Exit Sub
                        ' BarCode starts at 1, so when UserDr is Nothing or the type is outside 1
                        ' to 20, it stays 1.
                        Dim BarCode As Integer = 1
                        If Not IsNothing(UserDr) Then
                            ' Each document type reads its own column from the user's row, and
                            ' that value decides whether the user may open this kind of document.
                            If DocumentType = 1 Then
                                BarCode = UserDr("BarFatoraPay")
                                'فاتوره بيع
                            ElseIf DocumentType = 2 Then
                                BarCode = UserDr("BarFatoraShra")
                                'فاتوره شراء
                            ElseIf DocumentType = 3 Then
                                BarCode = UserDr("BarFatoraReturnPay")
                                'فاتوره مرتجع بيع
                            ElseIf DocumentType = 4 Then
                                BarCode = UserDr("BarFatoraReturnShra")
                                'فاتوره مرتجع شراء
                            ElseIf DocumentType = 5 Then
                                BarCode = UserDr("BarFatoraTempPay")
                                'عرض سعر عملاء
                            ElseIf DocumentType = 6 Then
                                BarCode = UserDr("BarFatoraFirst")
                                'فاتوره بضاعة اول المدة
                            ElseIf DocumentType = 7 Then
                                BarCode = UserDr("BarItemJard")
                                'جرد
                            ElseIf DocumentType = 8 Then
                                BarCode = UserDr("BarEsalQabd")
                                'أيصال قبض نقدية
                            ElseIf DocumentType = 9 Then
                                BarCode = UserDr("BarEsalSarf")
                                'أيصال صرف نقدية
                            ElseIf DocumentType = 10 Then
                                BarCode = UserDr("BarFatoraStore")
                                ' فاتورة الإضافة
                            ElseIf DocumentType = 11 Then
                                BarCode = UserDr("BarQaidMaly")
                                'قيد مالي
                            ElseIf DocumentType = 12 Then
                                BarCode = UserDr("BarEsalTahweel")
                                'أيصال تحويل نقدية
                            ElseIf DocumentType = 13 Then
                                BarCode = UserDr("BarFatoraTempShra")
                                'عرض سعر موردين
                            ElseIf DocumentType = 14 Then
                                BarCode = UserDr("BarFatoraEntaj")
                                'تكاليف انتاج
                            ElseIf DocumentType = 15 Then
                                BarCode = UserDr("BarFatoraSarf")
                                'فاتورة صرف
                            ElseIf DocumentType = 16 Then
                                BarCode = UserDr("BarFatoraEstelam")
                                'فاتورة استلام
                            ElseIf DocumentType = 17 Then
                                BarCode = UserDr("BarFatoraGarmetraPayNo")
                                'امر بيع بدون مخزن
                            ElseIf DocumentType = 18 Then
                                BarCode = UserDr("BarFatoraGarmetraShraNo")
                                ' امر شراء بدون مخزن
                            ElseIf DocumentType = 19 Then
                                BarCode = UserDr("BarCurrencyEsalShra")
                                'ايصال صرف عملات
                            ElseIf DocumentType = 20 Then
                                BarCode = UserDr("BarCurrencyEsalPay")
                                'ايصال قبض عملات
                            End If

                            ' A value of 1 still requires the sheet to be live, of this type, and
                            ' linked to the user's group in TblGroupAndSheet. Otherwise BarCode
                            ' drops to 0.
                            If BarCode = 1 Then
                                Dim SqlS As String = "SELECT * FROM TblSheet WHERE Del<>1 AND DocumentType=" & DocumentType & " " _
                                                & "AND SheetID=" & DocumentTypeID & " " &
                                                    "AND SheetID IN (" &
                                                    "SELECT SheetID FROM TblGroupAndSheet " &
                                                    "WHERE GroupNo=(" &
                                                    "SELECT GroupNo FROM TblUser WHERE UserNo=" & User & "))"
                                If Not OBJ.CheckRecordExsist(SqlS) Then
                                    BarCode = 0
                                End If
                            End If
                        End If

                        ' Only 0 blocks access, so any nonzero value from the user row other than
                        ' 1 skips the sheet query and is allowed.
                        If BarCode = 0 Then
                            XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Exit Sub
                        Else
                            ' Only types 1 and 5 open a form. Other types pass the permission
                            ' check but do nothing.
                            If DocumentType = 1 Or DocumentType = 5 Then
                                ' The form receives the sheet ID and the invoice ID so it can load
                                ' that invoice.
                                Dim FRM As New FrmFatora With {
                                    .DocumentType_Sheet = DocumentTypeID,
                                    .SelectedFatoraID = FatoraID,
                                    .MinimizeBox = False
                                }
                                ' Passing Me makes this form the owner of the invoice window.
                                FRM.Show(Me)
                            End If
                        End If
                    End If

                End If


            End If

        Catch ex As Exception
            ' Every failure in the handler ends here, including bad day numbers, empty dates and
            ' SQL errors, and ex.Message is shown with the fixed Arabic text.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmRoomHajeHaraka.GridView1_DoubleClick", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

End Class
