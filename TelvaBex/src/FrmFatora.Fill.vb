' Routes the marble print menu, changes the currency of a saved marble invoice, and tracks whether
' a user-started item save finished. A currency change waits for pending posting and runs a
' company guard. If DocumentWait is zero, it first prepares a draft with the old currency shown,
' then a factory service rewrites the currency. On failure it reloads the stored currency into the
' fields, captions and grid. After each awaited step it checks that the form still shows the same
' invoice, so late results never touch another document.
Imports DevExpress.XtraEditors

Partial Public Class FrmFatora


    ''' <summary>
    ''' The wages item prints the wages sheet and returns; of the two remaining items, only the
    ''' internal print uses internal mode and the other uses customer mode.
    ''' </summary>
    Private Async Sub MarblePrintClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarMarblePrintCustomer.ItemClick, BarMarblePrintInternal.ItemClick, BarMarbleWagesInternal.ItemClick
        If e.Item Is BarMarbleWagesInternal Then
            Await PrintMarbleWagesAsync(VelratoMarbleWagesSheetMode.Internal)
            Return
        End If

        Await PrintMarbleAsync(If(e.Item Is BarMarblePrintInternal, SilaMarblePrintMode.Internal, SilaMarblePrintMode.Customer))
    End Sub

    ''' <summary>
    ''' Returns True only when the factory change finished without an exception and the form still
    ''' shows the same invoice; every other path returns False.
    ''' </summary>
    Private Async Function ChangeSavedMarbleCurrencyAsync(ByVal connection As String, ByVal invoice As Long, ByVal sheet As Long, ByVal oldCurrency As Long, ByVal oldRate As Decimal, ByVal newCurrency As Long, ByVal newRate As Decimal, ByVal useAsyncIO As Boolean) As Task(Of Boolean)
        Dim userNumber = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        Dim scopeIdentity = VelratoWorkspaceAuthorizationService.CurrentScopeIdentity()
        Dim postingGuard = MarbleCompanyGuard(connection, userNumber, scopeIdentity)
        ' The form must not be disposing, and it must still show this invoice number, sheet type
        ' and connection string, compared ordinally.
        Dim isSameInvoice = Function() Not IsDisposed AndAlso Not Disposing AndAlso
                                invoice = CLng(OBJ.ToDec(FatoraID.Text)) AndAlso
                                sheet = DocumentType_Sheet AndAlso
                                String.Equals(connection, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal)
        Dim failure As Exception = Nothing

        Try
            If Not Await WaitPendingInvoicePostingAsync("تغيير عملة فاتورة الرخام") Then
                Return False
            End If

            postingGuard.Invoke()
            If Not isSameInvoice() Then
                Return False
            End If

            ' يمنع دخول تغيير عملة ثانية أو المزامنة أثناء إلغاء اعتماد العملة القديمة.
            If OBJ.ToDec(DocumentWait.Text) = 0D Then
                Dim pendingCurrencyName As String = CurrName.Text
                ' Draft preparation runs while the fields hold the old currency and rate; the
                ' finally block restores the new values and the captured name only if the form
                ' still shows this invoice, even when preparation fails.
                Using programmaticUpdate = BeginProgrammaticUpdate(True)
                    CurrID.Text = oldCurrency.ToString(Globalization.CultureInfo.InvariantCulture)
                    CurrSarf.Text = OBJ.ToDec(oldRate, "n4")
                End Using

                Dim reusableCurrencyAfterVoid As Boolean
                Try
                    reusableCurrencyAfterVoid =
                    Await PrepareMarbleDraftAsync()
                Finally
                    If Not IsDisposed AndAlso Not Disposing AndAlso
                        invoice = CLng(OBJ.ToDec(FatoraID.Text)) AndAlso
                        sheet = DocumentType_Sheet AndAlso
                        String.Equals(connection, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) Then

                        Using programmaticUpdate = BeginProgrammaticUpdate(True)
                            CurrID.Text = newCurrency.ToString(Globalization.CultureInfo.InvariantCulture)
                            CurrSarf.Text = OBJ.ToDec(newRate, "n4")
                            CurrName.Text = pendingCurrencyName
                        End Using
                    End If
                End Try

                ' A False result becomes an exception so that it reaches the catch and the
                ' stored-currency reload.
                If Not reusableCurrencyAfterVoid Then
                    Throw New InvalidOperationException("تعذر إلغاء اعتماد فاتورة الرخام قبل تغيير العملة.")
                End If

                postingGuard.Invoke()
                If Not isSameInvoice() Then
                    Return False
                End If
            End If

            Dim factory As New SilaMarbleFactoryService(connection, userNumber, postingGuard)
            ' With async IO the factory call runs on the thread pool; otherwise it runs on the
            ' calling thread.
            If useAsyncIO Then
                Await Task.Run(
                    Sub()
                        factory.ChangeInvoiceCurrency(
                        invoice, sheet, oldCurrency, oldRate,
                        newCurrency, newRate, Nothing)
                    End Sub)
            Else
                factory.ChangeInvoiceCurrency(
                invoice, sheet, oldCurrency, oldRate,
                newCurrency, newRate, Nothing)
            End If

            Return isSameInvoice()
        Catch ex As Exception
            failure = ex
        End Try

        ' Reached only after an exception, because every path in the try returns; if the form has
        ' moved to another invoice, the failure is dropped without a message.
        If Not isSameInvoice() Then
            Return False
        End If

        ' These fall back to the old currency and rate unless exactly one stored row loads; load
        ' errors are ignored.
        Dim savedCurrency As Long = oldCurrency
        Dim savedRate As Decimal = oldRate
        Dim savedCurrencyName As String = String.Empty
        Try
            Dim loadSavedCurrency As Func(Of DataTable) = Function() LoadSavedMarbleCurrency(connection, invoice, sheet)
            Using currencyTable = If(useAsyncIO, Await Task.Run(loadSavedCurrency), loadSavedCurrency.Invoke())
                If currencyTable.Rows.Count = 1 Then
                    savedCurrency = CLng(OBJ.ToDec(currencyTable.Rows(0)("CurrID")))
                    savedRate = CDec(OBJ.ToDec(currencyTable.Rows(0)("CurrSarf")))
                    savedCurrencyName = Convert.ToString(currencyTable.Rows(0)("CurrName"))
                End If
            End Using
        Catch
        End Try

        If Not isSameInvoice() Then
            Return False
        End If

        Using programmaticUpdate = BeginProgrammaticUpdate(True)
            CurrID.Text = savedCurrency.ToString(Globalization.CultureInfo.InvariantCulture)
            CurrSarf.Text = OBJ.ToDec(savedRate, "n4")
            ' An empty name means no stored row was read, so the name field is left unchanged.
            If savedCurrencyName.Length > 0 Then
                CurrName.Text = savedCurrencyName & " - " & OBJ.ToDec(savedRate, "n4")
            End If
        End Using

        ' The system currency gets plain captions; any other currency with a known name has it
        ' appended to the price and total captions, and the cost caption changes only in the
        ' system case.
        If savedCurrency = SysCurrID Then
            colCurrSar.Caption = "السعر"
            colSum.Caption = "المجموع"
            colItemCost.Caption = "سعر التكلفة"
        ElseIf savedCurrencyName.Length > 0 Then
            colCurrSar.Caption = "السعر - " & savedCurrencyName
            colSum.Caption = "المجموع - " & savedCurrencyName
        End If

        FillGrid("", -1, False, FatoraGridRefreshMode.Full)
        XtraMessageBox.Show(Me, failure.Message, "تغيير عملة فاتورة الرخام", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Return False
    End Function

    Private Async Function SaveItemFromUserAsync() As Task
        ' If the counter does not move (for example 5 before and 5 after), no save completed and
        ' the buffered type-ahead is dropped; the in-flight flag is cleared even if the save
        ' throws.
        Dim roughCount = _completedNativeItemSaves
        _itemSaveInFlight = True
        Try
            Await SaveItemCoreAsync(True, False, Nothing)
        Finally
            _itemSaveInFlight = False
            If _completedNativeItemSaves = roughCount Then DiscardTypeAhead("discarded")
        End Try
    End Function

End Class
