' Drives the alerts-center form's actions on the focused alert. It enables the completion button
' for the focused reminder, opens the document or screen behind an alert by its action type, and
' can drop opened reminders from the in-memory alert table. It also prints the grid of the
' selected tab inside a report frame and cancels the pending grid fill when the form closes. Reads
' from grid rows go through the SafeString and SafeInt helpers, which return defaults instead of
' throwing. On load, the form prepares its filters, applies tab access and then awaits the first
' refresh, in that order.
Imports DevExpress.XtraEditors

Partial Public Class FrmSystemAlertsCenter
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Runs on every tab switch and focused-row change. The button shows only on the reminders tab.
    ''' It is enabled there only for a manufacturing review task, a personal reminder of the current
    ''' session, or a backdated cost replay reminder with a real ID.
    ''' </summary>
    Private Sub UpdateReviewAction(sender As Object, e As EventArgs) _
        Handles XtraTabControl1.SelectedPageChanged, GridViewReminders.FocusedRowChanged
        ' Exits while any of the three controls is still unassigned, because the handler can fire
        ' before all of them exist.
        If BtnCompleteReview Is Nothing OrElse GridViewReminders Is Nothing OrElse XtraTabControl1 Is Nothing Then Exit Sub

        BtnCompleteReview.Visible = XtraTabControl1.SelectedTabPage Is TabReminders
        Dim row = GridViewReminders.GetFocusedDataRow
        Dim reviewTask = row IsNot Nothing AndAlso SafeString(row, "ActionType", "") = "mfgreview"
        ' A personal reminder counts only if its ID is neither empty nor "0" and its context key
        ' starts with the session cache key plus "|". The check is ordinal. With cache key "A",
        ' the key "A|7" matches but "AB|7" does not.
        Dim personal = row IsNot Nothing AndAlso SafeString(row, "PersonalReminderID", "") <> "" AndAlso SafeString(row, "PersonalReminderID", "") <> "0" AndAlso SafeString(row, "PersonalContextKey", "").StartsWith(VelratoSessionContext.Current.CacheKey & "|", System.StringComparison.Ordinal)
        Dim backdatedCostReplay = row IsNot Nothing AndAlso SafeString(row, "CategoryKey", "") = "BackdatedCostReplay" AndAlso SafeString(row, "BackdatedReminderID", "") <> "" AndAlso SafeString(row, "BackdatedReminderID", "") <> "0"
        ' Only the caption depends on the kind of reminder; the tooltip and the enabling rule
        ' below are shared by all three kinds.
        BtnCompleteReview.Text = If(reviewTask, "تمت مراجعة الطلب", "تم")
        BtnCompleteReview.ToolTip = "إنجاز التذكير للمستلم الحالي فقط، دون اعتماد أو تعديل المستند"
        ' Enabled implies visible, so the button is never active on another tab.
        BtnCompleteReview.Enabled = BtnCompleteReview.Visible AndAlso (reviewTask OrElse personal OrElse backdatedCostReplay)
    End Sub
    ''' <summary>
    ''' Copies the Personal* columns into a reminder item, which is then compared with the stored
    ''' reminder and passed to the services. CLng throws on an empty or non-numeric ID, source or
    ''' sheet value; inside OpenFocusedAlert that exception reaches its Catch.
    ''' </summary>
    Private Function PersonalReminderWitness(row As DataRow) As VelratoReminderItem
        Return New VelratoReminderItem With {
            .ReminderID = CLng(SafeString(row, "PersonalReminderID", "")),
            .ContextKey = SafeString(row, "PersonalContextKey", ""),
            .SourceKind = SafeString(row, "PersonalSourceKind", ""),
            .SourceID = CLng(SafeString(row, "PersonalSourceID", "")),
            .SheetID = CLng(SafeString(row, "PersonalSheetID", "")),
            .ActionType = SafeString(row, "PersonalActionType", ""),
            .SourceStamp = SafeString(row, "PersonalSourceStamp", ""),
            .OccurrenceToken = SafeString(row, "PersonalOccurrenceToken", "")
        }
    End Function
    ''' <summary>
    ''' Falls back to the summary tab when the page is Nothing or is not among the tab control's
    ''' pages.
    ''' </summary>
    Private Sub SelectTabPageIfVisible(tabPage As DevExpress.XtraTab.XtraTabPage)
        If tabPage Is Nothing OrElse Not XtraTabControl1.TabPages.Contains(tabPage) Then
            XtraTabControl1.SelectedTabPage = TabSummary
            Return
        End If
        XtraTabControl1.SelectedTabPage = tabPage
    End Sub

    ''' <summary>
    ''' Dispatches on the lowercased ActionType of the row. Personal reminders return early, and the
    ''' document kinds below set openedDocumentReminder so that the opening is recorded after the
    ''' Select. Any exception, including the concurrency one, ends in the error dialog at the
    ''' bottom.
    ''' </summary>
    Private Sub OpenFocusedAlert(row As DataRow)
        If row Is Nothing Then Exit Sub
        Try
            Dim actionType = SafeString(row, "ActionType", "").ToLowerInvariant
            Dim sheetId = SafeInt(row, "SheetID", 0)
            Dim documentId = SafeInt(row, "DocumentID", 0)
            Dim openedDocumentReminder = False
            Select Case actionType
                Case "personalreminder"
                    ' A reminder whose context key is not the current one is ignored silently.
                    If Not SilaReminderService.IsCurrentContext(OBJ.SQLconn.ConnectionString, SafeString(row, "PersonalContextKey", "")) Then Exit Sub
                    Dim personalReminderId As Long
                    ' The ID must parse as a Long and be positive; "0", "" or "abc" all exit here.
                    If Not Long.TryParse(SafeString(row, "PersonalReminderID", ""), personalReminderId) OrElse personalReminderId <= 0 Then Exit Sub
                    Dim witness = PersonalReminderWitness(row)
                    Dim personal = SilaReminderService.ReadPersonalItem(OBJ.SQLconn.ConnectionString, personalReminderId)
                    ' The occurrence token is read fresh from the database and compared with the
                    ' one held by the grid row. A mismatch means the reminder changed after the
                    ' center loaded, so the code throws instead of opening stale data.
                    If personal.OccurrenceToken <> witness.OccurrenceToken Then
                        Throw New DBConcurrencyException("تغير التذكير؛ أعد تحميل المركز قبل فتحه.")
                    End If
                    Dim form As Form = Nothing
                    ' Branches on the stored reminder's ActionType, not the row's, so the form
                    ' opened matches the database state just read.
                    Select Case personal.ActionType.ToLowerInvariant
                        Case "invoice"
                            form = New FrmFatora With {.DocumentType_Sheet = personal.SheetID, .SelectedFatoraID = personal.SourceID, .MinimizeBox = False}
                        Case "receipt"
                            form = New FrmEsal With {.DocumentType_Sheet = personal.SheetID, .SelectedEsalID = personal.SourceID, .MinimizeBox = False}
                        Case "journal"
                            form = New FrmQaidMaly With {.DocumentType_Sheet = personal.SheetID, .SelectedQaidID = personal.SourceID, .ReminderTarget = personal, .MinimizeBox = False}
                        Case "financialtxn"
                            form = New FrmFinancialVoucher With {.DocumentType_Sheet = personal.SheetID, .SelectedFinancialTxnID = personal.SourceID, .ReminderTarget = personal, .MinimizeBox = False}
                        Case "workorder"
                            form = New FrmGarmetraAmal With {.SelectedGarmetraAmal = personal.SourceID}
                        Case "storeorder"
                            ' Store orders are handled entirely by OpenNotice with the row's
                            ' witness. The row is marked read only when that call returns True,
                            ' and the MarkRead call further down is never reached for them.
                            If SilaStoreOrderNotifications.OpenNotice(Me, witness) Then row("RecipientRead") = "مقروء"
                            Exit Sub
                        Case "operation"
                            form = New FrmOperationSchedule With {.ReminderTarget = personal, .MinimizeBox = False}
                        Case "crm"
                            ' The CRM editor kind is picked from SourceKind. CrmActivity and
                            ' CrmAssigned give "Activity", CrmDealStale gives "Deal", and anything
                            ' else gives "Case".
                            form = New FrmCrmEditor(SilaCrmDesktop.CreateService(), If(personal.SourceKind = "CrmActivity" OrElse personal.SourceKind = "CrmAssigned", "Activity", If(personal.SourceKind = "CrmDealStale", "Deal", "Case")), personal.SourceID, 0, 0, 0, 0)
                        Case Else
                            ' No form is created here, so nothing below marks the reminder read;
                            ' it stays pending until completed.
                            XtraMessageBox.Show(Me, "راجع الموعد من جدول العمليات. يبقى التذكير محفوظًا حتى اختيار «تم».", "التذكير", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End Select
                    If form IsNot Nothing Then
                        If TypeOf form Is FrmQaidMaly Then
                            ' The handler is attached before Show so that any acknowledgement
                            ' raised by the form updates the row. The IsDisposed check covers an
                            ' acknowledgement that arrives after the center has closed.
                            AddHandler CType(form, FrmQaidMaly).ReminderReadAcknowledged,
                                Sub()
                                    If Not IsDisposed Then row("RecipientRead") = "مقروء"
                                End Sub
                        End If
                        If TypeOf form Is FrmFinancialVoucher Then
                            AddHandler CType(form, FrmFinancialVoucher).ReminderReadAcknowledged,
                                Sub()
                                    If Not IsDisposed Then row("RecipientRead") = "مقروء"
                                End Sub
                        End If
                        form.Show(Me)
                        ' Operation, journal and financial-transaction forms record the read
                        ' themselves, so the row is updated from their ReminderReadRecorded flag.
                        ' All other forms are marked read here through MarkRead with the witness.
                        If personal.ActionType = "operation" Then
                            If CType(form, FrmOperationSchedule).ReminderReadRecorded Then row("RecipientRead") = "مقروء"
                        ElseIf personal.ActionType = "journal" Then
                            If CType(form, FrmQaidMaly).ReminderReadRecorded Then row("RecipientRead") = "مقروء"
                        ElseIf personal.ActionType = "financialtxn" Then
                            If CType(form, FrmFinancialVoucher).ReminderReadRecorded Then row("RecipientRead") = "مقروء"
                        ElseIf SilaReminderService.MarkRead(OBJ.SQLconn.ConnectionString, witness) Then
                            row("RecipientRead") = "مقروء"
                        End If
                    End If
                    ' Returns before the openedDocumentReminder step, which applies only to the
                    ' document kinds below.
                    Exit Sub

                Case "mfgreview"
                    ' Loads the review task by ReviewReminderID and opens its invoice. CLng throws
                    ' on an empty ID, which the Catch reports.
                    Dim item = SilaManufacturingReviewService.ReadTask(OBJ.SQLconn.ConnectionString, CLng(SafeString(row, "ReviewReminderID", "")), False)
                    Dim form As New FrmFatora With {
                        .DocumentType_Sheet = item.SheetID,
                        .SelectedFatoraID = item.FatoraID,
                        .MinimizeBox = False
                    }
                    form.Show(Me)

                Case "invoice"
                    ' Document kinds need both a positive sheet ID and a positive document ID;
                    ' otherwise nothing opens and nothing is recorded.
                    If sheetId <= 0 OrElse documentId <= 0 Then Exit Sub
                    Dim form As New FrmFatora With {
                        .DocumentType_Sheet = sheetId,
                        .SelectedFatoraID = documentId,
                        .MinimizeBox = False
                    }
                    form.Show(Me)
                    ' Only invoice, receipt, journal, financialtxn and workorder set this flag.
                    ' calendarinvoice opens the same invoice form without recording an opening.
                    openedDocumentReminder = True

                Case "calendarinvoice"
                    If sheetId <= 0 OrElse documentId <= 0 Then Exit Sub
                    Dim form As New FrmFatora With {
                        .DocumentType_Sheet = sheetId,
                        .SelectedFatoraID = documentId,
                        .MinimizeBox = False
                    }
                    form.Show(Me)

                Case "receipt"
                    If sheetId <= 0 OrElse documentId <= 0 Then Exit Sub
                    Dim form As New FrmEsal With {
                        .DocumentType_Sheet = sheetId,
                        .SelectedEsalID = documentId,
                        .MinimizeBox = False
                    }
                    form.Show(Me)
                    openedDocumentReminder = True

                Case "journal"
                    If sheetId <= 0 OrElse documentId <= 0 Then Exit Sub
                    Dim form As New FrmQaidMaly With {
                        .DocumentType_Sheet = sheetId,
                        .SelectedQaidMalyID = documentId,
                        .MinimizeBox = False
                    }
                    form.Show(Me)
                    openedDocumentReminder = True

                Case "financialtxn"
                    If sheetId <= 0 OrElse documentId <= 0 Then Exit Sub
                    ' Opens through the voucher form's own shared entry point, which takes the
                    ' owner and both IDs.
                    FrmFinancialVoucher.OpenFromAnywhere(Me, sheetId, documentId)
                    openedDocumentReminder = True

                Case "account"
                    Dim treeId = SafeInt(row, "TreeID", 0)
                    If treeId <= 0 Then Exit Sub
                    Dim form As New FrmTreeHaraka With {.SelectedTreeID = treeId}
                    form.Show(Me)

                Case "itemcard"
                    Dim itemId = SafeInt(row, "ItemID", 0)
                    If itemId <= 0 Then Exit Sub
                    Dim form As New FrmItem With {.SelectedItemID = itemId}
                    form.Show(Me)

                Case "itemmovement"
                    Dim itemId = SafeInt(row, "ItemID", 0)
                    If itemId <= 0 Then Exit Sub
                    Dim form As New FrmMakhzonHaraka With {.SelectedItemID = itemId}
                    form.Show(Me)

                Case "workorder"
                    Dim garmetraAmalId = SafeInt(row, "GarmetraAmalID", 0)
                    If garmetraAmalId <= 0 Then Exit Sub
                    Dim form As New FrmGarmetraAmal With {.SelectedGarmetraAmal = garmetraAmalId}
                    form.Show(Me)
                    openedDocumentReminder = True

                Case "syncrequest"
                    Dim requestKey As Guid
                    ' ActionKey must parse as a Guid; any other text exits without a message.
                    If Not Guid.TryParse(SafeString(row, "ActionKey", ""), requestKey) Then Exit Sub
                    Dim syncFrm As New FrmSilaSyncCenter With {.PreselectRequestID = requestKey}
                    VelratoFormPlacement.CenterOnOwner(syncFrm, Me, False)
                    syncFrm.Show(Me)

                Case "shiftanalysis"
                    Dim shiftFrm As New FrmShiftAnalysis
                    ' Prefers the open shift. When that lookup returns 0, the last shift is shown
                    ' instead.
                    shiftFrm.SelectedShiftID = SilaShiftService.GetOpenShiftID(-1)
                    If shiftFrm.SelectedShiftID = 0 Then shiftFrm.SelectedShiftID = SilaShiftService.GetLastShiftID(-1)
                    shiftFrm.Show(Me)

                Case Else
                    ' The message is shown without an owner, unlike the personal-reminder message,
                    ' which passes Me.
                    XtraMessageBox.Show("لا يوجد مستند مباشر لهذا التنبيه.", "مركز التنبيهات", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Select

            If openedDocumentReminder Then
                ' Records the opening with the lowercased action type, the sheet and document IDs,
                ' and the row's GarmetraAmalID. The work-order ID is 0 when the row has none.
                TelvaBexAlertCenterService.MarkReminderOpened(actionType, sheetId, documentId, SafeInt(row, "GarmetraAmalID", 0))
            End If
        Catch ex As Exception
            ' All failures, including the stale-reminder concurrency exception, are shown with
            ' their message and this method name as the context.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSystemAlertsCenter.OpenFocusedAlert", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ''' <summary>
    ''' Removes matching reminder rows from the in-memory alert table. A row matches on DomainKey
    ''' and ActionType (both case-insensitive), an exact SheetID, and then the document or
    ''' work-order rule below. Filters are reapplied only if at least one row was removed.
    ''' </summary>
    Private Sub RemoveOpenedReminderFromMemory(actionType As String, sheetId As Integer, documentId As Integer, garmetraAmalId As Integer)
        If _allAlerts Is Nothing Then Exit Sub
        Dim changed = False
        ' Iterates backwards so that RemoveAt does not shift rows that have not yet been visited.
        For i = _allAlerts.Rows.Count - 1 To 0 Step -1
            Dim row = _allAlerts.Rows(i)
            If Not String.Equals(SafeString(row, "DomainKey", ""), DomainReminders, System.StringComparison.OrdinalIgnoreCase) Then Continue For
            If Not String.Equals(SafeString(row, "ActionType", ""), actionType, System.StringComparison.OrdinalIgnoreCase) Then Continue For
            If SafeInt(row, "SheetID", 0) <> sheetId Then Continue For
            Dim match = SafeInt(row, "DocumentID", 0) = documentId
            ' A work-order ID widens the match. With documentId 0 and garmetraAmalId 57, a row with
            ' GarmetraAmalID 57 is removed whatever its DocumentID. Any row whose DocumentID is 0 also
            ' matches.
            If garmetraAmalId > 0 Then match = match OrElse SafeInt(row, "GarmetraAmalID", 0) = garmetraAmalId
            If Not match Then Continue For
            _allAlerts.Rows.RemoveAt(i)
            changed = True
        Next
        If changed Then ApplyFilters()
    End Sub

    ''' <summary>
    ''' Header data for printing: the form title, the user, the current time and the company, which
    ''' may be Nothing. It adds the selected tab's caption plus both date editors' displayed text as
    ''' filter lines.
    ''' </summary>
    Private Function BuildPrintFrame(company As VelratoReportFrameCompany) As VelratoReportFrameInfo
        Dim info As New VelratoReportFrameInfo With {
            .Title = Me.Text,
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now,
            .Company = company
        }
        If XtraTabControl1.SelectedTabPage IsNot Nothing Then
            info.FilterLines.Add("التبويب: " & XtraTabControl1.SelectedTabPage.Text)
        End If
        info.FilterLines.Add("من تاريخ: " & FromDate.Text)
        info.FilterLines.Add("إلى تاريخ: " & ToDate.Text)
        Return info
    End Function

    ''' <summary>
    ''' Every call creates a new PrintingSystem that owns the returned link. The caller must dispose
    ''' both, as BtnPrint_Click does. Right-to-left preparation runs before the frame is applied.
    ''' </summary>
    Friend Function BuildPrintLink(grid As DevExpress.XtraGrid.GridControl, Optional company As VelratoReportFrameCompany = Nothing) As DevExpress.XtraPrinting.PrintableComponentLink
        Dim ps As New DevExpress.XtraPrinting.PrintingSystem()
        Dim l As New DevExpress.XtraPrinting.PrintableComponentLink(ps)
        ps.Links.Add(l)
        l.Component = grid
        SilaGridPrint.PrepareRightToLeft(l)
        l.RightToLeftLayout = True
        VelratoReportFrame.Apply(l, BuildPrintFrame(company))
        ps.ExportOptions.PrintPreview.DefaultFileName = Me.Text
        Return l
    End Function

    Private Sub BtnPrint_Click(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Dim g = CurrentGridControl()
        If g Is Nothing Then Exit Sub

        ' Builds the document, shows it modally in the shared report form, then detaches it. The
        ' viewer then no longer refers to a link that is about to be disposed.
        Dim link = BuildPrintLink(g)
        link.CreateDocument()
        FrmReport.docViewer.DocumentSource = link
        FrmReport.docViewer.Refresh()
        FrmReport.DocumentTitel = Me.Text
        FrmReport.DocumentNo = ""
        FrmReport.HesabNum = ""
        FrmReport.reciver_number = ""
        FrmReport.ShowDialog()
        FrmReport.docViewer.DocumentSource = Nothing
        ' The printing system is captured before the link is disposed, so that it can still be
        ' disposed afterwards.
        Dim printingSystem = link.PrintingSystem
        link.Dispose()
        If printingSystem IsNot Nothing Then printingSystem.Dispose()

        ' A failure to write the user history is ignored, so the print itself is not reported as
        ' failed.
        Try
            SetUserHistory(0, 0, "طباعة تقرير", "طباعة [ " & Me.Text & " ] عند الساعة: " & CStr(Now) & " ")
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Maps the selected tab to its grid. Any other tab yields Nothing, and printing then does
    ''' nothing.
    ''' </summary>
    Private Function CurrentGridControl() As DevExpress.XtraGrid.GridControl
        If XtraTabControl1.SelectedTabPage Is TabSummary Then Return GridSummary
        If XtraTabControl1.SelectedTabPage Is TabSystem Then Return GridSystem
        If XtraTabControl1.SelectedTabPage Is TabReminders Then Return GridReminders
        If XtraTabControl1.SelectedTabPage Is TabDocuments Then Return GridDocuments
        If XtraTabControl1.SelectedTabPage Is TabInventory Then Return GridInventory
        If XtraTabControl1.SelectedTabPage Is TabAccounting Then Return GridAccounting
        If XtraTabControl1.SelectedTabPage Is TabDataQuality Then Return GridDataQuality
        If XtraTabControl1.SelectedTabPage Is TabWorkOrders Then Return GridWorkOrders
        If XtraTabControl1.SelectedTabPage Is TabShiftsRooms Then Return GridShiftsRooms
        If XtraTabControl1.SelectedTabPage Is TabRooms Then Return GridRooms
        Return Nothing
    End Function
    Private Sub FrmSystemAlertsCenter_FormClosing(sender As Object, e As FormClosingEventArgs) _
        Handles Me.FormClosing
        ' Cancels any fill still running before the form goes away. The field is cleared after
        ' Dispose so that later checks see no pending fill.
        If _fillGridCts IsNot Nothing Then
            _fillGridCts.Cancel()
            _fillGridCts.Dispose()
            _fillGridCts = Nothing
        End If
    End Sub
#Region " Helpers: Safe reading from DataRow "
    ''' <summary>
    ''' Returns the default for a Nothing row, a missing column, DBNull or any read error; otherwise
    ''' it returns the text trimmed, so " 12 " gives "12".
    ''' </summary>
    Private Function SafeString(row As DataRow, columnName As String, Optional defaultValue As String = "") As String
        Try
            If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then Return defaultValue
            If row(columnName) Is DBNull.Value Then Return defaultValue
            Return Convert.ToString(row(columnName)).Trim
        Catch
            Return defaultValue
        End Try
    End Function
    ''' <summary>
    ''' Parses as Decimal in the current culture and then truncates toward zero, so "12.9" gives 12
    ''' and "-3.7" gives -3. Non-numeric text, or a value outside the Integer range whose conversion
    ''' throws, returns the default.
    ''' </summary>
    Private Function SafeInt(row As DataRow, columnName As String, Optional defaultValue As Integer = 0) As Integer
        Try
            If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) Then Return defaultValue
            If row(columnName) Is DBNull.Value Then Return defaultValue
            Dim value As Decimal
            If Decimal.TryParse(Convert.ToString(row(columnName)), value) Then Return Convert.ToInt32(Math.Truncate(value))
        Catch
        End Try
        Return defaultValue
    End Function
#End Region

    ''' <summary>
    ''' Filters and tab access are set up before the first refresh is awaited.
    ''' </summary>
    Private Async Sub FrmSystemAlertsCenter_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        PrepareFilters()
        ApplyTabAccess()
        Await RefreshAlertsAsync(False)
    End Sub

End Class
