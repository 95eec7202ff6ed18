' Toolbar buttons, keyboard shortcuts and a periodic refresh for the CRM follow-up form. Most
' button handlers pass a lambda to SafeRun, read the focused grid row, open a modal dialog for
' that row and then reload the affected list through LoadData, LoadCollections or RefreshCurrent.
' Due dates are read from rows as UTC, edited in local time and converted back to UTC before
' service.Save. RefreshTimer starts in OnShown and stops on close or after its first failed
' reload; each tick is skipped while a load is running, the form is hidden or focused, or a
' non-base tab is selected.
Imports DevExpress.XtraBars.Navigation
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraTab
Imports TelvaBex.VelratoCrmUi

Partial Public Class FrmCrmToday
    Inherits DevExpress.XtraEditors.XtraForm

    ' خدمة CRM المشتركة لكل عمليات الكتابة
    ' منع التحديث الدوري أثناء التحميل

    Private Sub BtnPrintRoute_Click(sender As Object, e As EventArgs) Handles BtnPrintRoute.Click
        ' The report uses whatever DataTable the route grid is bound to. A null source, a source
        ' that is not a DataTable, or an empty table only sets a status message and prints
        ' nothing.
        SafeRun(Sub()
                    ' تقرير زيارات المندوب = خطة يوم المتابعة المعتمدة
                    Dim dt = TryCast(RouteGrid.DataSource, DataTable)
                    If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                        StatusLabel.Text = "لا زيارات في هذا اليوم بعد."
                        Return
                    End If

                    ' A null or DBNull editor value falls back to today. The invariant culture
                    ' keeps the Gregorian calendar and a literal "/" separator even when the UI
                    ' culture is Arabic.
                    Dim day As Date = If(RouteDayEdit.EditValue Is Nothing OrElse IsDBNull(RouteDayEdit.EditValue), Date.Today,
                                         RouteDayEdit.DateTime.Date)

                    Dim report = RptCrmRepVisits.Build(dt, RouteUserName(),
                                                       day.ToString("yyyy/MM/dd",
                                                       Globalization.CultureInfo.InvariantCulture),
                                                       VelratoRfqPrintService.CompanyRow(0, OBJ.SQLconn.ConnectionString))
                    ' Pages are generated before the report is handed to the viewer, so the
                    ' preview opens with a complete document.
                    report.CreateDocument()
                    ' Using disposes the viewer form once its modal session ends; the status line
                    ' below is set only after the viewer has been closed.
                    Using frm As New FrmReport()
                        frm.docViewer.DocumentSource = report
                        frm.DocumentTitel = "تقرير زيارات المندوب — " & RouteUserName()
                        VelratoFormPlacement.CenterOnOwner(frm, Me, False)
                        frm.ShowDialog(Me)
                    End Using
                    StatusLabel.Text = "عُرض تقرير زيارات المندوب للطباعة."

                End Sub)
    End Sub

    Private Sub BtnReminder_Click(sender As Object, e As EventArgs) Handles BtnReminder.Click
        SafeRun(Sub()
                    Dim r As DataRow = FocusedRow()
                    ' A null TreeId becomes 0 and a null TreeName falls back to PartyName, so the
                    ' reminder dialog always gets a name to show.
                    Dim trId As Long = If(IsDBNull(r("TreeId")), 0L, CLng(r("TreeId")))
                    Dim trName As String = If(IsDBNull(r("TreeName")), CStr(r("PartyName")), CStr(r("TreeName")))
                    Using f As New FrmCrmCollectionReminder(service, CLng(r("CrmPartyId")),
                                                            CStr(r("PartyName")), trId, trName,
                                                            CDec(r("Balance")),
                                                            If(IsDBNull(r("CurrName")), "", CStr(r("CurrName"))))
                        VelratoFormPlacement.CenterOnOwner(f, Me, False)
                        f.ShowDialog(Me)
                    End Using
                    ' Collections are reloaded whatever the reminder dialog returned, because its
                    ' result is not checked.
                    LoadCollections()
                End Sub)
    End Sub

    Private Sub BtnDone_Click(sender As Object, e As EventArgs) Handles BtnDone.Click
        SafeRun(Sub()
                    Dim r = FocusedRow()
                    ' The editor opens on the focused activity's ID with the remaining ids set to
                    ' 0. Its dialog result is ignored, so LoadData runs even after a cancel.
                    Using f As New FrmCrmEditor(service, "Activity", CLng(r("ID")), 0L, 0L, 0L, 0L)
                        f.ShowDialog(Me)
                    End Using
                    LoadData()
                End Sub)
    End Sub

    Private Sub BtnPostpone_Click(sender As Object, e As EventArgs) Handles BtnPostpone.Click
        SafeRun(Sub()
                    Dim r As DataRow = FocusedRow()
                    Dim newLocal As Date = Nothing
                    Dim reason As String = ""
                    ' The stored value is tagged as UTC without being shifted, then converted to
                    ' local time. For example, 09:00 stored on a UTC+3 machine is shown as 12:00.
                    Dim curLocal As Date = Date.SpecifyKind(CDate(r("DueDate")),
                                                            DateTimeKind.Utc).ToLocalTime()
                    ' AskPostpone returns False on cancel and leaves the row untouched. It throws
                    ' ArgumentException when the date or reason is missing, which exits this
                    ' lambda before Save.
                    If AskPostpone(curLocal, newLocal, reason) Then
                        ' Only DueDate and ChangeReason are sent, together with the RowVersion
                        ' bytes read with the row. newLocal has no DateTimeKind, so
                        ' ToUniversalTime treats it as local: 12:00 on a UTC+3 machine is saved as
                        ' 09:00.
                        service.Save("Activity", CLng(r("ID")), CType(r("RowVersion"), Byte()),
                            New Dictionary(Of String, Object) From {
                                {"DueDate", newLocal.ToUniversalTime()},
                                {"ChangeReason", reason}}, Nothing)
                        LoadData()
                        ' The status line shows the new time in local time, the same time the user
                        ' picked.
                        StatusLabel.Text = "أُجّلت المتابعة إلى " &
                            newLocal.ToString("yyyy/MM/dd HH:mm") & " مع توثيق السبب."
                    End If
                End Sub)
    End Sub

    Private Sub BtnWhatsApp_Click(sender As Object, e As EventArgs) Handles BtnWhatsApp.Click
        SafeRun(Sub()
                    Dim r = FocusedRow()
                    ' نمرّر CrmPartyId مباشرة، لا PartyId
                    Using f As New FrmCrmCompose(service, "Party", RowCrmPartyId(r))
                        f.ShowDialog(Me)
                    End Using
                    ' The status text is set whatever the compose dialog returned.
                    StatusLabel.Text = "حُدّث سجل رسائل واتساب للعميل."
                End Sub)
    End Sub

    Private Sub BtnOpenFile_Click(sender As Object, e As EventArgs) Handles BtnOpenFile.Click
        SafeRun(Sub() OpenCustomerFile(FocusedRow()))
    End Sub

    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        SafeRun(Sub() NewRecord("Activity"))
    End Sub

    Private Sub BtnAssign_Click(sender As Object, e As EventArgs) Handles BtnAssign.Click
        SafeRun(Sub()
                    Dim partyIds As New List(Of Long)()
                    Dim noNextId As Long = 0
                    ' Unlike the other handlers, this one reads the active view's focused row
                    ' directly and accepts having none. In that case partyIds stays empty,
                    ' noNextId stays 0, and the assign dialog still opens.
                    Dim r = CType(ActiveView(), ColumnView).GetFocusedDataRow()
                    If r IsNot Nothing Then
                        If Tabs.SelectedTabPage Is NoNextPage Then
                            ' «بدون متابعة»: ID هو رمز السطر، وPartyId هو العميل.
                            noNextId = CLng(r("ID"))
                            partyIds.Add(CLng(r("PartyId")))
                        Else
                            ' On every other tab the customer id comes from RowCrmPartyId, not
                            ' from the PartyId column.
                            partyIds.Add(RowCrmPartyId(r))
                        End If
                    End If
                    Using f As New FrmCrmAssign(service, partyIds, noNextId, 0L, "")
                        VelratoFormPlacement.CenterOnOwner(f, Me, False)
                        f.ShowDialog(Me)
                    End Using
                    LoadData()
                End Sub)
    End Sub

    Private Sub BtnDeals_Click(sender As Object, e As EventArgs) Handles BtnDeals.Click
        SafeRun(Sub()
                    Using f As New FrmCrmDeals(service)
                        f.ShowDialog(Me)
                    End Using
                    LoadData()
                End Sub)
    End Sub

    Private Sub BtnCases_Click(sender As Object, e As EventArgs) Handles BtnCases.Click
        SafeRun(Sub()
                    Using f As New FrmCrmCases(service)
                        f.ShowDialog(Me)
                    End Using
                    LoadData()
                End Sub)
    End Sub

    Private Sub BtnSettings_Click(sender As Object, e As EventArgs) Handles BtnSettings.Click
        SafeRun(Sub() SilaCrmDesktop.OpenSettings(Me, service))
    End Sub

    Private Sub BtnExport_Click(sender As Object, e As EventArgs) Handles BtnExport.Click
        SafeRun(Sub()
                    ' The permission is checked before the save dialog opens, so a user without
                    ' export rights never sees the dialog.
                    service.DemandExport()
                    Using ofd As New SaveFileDialog With {.Filter = "Excel (*.xlsx)|*.xlsx",
                                                          .FileName = "CRM.xlsx"}
                        If ofd.ShowDialog(Me) = DialogResult.OK Then
                            ' تصدير القائمة النشطة مع إعادة التحقق من الصلاحية لحظة الحفظ.
                            service.DemandExport()
                            ' Exports the grid of the active view, so the file holds the list on
                            ' the currently selected tab.
                            ActiveView().GridControl.ExportToXlsx(ofd.FileName)
                            StatusLabel.Text = "صُدّرت قائمة «" & Tabs.SelectedTabPage.Text &
                                "» إلى " & IO.Path.GetFileName(ofd.FileName) & "."
                        End If
                    End Using
                End Sub)
    End Sub

    Private Sub BtnRefresh_Click(sender As Object, e As EventArgs) Handles BtnRefresh.Click
        SafeRun(AddressOf RefreshCurrent)
    End Sub

    ' تحميل صفحة التبويب النشطة فقط — يبقي سلوك «تحديث» لكل قائمة
    Private Sub RefreshCurrent()
        ' Each special page must be both selected and visible. Any other case, including a hidden
        ' page that is still selected, falls through to LoadData.
        If Tabs.SelectedTabPage Is RoutePage AndAlso RoutePage.PageVisible Then
            LoadRoute(0L)
        ElseIf Tabs.SelectedTabPage Is CollectionsPage AndAlso CollectionsPage.PageVisible Then
            LoadCollections()
        ElseIf Tabs.SelectedTabPage Is TeamPage AndAlso TeamPage.PageVisible Then
            LoadTeam()
        Else
            LoadData()
        End If
    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        Close()
    End Sub

    ' حوار تأجيل خفيف؛ يرجع True مع الموعد الجديد بالتوقيت المحلي.
    Private Function AskPostpone(currentLocal As Date,
                                 ByRef newLocal As Date,
                                 ByRef reason As String) As Boolean
        Using frm As New XtraForm With {.Text = "تأجيل المتابعة",
                                        .Size = New Size(440, 250),
                                        .StartPosition = FormStartPosition.CenterParent,
                                        .RightToLeft = System.Windows.Forms.RightToLeft.Yes,
                                        .RightToLeftLayout = True,
                                        .Font = New Font("Segoe UI", 9.0!)}
            ' The layout is two columns by three rows: a fixed 120-pixel label column and an
            ' editor column that fills the rest. The rows are 36 pixels for the date, the
            ' remaining height for the reason memo, and 44 pixels for the buttons.
            Dim grid As New TableLayoutPanel With {.Dock = DockStyle.Fill,
                                                   .ColumnCount = 2,
                                                   .RowCount = 3,
                                                   .Padding = New Padding(10)}
            grid.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 120))
            grid.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
            grid.RowStyles.Add(New RowStyle(SizeType.Absolute, 36))
            grid.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
            grid.RowStyles.Add(New RowStyle(SizeType.Absolute, 44))

            Dim due As New DateEdit With {.Dock = DockStyle.Fill}
            With due.Properties
                .DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
                .DisplayFormat.FormatString = "yyyy/MM/dd HH:mm"
                ' The edit mask matches the display format, so typed and shown values use the same
                ' year/month/day hour:minute pattern.
                .EditMask = "yyyy/MM/dd HH:mm"
                ' The default buttons are replaced with a single combo (drop-down) button.
                .Buttons.Clear()
                .Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(
                             DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
            End With
            ' The date proposed by default is exactly one day after the current due date, at the
            ' same time of day.
            due.DateTime = currentLocal.AddDays(1)

            Dim reasonEdit As New MemoEdit With {.Dock = DockStyle.Fill}
            Dim dueLabel As New LabelControl With {.Text = "الموعد الجديد :",
                                                   .Dock = DockStyle.Fill,
                                                   .AutoSizeMode = LabelAutoSizeMode.None}
            dueLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
            dueLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            dueLabel.Appearance.Options.UseTextOptions = True

            Dim reasonLabel As New LabelControl With {.Text = "سبب التأجيل :",
                                                      .Dock = DockStyle.Fill,
                                                      .AutoSizeMode = LabelAutoSizeMode.None}
            reasonLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
            reasonLabel.Appearance.Options.UseTextOptions = True

            Dim ok As New SimpleButton With {.Text = "تأجيل", .Dock = DockStyle.Fill}
            StyleButton(ok, "Save", True)
            ok.DialogResult = DialogResult.OK
            Dim cancel As New SimpleButton With {.Text = "إلغاء", .Dock = DockStyle.Fill}
            StyleButton(cancel, "Close", False)
            cancel.DialogResult = DialogResult.Cancel

            Dim buttons As New TableLayoutPanel With {.Dock = DockStyle.Fill,
                                                      .ColumnCount = 2,
                                                      .RowCount = 1}
            buttons.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
            buttons.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50))
            buttons.Controls.Add(ok, 0, 0)
            buttons.Controls.Add(cancel, 1, 0)

            ' Right side of an RTL layout sits at column 0.
            grid.Controls.Add(dueLabel, 0, 0)
            grid.Controls.Add(due, 1, 0)
            grid.Controls.Add(reasonLabel, 0, 1)
            grid.Controls.Add(reasonEdit, 1, 1)
            ' The button strip spans both columns so OK and Cancel split the full width equally.
            grid.Controls.Add(buttons, 0, 2)
            grid.SetColumnSpan(buttons, 2)
            frm.Controls.Add(grid)
            ' Enter confirms and Esc cancels through the form's accept and cancel buttons. Each
            ' button's DialogResult closes the dialog.
            frm.AcceptButton = ok
            frm.CancelButton = cancel

            ' On cancel the ByRef outputs keep the values the caller passed in.
            If frm.ShowDialog(Me) <> DialogResult.OK Then Return False
            ' Validation runs after the dialog has closed. A missing date or an empty reason
            ' throws instead of reopening the dialog, so the user's input is discarded and the
            ' caller receives the exception.
            If due.EditValue Is Nothing OrElse IsDBNull(due.EditValue) Then
                Throw New ArgumentException("حدد الموعد الجديد")
            End If
            ' DateTime is taken as typed, in local time with no DateTimeKind set; the caller
            ' converts it to UTC.
            newLocal = due.DateTime
            ' The reason is trimmed first, so a reason made only of whitespace counts as empty and
            ' is rejected.
            reason = reasonEdit.Text.Trim()
            If reason = "" Then Throw New ArgumentException("سبب تغيير الموعد مطلوب")
            Return True
        End Using
    End Function

    ' تحديث دوري خفيف للصفحات الأساسية فقط، ولا يعمل فوق نافذة أخرى.
    Private Sub RefreshTimer_Tick(sender As Object, e As EventArgs) Handles RefreshTimer.Tick
        ' A tick is skipped while a load is in progress, while the form is hidden, while this form
        ' or one of its controls has focus, or when a tab other than a base tab is selected. This
        ' keeps an automatic reload from disturbing the user's current selection.
        If loading OrElse Not Visible OrElse ContainsFocus OrElse Not IsBaseTab() Then Return
        Try
            LoadData(True)
        Catch ex As Exception
            ' أي خطأ يوقف التحديث الدوري بدلاً من تكراره في كل دورة.
            StatusLabel.Text = ex.Message
            RefreshTimer.Stop()
        End Try
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        ' The timer starts only after the form is first shown, so no tick can reach controls that
        ' have not been displayed.
        RefreshTimer.Start()
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        ' The timer is stopped before base closing runs, so no tick fires against a closed form.
        RefreshTimer.Stop()
        MyBase.OnFormClosed(e)
    End Sub

    ' Escape يغلق، F5 يحدّث الصفحة النشطة
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' Returning True marks the key as handled, so Escape and F5 are not passed on to the base
        ' processing.
        If keyData = Keys.Escape Then
            Close()
            Return True
        End If
        If keyData = Keys.F5 Then
            ' F5 goes through SafeRun and RefreshCurrent, exactly like the refresh button.
            SafeRun(AddressOf RefreshCurrent)
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            ' Finally makes sure base disposal still runs if disposing the designer components
            ' throws.
            If disposing AndAlso components IsNot Nothing Then components.Dispose()
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub


End Class
