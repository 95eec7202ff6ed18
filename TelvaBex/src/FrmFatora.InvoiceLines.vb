Imports System.Data.SqlClient

' Members of the invoice form that its line-store, item-picker and smart-import paths call.
Partial Public Class FrmFatora

    ' Runs one statement off the form's controls and throws its error text, so the caller's Catch
    ' shows it. A document line goes through the invoice's change batch.
    Private Async Function ExceuteOnlyAsync(cmd As String, Optional IsDocumentLine As Boolean = False,
                                            Optional IDNumber As Long = 0, Optional FatoraID As Long = 0) As Task
        If IsDocumentLine AndAlso IDNumber <= 0 Then Throw New ArgumentException("لم يُحدَّد سطر المستند.", NameOf(IDNumber))
        Dim result As String
        If IsDocumentLine AndAlso FatoraID > 0 Then
            result = Await OBJ.InvoiceMutationBatchAsync(FatoraID, CLng(DocumentType_Sheet), New String() {cmd})
        Else
            result = Await OBJ.SqlCommandAsync(cmd)
        End If
        If Not String.IsNullOrWhiteSpace(result) Then Throw New InvalidOperationException(result)
    End Function

    ' Moves the production output row of a saved manufacturing memo to another store. A memo read
    ' with a snapshot must still match it, so a change made elsewhere meanwhile is refused.
    Private Function SaveUserChangeStoreIdAsync(expectedSnapshot As String, connectionString As String, invoice As Long,
                                                sheet As Long, newStoreID As Long) As Task
        Return Task.Run(Sub()
                            Using connection As New SqlConnection(connectionString)
                                connection.Open()
                                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                                    If Not String.IsNullOrWhiteSpace(expectedSnapshot) AndAlso
                                       Not String.Equals(expectedSnapshot, SilaInvoiceDocumentPostingService.CaptureSnapshot(connection, transaction, invoice, sheet, SilaDocumentTypes.Manufacturing), StringComparison.Ordinal) Then
                                        Throw New DBConcurrencyException("تغير المستند في جلسة أخرى؛ أعد تحميله قبل تغيير مخزن الإنتاج.")
                                    End If
                                    Using command As New SqlCommand("UPDATE dbo.TblFatoraHaraka SET StoreID=@store WHERE FatoraID=@invoice AND DocumentType=@sheet AND ISNULL(IsEntajRow,0)=1", connection, transaction)
                                        command.Parameters.Add("@store", SqlDbType.BigInt).Value = newStoreID
                                        command.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
                                        command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
                                        If command.ExecuteNonQuery() = 0 Then Throw New DBConcurrencyException("لم يُعثر على سطر الإنتاج في المستند.")
                                    End Using
                                    transaction.Commit()
                                End Using
                            End Using
                        End Sub)
    End Function

    Friend Enum SearchType
        Normal
    End Enum

    ' The item picker's selection guard: a pick counts only while the form is open and still on the
    ' book and connection it was opened for.
    Private Function ShowItemPicker(kind As SearchType, parentItem As Object, sheetType As Integer, connectionString As String,
                                    requireOpenForm As Boolean, allowOtherSheet As Boolean) As Boolean
        If requireOpenForm AndAlso (IsDisposed OrElse Disposing) Then Return False
        If Not allowOtherSheet AndAlso CInt(DocumentType_Sheet) <> sheetType Then Return False
        Return String.Equals(connectionString, If(OBJ.SQLconn Is Nothing, "", OBJ.SQLconn.ConnectionString), StringComparison.Ordinal)
    End Function

    ' The serials of one pasted line, saved onto the newest line of its item in the invoice.
    Friend NotInheritable Class SmartImportSerialSaveData
        Public ConnectionString As String
        Public FatoraID As Long
        Public DocumentType As Long
        Public FormType As Integer
        Public ItemID As Long
        Public PurchaseQuantity As Decimal
        Public SaleQuantity As Decimal
        Public ReadOnly SerialNumbers As New List(Of String)

        Friend Shared Function FromCurrentForm(form As FrmFatora, line As SilaInvoicePastedLine) As SmartImportSerialSaveData
            Dim data As New SmartImportSerialSaveData With {
                .ConnectionString = OBJ.SQLconn.ConnectionString,
                .FatoraID = CLng(OBJ.ToDec(form.FatoraID.Text, Nothing)),
                .DocumentType = CLng(form.DocumentType_Sheet),
                .FormType = CInt(form.FormType_Number),
                .ItemID = line.ItemID}
            ' The same directions as the serial tab: proceeds books take the serial out, cost books
            ' bring it in.
            Select Case data.FormType
                Case 1, 4, 5, 14, 15, 17 : data.SaleQuantity = 1D
                Case 2, 3, 6, 13, 16, 18 : data.PurchaseQuantity = 1D
            End Select
            data.SerialNumbers.AddRange(line.SerialNumbers.Where(Function(serial) Not String.IsNullOrWhiteSpace(serial)))
            Return data
        End Function

        ' Returns "" when every serial was saved, otherwise the reason.
        Friend Function Save() As String
            Try
                Dim lineID As Long
                Using connection As New SqlConnection(ConnectionString)
                    connection.Open()
                    Using command As New SqlCommand("SELECT ISNULL(MAX(IDNumber),0) FROM dbo.TblFatoraHaraka WHERE FatoraID=@invoice AND DocumentType=@sheet AND ItemID=@item", connection)
                        command.Parameters.Add("@invoice", SqlDbType.BigInt).Value = FatoraID
                        command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = DocumentType
                        command.Parameters.Add("@item", SqlDbType.BigInt).Value = ItemID
                        lineID = Convert.ToInt64(command.ExecuteScalar())
                    End Using
                End Using
                If lineID <= 0 Then Return "لم يُعثر على سطر الصنف في المستند."
                Dim tools = SilaInvoiceDraftTools.Open(ConnectionString, FatoraID, DocumentType, FormType)
                For Each serial In SerialNumbers
                    tools.SaveSerial(0, lineID, serial, PurchaseQuantity, SaleQuantity)
                Next
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function
    End Class

    Partial Friend NotInheritable Class JournalPostingRun
        ' After a posting that touched an account, the form's balance line is read again, but only
        ' while the form still shows this journal's invoice.
        Friend Sub RefreshBalanceLine()
            If FatoraForm.IsFatoraJournalContextCurrent(JournalContext) Then FatoraForm.TreeMelsavel.Text = FatoraForm.InvoiceBranchBalanceText()
        End Sub
    End Class

    ' Counts the saved lines of the invoice shown, so a save that added no line is seen.
    Friend NotInheritable Class SmartImportLineCountOptions
        Public ConnectionString As String
        Public InvoiceID As Long
        Public DocumentType As Long

        Friend Shared Function FromCurrentForm(form As FrmFatora) As SmartImportLineCountOptions
            Return New SmartImportLineCountOptions With {
                .ConnectionString = OBJ.SQLconn.ConnectionString,
                .InvoiceID = CLng(OBJ.ToDec(form.FatoraID.Text, Nothing)),
                .DocumentType = CLng(form.DocumentType_Sheet)}
        End Function

        Friend Function Count() As Long
            Using connection As New SqlConnection(ConnectionString)
                connection.Open()
                Using command As New SqlCommand("SELECT COUNT_BIG(*) FROM dbo.TblFatoraHaraka WHERE FatoraID=@invoice AND DocumentType=@sheet", connection)
                    command.Parameters.Add("@invoice", SqlDbType.BigInt).Value = InvoiceID
                    command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = DocumentType
                    Return Convert.ToInt64(command.ExecuteScalar())
                End Using
            End Using
        End Function
    End Class

End Class
