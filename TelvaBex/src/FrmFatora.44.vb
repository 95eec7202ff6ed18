' Supports an invoice form's summary and entry logic: gift quantities, a grid-order check for gift
' rows, and discount entry with limits and history logging. It also parses "+n"/"-n" quantity
' commands and checks that a deferred quantity command still matches the form. Each CurrFatora*
' TextChanged handler multiplies its amount by the rate in CurrSarf and writes the product to the
' matching Fatora* field, unless SkipFatoraSummaryTextChanged is set. Discount changes rewrite the
' net amount, whose own handler then mirrors it and may zero the paid fields.
Imports DevExpress.XtraEditors.Repository
Imports System.Data.SqlClient
Imports System.Globalization
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.Utils
Imports DevExpress.XtraGrid
Imports System.Media

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Both quantities are converted with CLng, which rounds rather than truncates, so a toGift of
    ''' 0.4 passes the first check but becomes 0 and yields 0. Example: kmia 7, toGift 3, kmiaGift 2
    ''' gives 7 \ 3 = 2 full steps, times 2 = 4 gift units.
    ''' </summary>
    Friend Shared Function GiftQuantity(kmia As Decimal, toGift As Decimal, kmiaGift As Decimal) As Integer
        If toGift <= 0 Then Return 0

        Dim kmiaLong As Long = CLng(kmia)
        Dim toGiftLong As Long = CLng(toGift)
        If toGiftLong <= 0 OrElse kmiaLong <= 0 Then Return 0

        ' A non-positive gift amount counts as one gift unit per completed step.
        Dim giftLong As Long = CLng(If(kmiaGift <= 0, 1D, kmiaGift))
        Return CInt((kmiaLong \ toGiftLong) * giftLong)
    End Function

    ''' <summary>
    ''' Finds the parent row's GridIndex, then reports whether any other live row sits below it in
    ''' the grid. The parent's own gift rows are ignored. A missing table or missing key columns
    ''' returns True, the cautious answer.
    ''' </summary>
    Private Function GiftParentHasLaterGridRows(parentIDNumber As Long) As Boolean
        Dim dt = TryCast(GridControl1.DataSource, DataTable)
        If dt Is Nothing OrElse Not dt.Columns.Contains("IDNumber") OrElse Not dt.Columns.Contains("GridIndex") Then Return True

        Dim hasGiftOfColumn As Boolean = dt.Columns.Contains("GiftOfIDNumber")
        Dim parentGrid As Decimal = -1D

        For Each row As DataRow In dt.Rows
            If row.RowState = DataRowState.Deleted Then Continue For
            If CLng(OBJ.ToDec(row("IDNumber"))) <> parentIDNumber Then Continue For

            parentGrid = CDec(OBJ.ToDec(row("GridIndex")))
            Exit For
        Next

        ' No live row carries the parent's IDNumber, so nothing can follow it.
        If parentGrid < 0 Then Return False

        For Each row As DataRow In dt.Rows
            If row.RowState = DataRowState.Deleted Then Continue For
            If CLng(OBJ.ToDec(row("IDNumber"))) = parentIDNumber Then Continue For
            ' Gift rows that belong to this parent are skipped, so only unrelated rows count as
            ' later rows.
            If hasGiftOfColumn AndAlso CLng(OBJ.ToDec(row("GiftOfIDNumber"))) = parentIDNumber Then Continue For
            If CDec(OBJ.ToDec(row("GridIndex"))) > parentGrid Then Return True
        Next

        Return False
    End Function


    ''' <summary>
    ''' The value is compared before writing, so the local field is only reassigned when the product
    ''' differs. Example: 10 at a rate of 3.5 writes 35 formatted "n3".
    ''' </summary>
    Private Sub CurrFatoraTotal_TextChanged(sender As Object, e As EventArgs) Handles CurrFatoraTotal.TextChanged
        If SkipFatoraSummaryTextChanged Then Return
        If OBJ.ToDec(FatoraTotal.Text) <> OBJ.ToDec(CurrFatoraTotal.Text) * OBJ.ToDec(CurrSarf.Text) Then
            FatoraTotal.Text = OBJ.ToDec(OBJ.ToDec(CurrFatoraTotal.Text) * OBJ.ToDec(CurrSarf.Text), "n3")
        End If
    End Sub

    Private Sub CurrFatoraAlsafy_TextChanged(sender As Object, e As EventArgs) Handles CurrFatoraAlsafy.TextChanged
        If SkipFatoraSummaryTextChanged Then Return
        If OBJ.ToDec(FatoraAlsafy.Text) <> OBJ.ToDec(CurrFatoraAlsafy.Text) * OBJ.ToDec(CurrSarf.Text) Then
            FatoraAlsafy.Text = OBJ.ToDec(OBJ.ToDec(CurrFatoraAlsafy.Text) * OBJ.ToDec(CurrSarf.Text), "n3")
        End If
        ' A zero net amount leaves nothing to pay, so both paid fields are reset.
        If OBJ.ToDec(FatoraAlsafy.Text) = 0 Then
            CurrFatoraAlmadfo.Text = "0.000"
            CurrFatoraAlmadfoCard.Text = "0.000"
        End If
    End Sub

    Private Sub CurrFatoraAlmadfo_TextChanged(sender As Object, e As EventArgs) Handles CurrFatoraAlmadfo.TextChanged
        If SkipFatoraSummaryTextChanged Then Return
        If OBJ.ToDec(FatoraAlmadfo.Text) <> OBJ.ToDec(CurrFatoraAlmadfo.Text) * OBJ.ToDec(CurrSarf.Text) Then
            FatoraAlmadfo.Text = OBJ.ToDec(OBJ.ToDec(CurrFatoraAlmadfo.Text) * OBJ.ToDec(CurrSarf.Text), "n3")
        End If
    End Sub

    Private Sub CurrFatoraAlmadfoCard_TextChanged(sender As Object, e As EventArgs) Handles CurrFatoraAlmadfoCard.TextChanged
        If SkipFatoraSummaryTextChanged Then Return
        If OBJ.ToDec(FatoraAlmadfoCard.Text) <> OBJ.ToDec(CurrFatoraAlmadfoCard.Text) * OBJ.ToDec(CurrSarf.Text) Then
            FatoraAlmadfoCard.Text = OBJ.ToDec(OBJ.ToDec(CurrFatoraAlmadfoCard.Text) * OBJ.ToDec(CurrSarf.Text), "n3")
        End If
    End Sub

    Private Sub CurrFatoraAlbaqy_TextChanged(sender As Object, e As EventArgs) Handles CurrFatoraAlbaqy.TextChanged
        If SkipFatoraSummaryTextChanged Then Return
        If OBJ.ToDec(FatoraAlbaqy.Text) <> OBJ.ToDec(CurrFatoraAlbaqy.Text) * OBJ.ToDec(CurrSarf.Text) Then
            FatoraAlbaqy.Text = OBJ.ToDec(OBJ.ToDec(CurrFatoraAlbaqy.Text) * OBJ.ToDec(CurrSarf.Text), "n3")
        End If
    End Sub

    ''' <summary>
    ''' Net is total minus discount, and the percentage is discount over total. Example: total 200
    ''' and discount 30 give net 170 and "15 %". With a zero total, the percentage text is left as
    ''' it was.
    ''' </summary>
    Private Sub FatoraAlkhasm_TextChanged(sender As Object, e As EventArgs) Handles CurrFatoraAlkhasm.TextChanged
        If SkipFatoraSummaryTextChanged Then Return
        If OBJ.ToDec(CurrFatoraAlkhasm.Text) = 0 Then
            CurrFatoraAlsafy.Text = OBJ.ToDec(CurrFatoraTotal.Text, "n3")
            CurrAlkhasmNisba.Text = "0 %"
        Else
            CurrFatoraAlsafy.Text = OBJ.ToDec(OBJ.ToDec(CurrFatoraTotal.Text) - OBJ.ToDec(CurrFatoraAlkhasm.Text), "n3")
            If OBJ.ToDec(CurrFatoraTotal.Text) <> 0 Then
                CurrAlkhasmNisba.Text = OBJ.ToDec(OBJ.ToDec(CurrFatoraAlkhasm.Text) / OBJ.ToDec(CurrFatoraTotal.Text)) * 100 & " %"
            End If
        End If
        If OBJ.ToDec(FatoraAlkhasm.Text) <> OBJ.ToDec(CurrFatoraAlkhasm.Text) * OBJ.ToDec(CurrSarf.Text) Then
            FatoraAlkhasm.Text = OBJ.ToDec(OBJ.ToDec(CurrFatoraAlkhasm.Text) * OBJ.ToDec(CurrSarf.Text), "n3")
        End If
    End Sub

    ''' <summary>
    ''' Runs when focus leaves the discount box. Resetting the text to "0.000" re-enters the
    ''' TextChanged chain, which restores net to the full total.
    ''' </summary>
    Private Sub FatoraAlkhasm_Leave(sender As Object, e As EventArgs) Handles CurrFatoraAlkhasm.Leave
        Dim FatoraAlkhasmNisba As Integer = 0
        If Not IsNothing(UserDr) Then
            ' The user's permitted percentage is the text before '%' in their row, stored into an
            ' Integer.
            FatoraAlkhasmNisba = OBJ.ToDec(UserDr("CurrAlkhasmNisba").ToString.Split("%"c)(0))
        Else
            ' Without a user row, 100 is used, and 100 disables the percentage limit below.
            FatoraAlkhasmNisba = 100
        End If
        If FatoraAlkhasmNisba <> 100 AndAlso FatoraAlkhasmNisba < OBJ.ToDec(CurrAlkhasmNisba.Text.Split("%"c)(0)) Then
            XtraMessageBox.Show("عذراً... قيمة الخصم أكبر من القيمة المسموحة لك, تم إلغاء الخصم",
                "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            CurrFatoraAlkhasm.Text = "0.000"
            Return
        End If
        If OBJ.ToDec(CurrFatoraAlkhasm.Text) <> 0 AndAlso OBJ.ToDec(CurrFatoraAlkhasm.Text) > OBJ.ToDec(CurrFatoraTotal.Text) Then
            XtraMessageBox.Show("عذراً... قيمة الخصم أكبر من إجمالي الفاتورة, تم إلغاء الخصم",
                "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            CurrFatoraAlkhasm.Text = "0.000"
            Return
        End If
        ' History is written only for an invoice that already has an ID.
        If OBJ.ToDec(FatoraID.Text) <> 0 Then
            Dim NowValue = "تغيير قيمة الخصم في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]  إلى: [ " & OBJ.ToDec(CurrFatoraAlkhasm.Text, "0.000") & " ]  عند الساعة: " & Now & " "
            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "خصـم", NowValue)
        End If
    End Sub

    ''' <summary>
    ''' On Enter, the percentage kept in Tag is cleared. Focus returns to the barcode box, or to
    ''' TreeName when this isn't form type 10, no name is entered, the grid is empty and TreeName is
    ''' editable.
    ''' </summary>
    Private Sub FatoraAlkhasm_KeyDown(sender As Object, e As KeyEventArgs) Handles CurrFatoraAlkhasm.KeyDown
        If e.KeyCode = Keys.Enter Then
            CurrAlkhasmNisba.Tag = ""
            If Sheet_ChFatoraLiveEnter = 1 Then
                ItemBarcode.Text = ""
                ItemBarcode.Select()
            Else
                If FormType_Number <> 10 AndAlso TreeName.Text.Trim = "" AndAlso GridView1.RowCount = 0 AndAlso Not TreeName.ReadOnly Then
                    TreeName.Select()
                Else
                    ItemBarcode.Text = ""
                    ItemBarcode.Select()
                End If
            End If
        End If
    End Sub

    Private Sub AlkhasmNisba_DoubleClick(sender As Object, e As System.EventArgs) Handles CurrAlkhasmNisba.DoubleClick
        ' A saved invoice can only change its discount while it is a waiting document that is
        ' neither done nor deleted.
        If OBJ.ToDec(FatoraID.Text) > 0 AndAlso (OBJ.ToDec(DocumentWait.Text) <> 1 OrElse DonDocumentLable.Visible OrElse DeletedDocumentLable.Visible) Then
            NotifyLockedEditAttempt()
            Return
        End If

        Dim NewNisba As Double = 0
        If Not IsNothing(e) Then
            Dim Nisba As String = CurrAlkhasmNisba.Text
            NewNisba = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال نسـبـة الخصـم...", "الخصـم", Nisba))
            ' Entries below 1 are read as fractions, so 0.15 becomes 15.
            If NewNisba < 1 Then NewNisba *= 100
        Else
            ' A Nothing e marks a call from code: the current percentage is reapplied without a
            ' prompt or a history entry.
            NewNisba = OBJ.ToDec(Math.Round(OBJ.ToDec(CurrAlkhasmNisba.Text), 3), "0.000")
        End If
        ' The amount is rounded to a whole number. Example: 12.5 % of 250 is 31.25, which becomes
        ' 31. Setting this text lets FatoraAlkhasm_TextChanged recompute the percentage text, so
        ' the entered value is written back afterwards.
        CurrFatoraAlkhasm.Text = OBJ.ToDec(Math.Round((OBJ.ToDec(NewNisba) / 100) * OBJ.ToDec(CurrFatoraTotal.Text), 0), "n3")
        CurrAlkhasmNisba.Tag = NewNisba
        CurrAlkhasmNisba.Text = NewNisba & " %"
        If Not IsNothing(e) Then
            If OBJ.ToDec(FatoraID.Text) <> 0 Then
                Dim NowValue = "تغيير نسبة الخصم في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]  إلى: [ " & CurrAlkhasmNisba.Text & " ]  عند الساعة: " & Now & " "
                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "خصـم", NowValue)
            End If
        End If
    End Sub

    Private Sub AddSarNisba_EditValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles AddSarNisba.EditValueChanged
        Try
            ' Keeps the numeric part before '%' in Tag. Any parse exception stores 0 instead.
            AddSarNisba.Tag = OBJ.ToDec(AddSarNisba.Text.Trim.Split("%"c)(0))
        Catch ex As Exception
            AddSarNisba.Tag = OBJ.ToDec(0)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when the text isn't a command, meaning it doesn't start with '+' or '-'. It
    ''' returns True for every command, and valid reports whether the quantity was usable. A bare
    ''' sign means 1. Examples: "-2.5" gives delta -2.5 and valid; "+abc" gives True but not valid;
    ''' "5" gives False.
    ''' </summary>
    Friend Shared Function TryReadInvoiceQuantityCommand(text As String, ByRef delta As Decimal, ByRef valid As Boolean) As Boolean
        Dim rawText As String = (If(text, String.Empty)).Trim()
        delta = 0D
        valid = False

        If rawText.Length = 0 OrElse (rawText(0) <> "+"c AndAlso rawText(0) <> "-"c) Then Return False

        Dim quantityText As String = rawText.Substring(1).Trim()
        Dim quantity As Decimal = 1D
        If quantityText.Length > 0 Then
            ' Only a decimal point is allowed here, so a second sign or a thousands separator
            ' fails both parses.
            Const numberStyle As NumberStyles = NumberStyles.AllowDecimalPoint
            If Not Decimal.TryParse(quantityText, numberStyle, CultureInfo.CurrentCulture, quantity) AndAlso
               Not Decimal.TryParse(quantityText, numberStyle, CultureInfo.InvariantCulture, quantity) Then
                Return True
            End If
        End If

        ' Zero is rejected as a command whose quantity isn't valid.
        If quantity <= 0D Then Return True

        delta = If(rawText(0) = "-"c, -quantity, quantity)
        valid = True
        Return True
    End Function

    Private Sub ShowInvalidInvoiceQuantity()
        XtraMessageBox.Show("خطأ في الكمية المدخلة, الرجاء التحقق",
            "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        ' After the message, the pending item entry is cleared.
        ClearItemDetails(False)
    End Sub

    ''' <summary>
    ''' Confirms that a quantity command captured earlier still targets the same connection,
    ''' invoice, sheet type and focused row. The row must also keep the same item, unit and
    ''' quantity. A missing snapshot means there is nothing to check, so it returns True.
    ''' </summary>
    Private Function IsCurrentQuantityCommand(snapshot As InvoiceQuantityCommandSnapshot) As Boolean
        If snapshot Is Nothing Then Return True
        If IsDisposed OrElse Disposing Then Return False
        If snapshot.Company <> OBJ.SQLconn.ConnectionString Then Return False
        If snapshot.InvoiceID <> OBJ.ToDec(FatoraID.Text) Then Return False
        If snapshot.SheetID <> DocumentType_Sheet Then Return False

        Return snapshot.RowID = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colIDNumber)) AndAlso
               snapshot.ItemID = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemID)) AndAlso
               snapshot.UnitID = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colUnitID)) AndAlso
               snapshot.OldQuantity = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colFatoraKmia))
    End Function

    Private Sub BtnSearchItem_Click(sender As Object, e As System.EventArgs)
        ' Waits synchronously on the async search, blocking the UI thread until it completes.
        BtnSearchItemCoreAsync(False).GetAwaiter().GetResult()
    End Sub
End Class
