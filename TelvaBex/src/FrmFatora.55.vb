' Handles the invoice form's events for the price-type selector, the three document date fields,
' the device-data print and save buttons, and the deleted-document label. Most handlers end by
' writing an audit entry through SetUserHistory, keyed by DocumentType_Sheet and the current
' FatoraID. Changing the price type can reprice every grid line. Each line's price comes from
' item, unit and currency tables, is written to CurrSar, adjusted by
' ApplyLinePriceMarkupAndRounding, and pushed to the line through SetSar. The grid and invoice
' totals are then rebuilt.
Imports DevExpress.XtraEditors

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub FatoraSarType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles FatoraSarType.SelectedIndexChanged
        ' Index 3 is the cost-price option; a user whose BarItem permission is 0 is pushed back to
        ' index 0 before any logging or repricing happens.
        If FatoraSarType.SelectedIndex = 3 AndAlso Not IsNothing(UserDr) Then
            If UserDr("BarItem") = 0 Then FatoraSarType.SelectedIndex = 0
        End If
        ' IsProgrammaticUpdate keeps code-driven selection changes out of the history log, and a
        ' zero FatoraID means the invoice has not been saved yet, so there is nothing to log
        ' against.
        If Not IsProgrammaticUpdate Then
            If OBJ.ToDec(FatoraID.Text) <> 0 Then
                If FatoraSarType.Text.Trim <> "" Then
                    ''------Start Call Set------------------------------------
                    Dim SetHis$ = "تغيير نوع الإدخال في [ " & Me.LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]  إلى: [ " & FatoraSarType.Text & " ]  عند الساعة: " & Now & " "
                    SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تغيير نوع الإدخال", SetHis)
                    ''####### End Call ######################################
                End If
            End If
        End If

        ' Repricing is skipped entirely for form types 2, 4 and 6 and for an empty grid.
        If FormType_Number <> 2 And FormType_Number <> 4 And FormType_Number <> 6 Then
            If GridView1.RowCount <> 0 Then
                If Not IsNothing(FatoraSarType.SelectedIndex) Then
                    If FatoraSarType.SelectedIndex >= 0 Then
                        If XtraMessageBox.Show("هـل تريد تغيير اسعار البيع في الفاتورة إلى [ " & FatoraSarType.Text & " ] ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                            If Not IsNothing(UserDr) Then
                                ' The ChangeSarPay check comes after the user confirms but before
                                ' the wait form opens, so leaving here needs no cleanup.
                                If UserDr("ChangeSarPay") = 0 Then
                                    XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    Exit Sub
                                End If
                            End If
                            ' Failures to show or close the wait form are swallowed so they cannot
                            ' stop the repricing.
                            Try
                                DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm()
                            Catch
                            End Try
                            ' The focused line's ID is captured before the loop so FillGrid can
                            ' refocus that line after the grid is reloaded.
                            Dim IDNumber As Object = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colIDNumber))
                            For i = 0 To GridView1.RowCount - 1
                                Dim IDNumber1 As Object = OBJ.ToDec(GridView1.GetRowCellDisplayText(i, colIDNumber))
                                ' Lines that IsMarbleServiceLine accepts keep their current price.
                                If IsMarbleServiceLine(IDNumber1) Then
                                    Continue For
                                End If
                                Dim ItemIDRow As Object = OBJ.ToDec(GridView1.GetRowCellDisplayText(i, colItemID))
                                Dim ItemUnitKmia As Object = OBJ.ToDec(GridView1.GetRowCellValue(i, colUnitKmia))
                                Dim ItemSar1 As Object = OBJ.ToDec(GridView1.GetRowCellDisplayText(i, colUnitSar))
                                ' Forcing a zero exchange rate to 1 keeps the divisions below from
                                ' dividing by zero; this also changes the form's CurrSarf field.
                                If OBJ.ToDec(CurrSarf.Text) = 0 Then CurrSarf.Text = 1
                                Dim DiscountRate = 0.0#
                                Dim ItemUnityIDRow As Object = OBJ.ToDec(GridView1.GetRowCellValue(i, colUnitID))
                                ' The query returns each price twice, once multiplied by the item
                                ' currency's rate and once in the item's own currency (the Curr*
                                ' columns). Because the currency table is LEFT JOINed, an item
                                ' with no matching currency row gets nulls in the converted
                                ' columns.
                                Dim Str As String = "SELECT " &
                                        "a.ItemCurrID, " &
                                        "a.ItemCost, " &
                                        "(c.UnitSar * d.CurrSarf) AS UnitSar ," &
                                        "(a.ItemSar * d.CurrSarf) AS ItemSar ," &
                                        "(a.ItemSarJ * d.CurrSarf) AS ItemSarJ ," &
                                        "(a.ItemSarJJ * d.CurrSarf) AS ItemSarJJ ," &
                                        "(c.UnitSar) AS CurrUnitSar ," &
                                        "(a.ItemSar) AS CurrItemSar ," &
                                        "(a.ItemSarJ) AS CurrItemSarJ ," &
                                        "(a.ItemSarJJ) AS CurrItemSarJJ " &
                                        "FROM TblItem a " &
                                        "JOIN TblUnity c On ( a.ItemID=c.ItemID ) " &
                                        "LEFT JOIN TblCurrency d ON a.ItemCurrID = d.CurrID " &
                                        "WHERE a.ItemID=" & ItemIDRow & " AND c.UnitID=" & ItemUnityIDRow
                                Dim DTC = OBJ.GetDataTable(Str)
                                If Not IsNothing(DTC) Then
                                    If DTC.Rows.Count <> 0 Then
                                        Dim Dr = DTC.Rows(0)
                                        Dim isReturnSale As Boolean = False
                                        ' Despite its name, isReturnSale is only true when the
                                        ' item's currency equals the invoice currency; in that
                                        ' case the unconverted Curr* prices are used as they are.
                                        If OBJ.ToDec(Dr("ItemCurrID")) = OBJ.ToDec(CurrID.Text) Then
                                            isReturnSale = True
                                        End If
                                        ' Index 4 first tries the last sale price for this item,
                                        ' tree and currency, passing the current invoice and
                                        ' document type to the lookup. That price is multiplied by
                                        ' the unit quantity. If no price is found, the code falls
                                        ' back to the same unit price as the default branch.
                                        If FatoraSarType.SelectedIndex = 4 Then
                                            Dim lastPrice As Decimal? = VelratoFatoraLastSalePrice.TryGetLastSaleUnitPrice(OBJ.SQLconn.ConnectionString, CLng(OBJ.ToDec(ItemIDRow)), CLng(OBJ.ToDec(TreeID.Text)), CLng(OBJ.ToDec(CurrID.Text)), CLng(OBJ.ToDec(FatoraID.Text)), CLng(OBJ.ToDec(DocumentType.Text)))
                                            If lastPrice.HasValue Then
                                                CurrSar.Text = OBJ.ToDec(OBJ.ToDec(lastPrice.Value) * OBJ.ToDec(ItemUnitKmia), "n6")
                                            ElseIf Not isReturnSale Then
                                                CurrSar.Text = OBJ.ToDec(OBJ.ToDec(Dr("UnitSar")) / OBJ.ToDec(CurrSarf.Text), "n3")
                                            Else
                                                CurrSar.Text = OBJ.ToDec(Dr("CurrUnitSar"))
                                            End If
                                        ElseIf FatoraSarType.SelectedIndex = 3 Then
                                            ' Cost is always converted and scaled by unit
                                            ' quantity, with no same-currency shortcut. For
                                            ' example, ItemCost 30 at invoice rate 3 with unit
                                            ' quantity 4 gives (30 / 3) * 4 = 40.
                                            CurrSar.Text = OBJ.ToDec((OBJ.ToDec(Dr("ItemCost")) / OBJ.ToDec(CurrSarf.Text)) * OBJ.ToDec(ItemUnitKmia), "n6")
                                        ElseIf FatoraSarType.SelectedIndex = 2 Then
                                            If Not isReturnSale Then
                                                ' Example: ItemSarJJ 10 at item rate 2 gives 20 from
                                                ' the query. At invoice rate 4 that becomes 20 / 4 =
                                                ' 5, and times unit quantity 12 it is 60. In the
                                                ' same-currency branch, 10 * 12 = 120.
                                                CurrSar.Text = OBJ.ToDec((OBJ.ToDec(Dr("ItemSarJJ")) / OBJ.ToDec(CurrSarf.Text)) * OBJ.ToDec(ItemUnitKmia), "n6")
                                            Else
                                                CurrSar.Text = OBJ.ToDec((OBJ.ToDec(Dr("CurrItemSarJJ")) * OBJ.ToDec(ItemUnitKmia)), "n6")
                                            End If
                                        ElseIf FatoraSarType.SelectedIndex = 1 Then
                                            If Not isReturnSale Then
                                                CurrSar.Text = OBJ.ToDec((OBJ.ToDec(Dr("ItemSarJ")) / OBJ.ToDec(CurrSarf.Text)) * OBJ.ToDec(ItemUnitKmia), "n6")
                                            Else
                                                CurrSar.Text = OBJ.ToDec((OBJ.ToDec(Dr("CurrItemSarJ")) * OBJ.ToDec(ItemUnitKmia)), "n6")
                                            End If
                                        Else
                                            ' UnitSar is already priced per unit, so the default
                                            ' branch does not multiply by unit quantity and rounds
                                            ' to n3, whereas the branches above round to n6.
                                            If Not isReturnSale Then
                                                CurrSar.Text = OBJ.ToDec(OBJ.ToDec(Dr("UnitSar")) / OBJ.ToDec(CurrSarf.Text), "n3")
                                            Else
                                                CurrSar.Text = OBJ.ToDec(Dr("CurrUnitSar"))
                                            End If
                                        End If
                                        ' Markup and rounding act on CurrSar, so the value read
                                        ' back into DiscountRate is the final adjusted unit price
                                        ' that SetSar applies to this line.
                                        ApplyLinePriceMarkupAndRounding()
                                        DiscountRate = OBJ.ToDec(CurrSar.Text)
                                        SetSar(IDNumber1, DiscountRate, 0, True, True, False, False, Nothing)
                                    End If
                                End If
                            Next
                            ' Grid-wide refresh work is done once after the loop rather than per
                            ' line. Item details are cleared, the grid is reloaded around the
                            ' captured row, and then the invoice and the ItemNisba values are
                            ' recomputed.
                            ClearItemDetails(False)
                            FillGrid("", IDNumber, False, FatoraGridRefreshMode.Full)
                            EditTblFatora(1, True)
                            ApplyItemNisbaToFatora(0, "")
                            Try
                                DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm()
                            Catch
                            End Try
                            ''------Start Call Set------------------------------------
                            Dim SetHis$ = "تغيير الأسعار في [ " & Me.LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]  إلى: [ " & FatoraSarType.Text & " ]  عند الساعة: " & Now & " "
                            ' The price-change entry is written only after the user said Yes and
                            ' passed the permission check.
                            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تغيير أسعار الفاتورة", SetHis)
                            ''####### End Call ######################################
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The entry is written every time focus leaves the field with a saved invoice, whether or not
    ''' the date was edited.
    ''' </summary>
    Private Sub DocumentDate_Leave(sender As Object, e As EventArgs) Handles DocumentDate.Leave
        If OBJ.ToDec(FatoraID.Text) <> 0 And DocumentDate.Text.Trim() <> "" Then
            ''------Start Call Set------------------------------------
            Dim SetHis$ = "تغيير تاريخ [ " & Me.LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]  إلى: [ " & DocumentDate.Text & " ]  عند الساعة: " & Now & " "
            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تغيير تاريخ فاتورة", SetHis)
            ''####### End Call ######################################
        End If
    End Sub

    ''' <summary>
    ''' Same rule as the document date, for the delivery date field.
    ''' </summary>
    Private Sub DocumentDateTaslem_Leave(sender As Object, e As EventArgs) Handles DocumentDateTaslem.Leave
        If OBJ.ToDec(FatoraID.Text) <> 0 And DocumentDateTaslem.Text.Trim() <> "" Then
            ''------Start Call Set------------------------------------
            Dim SetHis$ = "تغيير تاريخ [ " & Me.LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]  إلى: [ " & DocumentDateTaslem.Text & " ]  عند الساعة: " & Now & " "
            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تغيير تاريخ التسليم", SetHis)
            ''####### End Call ######################################
        End If
    End Sub

    ''' <summary>
    ''' Same rule as the document date, for the payment date field.
    ''' </summary>
    Private Sub DocumentDateSadad_Leave(sender As Object, e As EventArgs) Handles DocumentDateSadad.Leave
        If OBJ.ToDec(FatoraID.Text) <> 0 And DocumentDateSadad.Text.Trim() <> "" Then
            ''------Start Call Set------------------------------------
            Dim SetHis$ = "تغيير تاريخ [ " & Me.LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]  إلى: [ " & DocumentDateSadad.Text & " ]  عند الساعة: " & Now & " "
            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تغيير تاريخ السداد", SetHis)
            ''####### End Call ######################################
        End If
    End Sub

    Private Sub DeletedDocumentLable_Click(sender As Object, e As EventArgs) Handles DeletedDocumentLable.Click
        ' SetFatoraBusy is called with the ID that is still on screen, before BtnNewFatore_Click
        ' resets the form to a new invoice.
        SetFatoraBusy(OBJ.ToDec(FatoraID.Text), 0, False)
        BtnNewFatore_Click(Nothing, Nothing)
    End Sub

    Private Sub BtnPrintDeviceData_Click(sender As Object, e As EventArgs) Handles BtnPrintDeviceData.Click
        Try
            Dim rptDeviceLable As New RptDeviceLable()
            Dim DeviceData = ""
            ' The label text is one line per field: invoice number, customer name, fix type, note
            ' and mobile. The fixer name appears in the history entry but not on the label.
            DeviceData = "فاتورة رقــ( " & FatoraID.Text & " )ــم" & vbNewLine & DeviceCustomerName.Text.Trim & vbNewLine & DeviceFixType.Text.Trim & vbNewLine & DeviceNote.Text.Trim & vbNewLine & DeviceCustomerMobile.Text.Trim
            rptDeviceLable.Parameters("DeviceData").Value = DeviceData.Trim
            rptDeviceLable.CreateDocument()
            FrmReport.docViewer.DocumentSource = rptDeviceLable
            FrmReport.docViewer.Refresh()
            ' ShowDialog blocks until the viewer closes, so the history entry is written after
            ' viewing. Any exception before that point skips the entry and goes to the
            ' error-details form instead.
            FrmReport.ShowDialog()
            ''------Start Call Set------------------------------------
            Dim SetHis$ = "طباعة بيانات الجهاز  في [ " & Me.LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]  كالتالي: [ " & DeviceCustomerName.Text.Trim() & " | " & DeviceCustomerMobile.Text.Trim & " | " & DeviceFixType.Text.Trim & " | " & DeviceFixerName.Text.Trim() & " | " & DeviceNote.Text.Trim() & " ]  عند الساعة:  " & Now & "  "
            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "طباعة بيانات جهاز", SetHis)
            ''####### End Call ######################################
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر تجهيز الطباعة. راجع المستند وإعدادات الطابعة ثم أعد المحاولة.", ex, "FrmFatora.BtnPrintDeviceData_Click", Me, "", "")
        End Try
    End Sub

    Private Sub BtnSaveDeviceData_Click(sender As Object, e As EventArgs) Handles BtnSaveDeviceData.Click
        ' The history entry needs a draft tool, a saved invoice and a successful draft save;
        ' otherwise nothing is logged.
        Dim Invoicetool = OpenInvoiceDraftTool()
        If Invoicetool IsNot Nothing AndAlso OBJ.ToDec(FatoraID.Text) <> 0 Then
            If SaveInvoiceDraftWithoutPosting() Then
                ''------Start Call Set------------------------------------
                Dim SetHis$ = "تعديل بيانات الجهاز  في [ " & Me.LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]  إلى: [ " & DeviceCustomerName.Text.Trim() & " | " & DeviceCustomerMobile.Text.Trim & " | " & DeviceFixType.Text.Trim & " | " & DeviceFixerName.Text.Trim() & " | " & DeviceNote.Text.Trim() & " ]  عند الساعة:  " & Now & "  "
                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text), "تعديل بيانات جهاز", SetHis)
                ''####### End Call ######################################
            End If
        End If
    End Sub

End Class
