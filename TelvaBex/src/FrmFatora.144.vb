' Inserts the medicines selected in a prescription grid on a separate tab into the open invoice,
' then records each inserted line as dispensed against its prescription line.
' InsertSelectedEwaaMedicinesAsync checks the invoice state, store and patient account. When no
' account is set, it reads the account from the admission number on a background thread. It then
' drives the form's normal item entry for each medicine and judges success by comparing the
' _completedNativeItemSaves counter before and after. AdjustEwaaLineQuantityAsync raises an
' existing line's quantity when needed, and the order-path handlers refresh only when that path
' applies to the document.
Imports ZaldaTor.Core
Imports System.Globalization

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Function InsertSelectedEwaaMedicinesAsync() As Task
        If Not Me.XtraTabPageEwaaAdwiya.PageVisible Then
            Return
        End If
        ' Insertion into an approved document is refused: either the approved label is visible, or
        ' the invoice already has an ID above zero and DocumentWait is not 1.
        If Me.DonDocumentLable.Visible OrElse (OBJ.ToDec(Me.FatoraID.Text, Nothing) > 0 AndAlso OBJ.ToDec(Me.DocumentWait.Text, Nothing) <> 1) Then
            Me.LabelControlEwaaStatus.Text = "هذه الفاتورة معتمدة؛ افتح فاتورة جديدة ثم أدرج الأدوية."
            Return
        End If
        ' Only handles of zero or more are data rows; negative handles, such as group rows, are
        ' skipped.
        Dim selectedRows() As Integer = Me.GridViewEwaa.GetSelectedRows()
        Dim rows As New List(Of DataRow)()
        Dim messages As List(Of String)
        For Each rowHandle As Integer In selectedRows
            If rowHandle >= 0 Then
                Dim dataRow As DataRow = Me.GridViewEwaa.GetDataRow(rowHandle)
                If dataRow IsNot Nothing Then
                    rows.Add(dataRow)
                End If
            End If
        Next
        If rows.Count = 0 Then
            Me.LabelControlEwaaStatus.Text = "اختر دواءً أو أكثر من القائمة أولًا."
            Return
        End If
        ' A store is required only when Sheet_Fatora_POS is 0.
        If Me.Sheet_Fatora_POS = 0 AndAlso OBJ.ToDec(Me.StoreID.Text, Nothing) = 0 Then
            Me.LabelControlEwaaStatus.Text = "اختر المخزن أولًا ثم أدرج الأدوية."
            Return
        End If
        ' When no account is chosen, the admission is read off the UI thread; a missing row or a
        ' TreeID of 0 stops insertion so the user can pick the account by hand.
        If OBJ.ToDec(Me.TreeID.Text, Nothing) = 0 Then
            Me.LabelControlEwaaStatus.Text = "جارٍ تحديد حساب المريض..."
            Dim patientAccount As DataTable = Nothing
            Dim enterNo As Object = OBJ.ToDec(Me.EwaaEnterNo.Text, Nothing)
            Dim treeId As Integer
            Await Task.Run(Sub() patientAccount = VelratoInpatientDispenseService.ReadAdmission(CLng(enterNo)))
            treeId = 0
            If patientAccount IsNot Nothing AndAlso patientAccount.Rows.Count > 0 Then
                treeId = CInt(OBJ.ToDec(patientAccount.Rows(0)("TreeID"), Nothing))
            End If
            If treeId = 0 Then
                Me.LabelControlEwaaStatus.Text = "تعذر تحديد حساب المريض لهذا الدخول؛ اختر الحساب يدويًا ثم أدرج الأدوية."
                Return
            End If
            Me.TreeID.Text = CStr(treeId)
            Me.TreeName.Text = Convert.ToString(patientAccount.Rows(0)("TreeNameText"), CultureInfo.CurrentCulture)
        End If
        Me.LabelControlEwaaStatus.Text = "جارٍ الإدراج..."
        Dim inserted As New List(Of String)()
        Dim notInserted As New List(Of String)()
        Dim notDispensed As New List(Of String)()
        For Each row As DataRow In rows
            Dim itemId As Object = OBJ.ToDec(row("PresItemID"), Nothing)
            Dim itemName As String = Convert.ToString(row("ItemName"), CultureInfo.CurrentCulture).Trim()
            Dim quantity As Object = OBJ.ToDec(row("PresQuantity"), Nothing)
            ' A non-positive prescribed quantity becomes 1, so a row with 0 is inserted and
            ' recorded as 1.
            If quantity <= 0 Then
                quantity = 1
            End If
            ' Rows without an item ID or a PresLineKey cannot be tied back to a prescription line
            ' for RecordDispense, so they are reported as not inserted.
            If itemId <= 0 OrElse row.IsNull("PresLineKey") Then
                notInserted.Add(itemName)
                Continue For
            End If
            ' The save counter is the only success signal. Entering the item may save it at once;
            ' if not, and the item is still loaded in ItemID, the quantity is filled in and saved
            ' explicitly.
            Dim savesBefore As Long = Me._completedNativeItemSaves
            Await Me.EnterUserSelectedItemAsync(CLng(itemId))
            Dim saved As Boolean = Me._completedNativeItemSaves > savesBefore
            If Not saved AndAlso OBJ.ToDec(Me.ItemID.Text, Nothing) = itemId Then
                Me.FatoraKmia.Text = CStr(OBJ.ToDec(quantity, "0.000"))
                Await Me.RunTrackedUserItemEntryAsync(AddressOf Me.SaveItemFromUserAsync)
                saved = Me._completedNativeItemSaves > savesBefore
            ElseIf saved AndAlso quantity <> 1 Then
                Await Me.AdjustEwaaLineQuantityAsync(CLng(itemId), CDec(quantity))
            End If
            If Not saved Then
                notInserted.Add(itemName)
                Continue For
            End If
            ' The invoice ID is read only after the save, because the invoice may have had ID 0
            ' when insertion started.
            Dim fatoraId As Long = CLng(OBJ.ToDec(Me.FatoraID.Text, Nothing))
            Dim prescriptionId As Long = CLng(OBJ.ToDec(row("PrescriptionID"), Nothing))
            Dim presLineKey As Guid = CType(row("PresLineKey"), Guid)
            Dim dispenseSheet As Long = CLng(Me.DocumentType_Sheet)
            Dim dispenseUser As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
            ' False means the invoice line exists but the dispense was not recorded; this case is
            ' reported separately so the user reloads the list.
            If Await Task.Run(Function() VelratoInpatientDispenseService.RecordDispense(prescriptionId, presLineKey, fatoraId, dispenseSheet, CDec(quantity), dispenseUser)) Then
                inserted.Add(itemName)
            Else
                notDispensed.Add(itemName)
            End If
        Next
        messages = New List(Of String)()
        If inserted.Count > 0 Then
            messages.Add("أُدرج في الفاتورة: " & String.Join("، ", inserted) & ".")
        End If
        If notDispensed.Count > 0 Then
            messages.Add("أُدرج ولم يُسجل صرفه؛ أعد عرض القائمة: " & String.Join("، ", notDispensed) & ".")
        End If
        If notInserted.Count > 0 Then
            messages.Add("لم يُدرج: " & String.Join("، ", notInserted) & ".")
        End If
        Me.LabelControlEwaaStatus.Text = String.Join("  ", messages)
        Me.LoadEwaaDispenseList()
    End Function

    Private Async Function AdjustEwaaLineQuantityAsync(medItemNo As Long, targetQty As Decimal) As Task(Of Boolean)
        If medItemNo <= 0 OrElse targetQty <= 0 Then
            Return False
        End If
        Dim rowHandle As Integer = -1
        ' The scan runs from the bottom, so the lowest matching line for the item is found first.
        For i As Integer = Me.GridView1.RowCount - 1 To 0 Step -1
            If OBJ.ToDec(Me.GridView1.GetRowCellValue(i, Me.colItemID), Nothing) = medItemNo Then
                rowHandle = i
                Exit For
            End If
        Next
        If rowHandle < 0 Then
            Return False
        End If
        Dim idNumber As Object = OBJ.ToDec(Me.GridView1.GetRowCellValue(rowHandle, Me.colIDNumber), Nothing)
        Dim currentQty As Object = OBJ.ToDec(Me.GridView1.GetRowCellValue(rowHandle, Me.colFatoraKmia), Nothing)
        Me.GridView1.FocusedRowHandle = rowHandle
        ' Returns True without changes when the line has no IDNumber or already holds at least the
        ' target; the quantity is only ever raised. For example, current 1 and target 3 adds 2.
        If idNumber <= 0 OrElse targetQty <= currentQty Then
            Return True
        End If
        Await Me.RunTrackedUserItemEntryAsync(Function() Me.ChangeSelectedInvoiceQuantityCoreAsync(True, targetQty - CDec(currentQty)))
        Return True
    End Function

    ''' <summary>
    ''' Availability is applied on every show, but a refresh runs only for documents the order path
    ''' applies to.
    ''' </summary>
    Private Async Sub FrmFatora_OrderPathShown(sender As Object, e As EventArgs) Handles Me.Shown
        Me.ApplyOrderPathAvailability()
        If Me.OrderPathAppliesToThisDocument() Then
            Await Me.RefreshOrderPathSafelyAsync()
        End If
    End Sub

    Private Async Sub RunQueuedOrderPathRefresh()
        ' The queued flag is cleared first so another refresh can be queued while this one runs.
        ' The refresh is skipped while disposing, while a header write is pending, or when the
        ' header is known to be missing.
        Me._orderPathRefreshQueued = False
        If Me.IsDisposed OrElse Me.Disposing OrElse Me._orderPathHeaderWritePending OrElse Me._orderPathHeaderKnownMissing OrElse Not Me.OrderPathAppliesToThisDocument() Then
        Else
            Await Me.RefreshOrderPathSafelyAsync()
        End If
    End Sub

End Class
