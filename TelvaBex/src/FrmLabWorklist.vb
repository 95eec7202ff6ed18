' Drives a lab department's request worklist: it loads requests in pages of 200 from the lab
' result service, marks rows with their device-message state, colors them by a derived request
' state and enables actions for the focused row. Besides the user, three sources can trigger a
' reload: the refresh timer's new-request check, shared device-result notifications and shared
' invoice-commit notifications. The loading flag stops re-entrant loads, and modalChildOpen with
' reloadPending holds those reloads while a modal child editor is open, then replays them once it
' closes. Row actions go through FocusedContext, which re-reads and checks the focused request
' before any change; they then reload the page and restore focus by invoice number.
Imports System.ComponentModel

Partial Public Class FrmLabWorklist
    ''' <summary>
    ''' Resource manager over this form's resources; ShowInboxAlert loads the device button's two
    ''' SVG images from it by name.
    ''' </summary>
    Private Shared ReadOnly InboxIcons As New ComponentResourceManager(GetType(FrmLabWorklist))
    ' The department-request worklist: every lab request assigned to the chosen
    ' department, with each request's state (under processing / approved / specimen rejected)
    ' and the actions a lab tech performs on it.
    Friend Const StateUnderProcess As String = "UnderProcess"
    Friend Const StateApproved As String = "Approved"
    Friend Const StateRejected As String = "Rejected"

    ''' <summary>
    ''' Empty means the form resolves the clinical connection string itself when it is first shown.
    ''' </summary>
    Public Property ConnectionString As String = String.Empty
    ''' <summary>
    ''' Department id; zero or less means no department is chosen, and loads and most actions then
    ''' return early.
    ''' </summary>
    Public Property SelectedEiadaNo As Long
    ''' <summary>
    ''' Callback supplied by the host to open a new request. It receives the department type number,
    ''' department number, type name and department name, in that order; when it is not set, the
    ''' new-request button reports an error.
    ''' </summary>
    Public Property OpenNewRequest As Action(Of Long, Long, String, String)

    ' Data
    Private departments As DataTable
    ''' <summary>
    ''' The bound page table. It is Nothing whenever the worklist was cleared or a load failed,
    ''' which RefreshCommittedInvoice, RestoreFocus and LeftCurrentFilter test for.
    ''' </summary>
    Private rows As DataTable
    ''' <summary>
    ''' IDNumber of the last loaded row, sent to the service to fetch the next page; ClearWorklist
    ''' resets it to zero.
    ''' </summary>
    Private pagingCursor As Long
    ''' <summary>
    ''' Re-entrancy guard. It is set for the length of a load (and while the sound preference is
    ''' applied), and it makes LoadPage, the timer checks and the filter handlers return without
    ''' work.
    ''' </summary>
    Private loading As Boolean
    ''' <summary>
    ''' Latest committed invoice for this department not yet reconciled. A newer notification
    ''' replaces an older one, and it is cleared for good only once a reload produces rows.
    ''' </summary>
    Private pendingInvoice As MedicalInvoiceCommittedEventArgs
    ''' <summary>
    ''' Committed invoice whose row fell outside the current filters; the show-created button uses
    ''' it to open that request.
    ''' </summary>
    Private hiddenInvoice As MedicalInvoiceCommittedEventArgs
    ' True while a child editor (invoice / patient / template / device link) is open
    ' modally: new requests, device results and committed invoices are HELD here and
    ' reconciled once the child closes, so the grid never reloads under a modal child.
    Private modalChildOpen As Boolean
    ''' <summary>
    ''' Set when a reload was asked for while a modal child was open; RunModalChild consumes it
    ''' after the child closes.
    ''' </summary>
    Private reloadPending As Boolean
    ' Latest lab-request id seen in the open department, for the live
    ' new-request detection.
    Private lastKnownRequestId As Long = -1
    ''' <summary>
    ''' Department the watermark belongs to; a change of department makes the next check a baseline
    ''' rather than an arrival.
    ''' </summary>
    Private lastKnownDepartment As Long = -1
    ' Running count of device messages not yet linked to a patient,
    ' surfaced on the device button.
    Private attentionMessages As Integer

    ''' <summary>
    ''' Read from MedicalClinicalSql on every use rather than cached in the form.
    ''' </summary>
    Private ReadOnly Property CurrentUser As Long
        Get
            Return MedicalClinicalSql.UserNo()
        End Get
    End Property

    ''' <summary>
    ''' Runs when the form is shown. It sets up permissions and legend colors, subscribes to the
    ''' shared notifications, restores the sound preference, then loads departments (and the chosen
    ''' department's page). The timer starts only after that, so its first tick already has a
    ''' department to check.
    ''' </summary>
    Private Sub WorklistShown(sender As Object, e As EventArgs) Handles MyBase.Shown
        MedicalServicePermissions.Configure()
        ApplyLegendColors()

        BtnTemplates.Visible = False
        MenuTemplates.Visible = False
        BtnNewRequest.Visible = MedicalServicePermissions.IsAllowed("InvoiceSave", CurrentUser, 0)
        If String.IsNullOrWhiteSpace(ConnectionString) Then
            ConnectionString = MedicalClinicalSql.ConnectionString()
        End If
        ' Removing each handler before adding it keeps a single subscription even if this handler
        ' runs again; WorklistClosed removes both when the form closes.
        RemoveHandler MedicalInvoiceNotifications.InvoiceServicesCommitted, AddressOf InvoiceCommitted
        AddHandler MedicalInvoiceNotifications.InvoiceServicesCommitted, AddressOf InvoiceCommitted
        RemoveHandler LabDeviceNotifications.ResultReceived, AddressOf DeviceResultReceived
        AddHandler LabDeviceNotifications.ResultReceived, AddressOf DeviceResultReceived

        ' Setting Checked raises SoundChanged; with loading set, that handler skips its write, so
        ' restoring the preference does not write it straight back.
        loading = True
        Try
            BtnSound.Checked = SilaLabRequestViewPreferences.ReadSoundEnabled(SilaLabRequestViewPreferences.CreateKey(ConnectionString, CurrentUser))
        Finally
            loading = False
        End Try

        RefreshDepartments()
        RefreshTimer.Start()
        ArrangeCommands()
    End Sub

    ' Lays the action rails out for the available width, in three tiers:
    '   1. full width, with labels, for both rails;
    '   2. when they do not fit, the second rail goes compact (icons only);
    '   3. when even that does not fit, the first rail goes compact too.
    ' The base widths are kept in the buttons' Tags and scaled with the
    ' current button height.
    Friend Sub ArrangeCommands()
        Dim dpiScale As Double
        If CommandBar Is Nothing Then Return

        ' Sixteen pixels of the bar's client width are kept back as margin; a zero or negative
        ' remainder (the bar is not laid out yet) leaves the buttons as they are.
        Dim available As Integer = CommandBar.ClientSize.Width - 16
        If available <= 0 Then Return

        ' Scale factor from the new-request button's height against a base of 41 pixels, never
        ' below 1: a 41 or 30 pixel button gives 1.0, and an 82 pixel button gives 2.0.
        dpiScale = Math.Max(1, BtnNewRequest.Height / 41)
        Dim topRail As New List(Of DevExpress.XtraEditors.SimpleButton) From {
            BtnNewRequest, BtnNewSpecimen, BtnTubes, BtnResult, BtnPrint, BtnShowCreated
        }
        Dim rail As New List(Of DevExpress.XtraEditors.SimpleButton) From {
            BtnLabToLab, BtnActions, BtnDevices, BtnMore, BtnRefresh, BtnSound
        }

        ' Full widths count only visible buttons, each with 4 pixels of spacing; a compact rail
        ' button costs 55 scaled pixels, which is the 51-pixel compact width plus that spacing.
        Dim topFull As Integer = topRail.Where(Function(button) button.Visible).Sum(Function(button) FullWidth(button, dpiScale) + 4)
        Dim railFull As Integer = rail.Where(Function(button) button.Visible).Sum(Function(button) FullWidth(button, dpiScale) + 4)
        Dim railCompact As Integer = rail.Where(Function(button) button.Visible).Count() * CInt(55 * dpiScale)

        ' Example: 1000 pixels available, top rail 600 and second rail 500 at full width. The
        ' total of 1100 exceeds 1000, so the second rail goes compact; six visible rail buttons at
        ' scale 1 cost 330, and 600 + 330 = 930 fits, so the top rail keeps its labels.
        Dim compactRail As Boolean = topFull + railFull > available
        Dim compactTop As Boolean = compactRail AndAlso topFull + railCompact > available
        SetCompact(rail, compactRail, dpiScale)
        SetCompact(topRail, compactTop, dpiScale)
    End Sub

    ''' <summary>
    ''' The base width comes from an integer Tag, scaled; a button without one falls back to its
    ''' current Width, which is not rescaled.
    ''' </summary>
    Private Shared Function FullWidth(ByVal button As DevExpress.XtraEditors.SimpleButton, ByVal dpiScale As Double) As Integer
        If TypeOf button.Tag Is Integer Then
            Return CInt(CInt(button.Tag) * dpiScale)
        End If

        Return button.Width
    End Function

    ''' <summary>
    ''' Applies one layout mode to a set of buttons. Labels are restored from AccessibleName, so
    ''' that property holds each button's caption and is the place to change it.
    ''' </summary>
    Private Shared Sub SetCompact(ByVal buttons As IEnumerable(Of DevExpress.XtraEditors.SimpleButton), ByVal compact As Boolean, ByVal dpiScale As Double)
        Dim compactWidth As Integer = CInt(51 * dpiScale)
        For Each button As DevExpress.XtraEditors.SimpleButton In buttons
            Dim buttonWidth As Integer = FullWidth(button, dpiScale)
            ' A button whose full width is no wider than the compact width is drawn icon-only in
            ' either mode.
            If compact OrElse buttonWidth <= compactWidth Then
                button.Text = ""
                button.Width = compactWidth
                button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
            Else
                button.Text = button.AccessibleName
                button.Width = buttonWidth
                button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
            End If
        Next
    End Sub

    Private Sub WorklistResized(sender As Object, e As EventArgs) Handles MyBase.Resize
        ArrangeCommands()
    End Sub

    ''' <summary>
    ''' Reacts to a shared device-result notification only for this department and this connection's
    ''' company key. The work is queued with BeginInvoke onto the form's thread, which needs a
    ''' created window handle.
    ''' </summary>
    Private Sub DeviceResultReceived(sender As Object, e As LabDeviceReceivedEventArgs)
        If Not IsDisposed AndAlso IsHandleCreated AndAlso
           e.EiadaNo = SelectedEiadaNo AndAlso
           e.CompanyKey = MedicalInvoiceNotifications.CompanyIdentity(ConnectionString) Then
            BeginInvoke(New Action(Sub()
                                       ' Rechecked inside because the form can close between
                                       ' queuing and running. While a modal child is open the
                                       ' reload is only recorded; during a load it is dropped.
                                       If IsDisposed Then Return
                                       If modalChildOpen Then
                                           reloadPending = True
                                           Return
                                       End If
                                       If Not loading Then LoadPage()
                                   End Sub))
        End If
    End Sub

    ' Opens a modal child window, HOLDS grid reloads while it stays open, and
    ' reconciles once it closes: a committed invoice is refreshed, otherwise the
    ' page reloads when asked to or when a reload was held.
    Private Sub RunModalChild(ByVal showChild As Action, ByVal reloadAfter As Boolean)
        ' The focused invoice number is captured before the child opens, so focus can be restored
        ' after the reload. It is zero when nothing is focused, and RestoreFocus then does
        ' nothing.
        Dim row As DataRow = FocusedRow()
        Dim bill As Long = If(row Is Nothing, 0, Convert.ToInt64(row("FatoraID"), Globalization.CultureInfo.InvariantCulture))

        ' reloadPending is cleared first, so only requests made while this child is open count.
        ' The Finally clears the flag even if the child throws, though the exception then skips
        ' the reconciliation below.
        modalChildOpen = True
        reloadPending = False
        Try
            showChild.Invoke()
        Finally
            modalChildOpen = False
        End Try

        If IsDisposed OrElse SelectedEiadaNo <= 0 Then Return

        ' A held invoice commit wins: RefreshCommittedInvoice reloads and focuses the created row
        ' itself, so no second load happens and the captured focus is not used.
        If pendingInvoice IsNot Nothing Then
            RefreshCommittedInvoice()
        ElseIf reloadAfter OrElse reloadPending Then
            LoadPage()
            If rows IsNot Nothing Then RestoreFocus(bill)
        End If
        ' Cleared again so a held request is not replayed when a later child closes.
        reloadPending = False
    End Sub

    ' Marks which rows have pending device values or device values that need
    ' attention, in the DeviceText and DeviceAttention columns.
    Private Sub ApplyDeviceMarkers()
        ' Needs a loaded page. It runs inside LoadPage before binding, so the columns added here
        ' exist when the grid binds.
        If rows Is Nothing Then Return
        If Not rows.Columns.Contains("DeviceText") Then rows.Columns.Add("DeviceText", GetType(String))
        If Not rows.Columns.Contains("DeviceAttention") Then rows.Columns.Add("DeviceAttention", GetType(Boolean))

        Dim counts As LabDeviceAttentionCounts
        ' A failed read falls back to empty counts: every row loses its marker and the device
        ' button shows no count until the next successful read.
        Try
            counts = LabDeviceIngestService.ReadAttentionCounts(ConnectionString, SelectedEiadaNo)
        Catch ex As Exception
            counts = New LabDeviceAttentionCounts()
        End Try

        ' One count covers the whole department and is shown once, with its
        ' call to action, on the device button.
        ShowInboxAlert(counts.AttentionMessages)

        For Each row As DataRow In rows.Rows
            ' Rows are matched to the counts by the key FatoraID|DocumentType, both written as
            ' invariant integers; for example, invoice 1234 of document type 5 gives 1234|5.
            Dim key As String = Convert.ToInt64(row("FatoraID"), Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture) _
                                & "|" & Convert.ToInt64(row("DocumentType"), Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)
            Dim hasPending As Boolean = counts.Pending.ContainsKey(key)
            Dim needsAttention As Boolean = counts.Attention.ContainsKey(key)
            ' Two flags give four texts: pending and attention, attention only, pending only, or
            ' empty. DeviceAttention mirrors only the attention flag, and UpdateActions reads it
            ' for guidance.
            row("DeviceText") = If(hasPending AndAlso needsAttention, "نتيجة جهاز + تدخل",
                                   If(needsAttention, "تحتاج تدخلاً",
                                      If(hasPending, "نتيجة جهاز", "")))
            row("DeviceAttention") = needsAttention
        Next
    End Sub

    ' Keeps the device button saying how many device messages need the technician.
    Private Sub ShowInboxAlert(ByVal count As Integer)
        ' Negative counts are clamped to zero.
        attentionMessages = Math.Max(0, count)
        Dim caption As String = If(attentionMessages > 0, "وارد الجهاز (" & attentionMessages.ToString(Globalization.CultureInfo.CurrentCulture) & ")", "وارد الجهاز")
        ' Only a changed caption touches the button, so timer ticks with the same count cause no
        ' relayout. ArrangeCommands is needed because that is where the caption is copied from
        ' AccessibleName into Text, and the new caption can change the button width.
        If BtnDevices.AccessibleName <> caption Then
            BtnDevices.AccessibleName = caption

            BtnDevices.ToolTip = If(attentionMessages > 0, "رسائل من أجهزة التحاليل لم تصل إلى المريض: " & attentionMessages.ToString(Globalization.CultureInfo.CurrentCulture) & " — افتحها لربطها أو تجاهلها",
                                    "وارد أجهزة التحاليل: لا شيء ينتظرك الآن")
            BtnDevices.ImageOptions.SvgImage = SilaLabChrome.LoadSvg(InboxIcons, If(attentionMessages > 0, "DeviceAlertSvg", "DeviceInboxSvg"))
            ArrangeCommands()
        End If
    End Sub

    ' Builds the status line for the loaded page: the number of requests, and
    ' the device messages still waiting, if any.
    Private Function DepartmentSummary() As String
        ' Expects rows to be loaded; LoadPage calls it after binding. attentionMessages comes from
        ' the ApplyDeviceMarkers call made in the same load.
        Dim caption As String = If(rows.Rows.Count = 0,
            "لا توجد طلبات بهذا الفلتر.",
            "طلبات القسم: " & rows.Rows.Count.ToString(Globalization.CultureInfo.CurrentCulture))
        If attentionMessages > 0 Then
            caption &= " · رسائل جهاز لم تصل إلى المريض: " &
                attentionMessages.ToString(Globalization.CultureInfo.CurrentCulture) & " (افتح «وارد الجهاز»)"
        End If
        Return caption
    End Function

    Private Sub RefreshInboxAlert()
        ' Skipped during a load, under a modal child and with no department; LoadPage refreshes
        ' the count itself through ApplyDeviceMarkers.
        If loading OrElse modalChildOpen OrElse IsDisposed OrElse SelectedEiadaNo <= 0 Then Return
        Try
            ShowInboxAlert(LabDeviceIngestService.ReadAttentionCounts(ConnectionString, SelectedEiadaNo).AttentionMessages)
        Catch
            ' The existing marker stays until the next timer tick.
        End Try
    End Sub

    Private Sub DevicesClicked(sender As Object, e As EventArgs) Handles BtnDevices.Click
        ' Opened through RunModalChild with reloadAfter set, so the page reloads once the inbox
        ' closes.
        If SelectedEiadaNo <= 0 Then
            SetGuidance("اختر قسم المختبر أولًا.", "sample")
            Return
        End If

        Try
            RunModalChild(Sub()
                              Using inbox As New FrmLabDeviceInbox() With {
                                  .ConnectionString = ConnectionString,
                                  .ClinicID = SelectedEiadaNo
                              }
                                  inbox.ShowDialog(Me)
                              End Using
                          End Sub, reloadAfter:=True)
        Catch ex As Exception
            SetGuidance("تعذر فتح وارد الجهاز: " & ex.Message, "error")
        End Try
    End Sub

    Private Sub RefreshTick(sender As Object, e As EventArgs) Handles RefreshTimer.Tick
        ' Each tick first looks for new requests (which may reload the page and so refresh the
        ' count), then refreshes the device count.
        CheckForNewRequests()
        RefreshInboxAlert()
    End Sub

    ''' <summary>
    ''' Compares the newest request id reported by the service with the stored watermark; a read
    ''' failure leaves everything unchanged until the next tick. Example: watermark 500 in the same
    ''' department and the service returns 503. The watermark becomes 503, the page reloads with
    ''' focus kept, the ring plays if sound is on, and the message depends on whether request 503 is
    ''' among the loaded rows.
    ''' </summary>
    Friend Sub CheckForNewRequests()
        If loading OrElse IsDisposed OrElse SelectedEiadaNo <= 0 Then Return

        Dim newestId As Long
        Try
            newestId = LabResultService.ReadNewestRequestId(ConnectionString, SelectedEiadaNo, CurrentUser)
        Catch
            Return
        End Try

        ' First check after (re)loading a department only establishes the baseline.
        If lastKnownRequestId < 0 OrElse lastKnownDepartment <> SelectedEiadaNo Then
            lastKnownRequestId = newestId
            lastKnownDepartment = SelectedEiadaNo
            Return
        End If
        ' Equal or lower ids leave the watermark as it is and do nothing.
        If newestId <= lastKnownRequestId Then Return
        lastKnownRequestId = newestId

        If modalChildOpen Then
            ' A child editor is open: never reload the grid under it; still
            ' signal the arrival.
            reloadPending = True
            If BtnSound.Checked Then VelratoNotificationSound.PlayRing()
            SetGuidance("وصل طلب تحليل جديد من الاستقبال.", "ready")
            Return
        End If

        ' Reload preserving focus, then signal through both channels.
        Dim bill As Long = If(FocusedRow() Is Nothing, 0, Convert.ToInt64(FocusedRow()("FatoraID"), Globalization.CultureInfo.InvariantCulture))
        LoadPage()
        ' A failed load leaves rows Nothing; no sound or message is given then.
        If rows Is Nothing Then Return
        RestoreFocus(bill)
        If BtnSound.Checked Then VelratoNotificationSound.PlayRing()

        ' The new request may be excluded by the state, date or search filter; the second message
        ' tells the user how to see it.
        Dim shownInFilter As Boolean = rows.AsEnumerable().Any(Function(row) Convert.ToInt64(row("IDNumber"), Globalization.CultureInfo.InvariantCulture) = newestId)
        SetGuidance(If(shownInFilter, "وصل طلب تحليل جديد من الاستقبال.", "وصل طلب تحليل جديد من الاستقبال لا يظهر بالفلتر الحالي؛ اختر «الكل» لرؤيته."), "ready")
    End Sub

    Private Sub SoundChanged(sender As Object, e As EventArgs) Handles BtnSound.CheckedChanged
        ' Skipped while loading (the preference restore in WorklistShown) and before the window
        ' exists; the preference key combines the connection string and the user.
        If Not loading AndAlso IsHandleCreated Then
            SilaLabRequestViewPreferences.WriteSoundEnabled(SilaLabRequestViewPreferences.CreateKey(ConnectionString, CurrentUser), BtnSound.Checked)
        End If
    End Sub

    Private Sub InvoiceCommitted(sender As Object, e As MedicalInvoiceCommittedEventArgs)
        ' Accepts only commits for this connection's company key that include the current
        ' department. The argument is stored before queuing, so a later Activated can still
        ' reconcile it if the queued call returns early.
        If Not IsDisposed AndAlso IsHandleCreated AndAlso
           e.CompanyKey = MedicalInvoiceNotifications.CompanyIdentity(ConnectionString) AndAlso
           e.Departments.Contains(SelectedEiadaNo) Then
            pendingInvoice = e
            BeginInvoke(New Action(AddressOf RefreshCommittedInvoice))
        End If
    End Sub

    Private Sub WorklistActivated(sender As Object, e As EventArgs) Handles MyBase.Activated
        ' Activation retries a reconciliation that was skipped while loading or under a modal
        ' child.
        RefreshCommittedInvoice()
    End Sub

    Private Sub RefreshCommittedInvoice()
        ' Reconciles the held commit: it clears the commit, reloads, and looks for the created row
        ' by invoice number, document type and patient number together. If the load left no rows
        ' (a failure or no department), the commit is put back for the next attempt.
        If pendingInvoice Is Nothing OrElse loading OrElse IsDisposed OrElse modalChildOpen Then Return

        Dim committed = pendingInvoice
        pendingInvoice = Nothing
        LoadPage()
        If rows Is Nothing Then
            pendingInvoice = committed
            Return
        End If

        Dim createdRow As DataRow = rows.AsEnumerable().
            FirstOrDefault(Function(item) CLng(item("FatoraID")) = committed.FatoraID AndAlso
                       CLng(item("DocumentType")) = committed.DocumentType AndAlso
                       CLng(item("SickNo")) = committed.SickNo)

        ' When the row is not in the loaded page, the commit is kept for the show-created button,
        ' which is then shown; a found row hides that button again.
        hiddenInvoice = If(createdRow Is Nothing, committed, Nothing)
        BtnShowCreated.Visible = hiddenInvoice IsNot Nothing
        ArrangeCommands()

        If createdRow IsNot Nothing Then
            ' The table index is turned into a grid row handle, which maps the row to its place in
            ' the view.
            View.FocusedRowHandle = View.GetRowHandle(rows.Rows.IndexOf(createdRow))
        Else
            SetGuidance("حُفظ الطلب، لكنه خارج الفلاتر الحالية. استخدم إظهار الطلب المحفوظ لفتحه.", "ready")
        End If
    End Sub

    Private Sub ShowCreatedClicked(sender As Object, e As EventArgs) Handles BtnShowCreated.Click
        If hiddenInvoice Is Nothing Then Return
        ' Builds an accession key of the form LABREQ:documentType:invoice (for example
        ' LABREQ:5:1234) and runs it through the accession handler with a made-up Enter key. That
        ' handler finds the service, opens the request editor and reloads.
        AccessionSearch.Text = "LABREQ:" & hiddenInvoice.DocumentType.ToString(Globalization.CultureInfo.InvariantCulture) & ":" & hiddenInvoice.FatoraID.ToString(Globalization.CultureInfo.InvariantCulture)
        AccessionKey(AccessionSearch, New KeyEventArgs(Keys.Enter))
    End Sub

    Private Sub TemplatesClicked(sender As Object, e As EventArgs) Handles BtnTemplates.Click
        ' Does nothing for users who cannot configure the laboratory.
        If Not MedicalSpecialtySettingsService.CanConfigureLaboratory() Then Return

        RunModalChild(Sub()
                          Using templateMap As New FrmLabTemplateMap() With {.ConnectionString = ConnectionString}
                              templateMap.ShowDialog(Me)
                          End Using
                      End Sub, reloadAfter:=False)

        ' reloadAfter is false here because RefreshDepartments clears and reloads the page anyway,
        ' keeping the selected department when it is still available.
        RefreshDepartments()
    End Sub

    ' Re-reads the current user's departments and keeps the previous
    ' selection when it is still valid.
    Private Sub RefreshDepartments()
        ' The page is cleared first, so any failure below leaves an empty worklist with an error
        ' in the status line.
        ClearWorklist()
        Try
            Dim schemaStatus As MedicalSchemaReadinessResult = MedicalSchemaReadinessService.InspectLaboratoryCached(ConnectionString)
            ' A laboratory schema that is not ready raises its own exception, whose message the
            ' catch shows unchanged; other failures get a generic prefix.
            If Not schemaStatus.IsReady Then Throw New MedicalSchemaNotReadyException(schemaStatus)

            departments = LabResultService.ReadDepartments(ConnectionString, CurrentUser)
            If departments.Rows.Count = 0 Then
                SelectedEiadaNo = 0
                DepartmentSelector.Text = String.Empty
                SetGuidance("لا يوجد قسم مختبر متاح لهذا المستخدم. راجع ربط القسم والصلاحية.", "error")
                UpdateLabToLab()
                Return
            End If

            ' The previous department is kept when it is still in the list. If it is gone and
            ' exactly one department exists, that one is taken; otherwise the user has to choose.
            Dim selected As DataRow = Nothing
            For Each item As DataRow In departments.Rows
                If Convert.ToInt64(item("EiadaNo"), Globalization.CultureInfo.InvariantCulture) = SelectedEiadaNo Then selected = item
            Next
            If selected Is Nothing AndAlso departments.Rows.Count = 1 Then selected = departments.Rows(0)

            If selected IsNot Nothing Then
                SelectedEiadaNo = Convert.ToInt64(selected("EiadaNo"), Globalization.CultureInfo.InvariantCulture)
                DepartmentSelector.Text = Convert.ToString(selected("EiadaName"), Globalization.CultureInfo.CurrentCulture)
                LoadPage()
            Else
                SelectedEiadaNo = 0
                DepartmentSelector.Text = String.Empty
                SetGuidance("اختر قسم المختبر لعرض طلباته.", "ready")
            End If
        Catch ex As Exception
            SelectedEiadaNo = 0
            DepartmentSelector.Text = String.Empty
            SetGuidance(If(TypeOf ex Is MedicalSchemaNotReadyException, ex.Message, "تعذر تحميل أقسام المختبر: " & ex.Message), "error")
        End Try
        UpdateLabToLab()
    End Sub

    Private Sub UpdateLabToLab()
        ' The lab-to-lab button needs a department and the Document permission for it. Visible is
        ' changed only when it differs, since each change re-lays the rails.
        Dim allowed As Boolean = SelectedEiadaNo > 0 AndAlso MedicalServicePermissions.IsAllowed("Document", CurrentUser, SelectedEiadaNo)
        If BtnLabToLab.Visible <> allowed Then
            BtnLabToLab.Visible = allowed
            ArrangeCommands()
        End If
    End Sub

    ''' <summary>
    ''' Unbinds and drops the page and resets paging, then disables every row action until
    ''' UpdateActions re-enables them for a focused row. It also resets the status line, so callers
    ''' that want another message set it afterwards.
    ''' </summary>
    Private Sub ClearWorklist()
        Grid.DataSource = Nothing
        rows = Nothing
        pagingCursor = 0

        BtnMore.Enabled = False
        BtnNewSpecimen.Enabled = False
        BtnTubes.Enabled = False
        BtnReject.Enabled = False
        BtnResult.Enabled = False
        BtnPrint.Enabled = False
        BtnApprove.Enabled = False
        BtnGroupedPrint.Enabled = False
        BtnLabel.Enabled = False
        SetGuidance("اختر طلباً لإدخال نتائج تحاليله.", "ready")
    End Sub

    Private Function OptionalDate(ByVal editor As DevExpress.XtraEditors.DateEdit) As Date?
        ' An empty or DBNull editor means no date bound; otherwise only the date part is passed
        ' and the time is dropped.
        If editor.EditValue Is Nothing OrElse Convert.IsDBNull(editor.EditValue) Then Return Nothing
        Return Convert.ToDateTime(editor.EditValue, Globalization.CultureInfo.CurrentCulture).Date
    End Function

    ''' <summary>
    ''' Loads the first page (append False) or the next page after pagingCursor (append True). It
    ''' returns at once while another load runs, and with no department it only clears. Any failure
    ''' clears the worklist and reports it, and the Finally always releases the loading flag and the
    ''' wait cursor.
    ''' </summary>
    Private Sub LoadPage(Optional ByVal append As Boolean = False)
        If loading Then Return
        UpdateLabToLab()

        If SelectedEiadaNo <= 0 Then
            ClearWorklist()
            Return
        End If

        loading = True
        UseWaitCursor = True
        Try
            If Not append Then ClearWorklist()
            Dim states As String() = {StateUnderProcess, StateApproved, StateRejected, "All"}
            ' The filter index is clamped into the four states: -1 (nothing selected) gives
            ' UnderProcess, and any index past the end gives All.
            Dim selectedState As String = states(Math.Max(0, Math.Min(StatusFilter.SelectedIndex, states.Length - 1)))
            Dim page As DataTable = LabResultService.ReadRequestWorklist(ConnectionString, SelectedEiadaNo, CurrentUser,
                selectedState, OptionalDate(FromDate), OptionalDate(ToDate), SearchText.Text.Trim(), If(append, pagingCursor, 0))
            ' A full page of 200 rows means more may follow. A last page of exactly 200 still
            ' enables More, and the next click then adds nothing.
            Dim hasMore As Boolean = page.Rows.Count = 200

            If rows Is Nothing Then
                rows = page
            Else
                ' Appended rows are copied into the bound table, and the page table is then
                ' disposed.
                For Each item As DataRow In page.Rows
                    rows.ImportRow(item)
                Next
                page.Dispose()
            End If
            ' The last loaded row's IDNumber is the cursor for the next page, and the first row is
            ' taken as the newest below, so the code relies on the service returning the newest
            ' requests first.
            If rows.Rows.Count > 0 Then pagingCursor = Convert.ToInt64(rows.Rows(rows.Rows.Count - 1)("IDNumber"), Globalization.CultureInfo.InvariantCulture)

            ' Only a full load may establish or advance the live-detection
            ' watermark, so a paged load of old rows never disturbs it.
            If Not append Then
                Dim loadedNewest As Long = If(rows.Rows.Count > 0,
                    Convert.ToInt64(rows.Rows(0)("IDNumber"), Globalization.CultureInfo.InvariantCulture), 0)
                ' On a new department the watermark is the higher of the first loaded id and the
                ' service's newest id, since the newest request may be filtered out; if that read
                ' fails, the loaded id is used. In the same department the watermark only rises.
                If lastKnownDepartment <> SelectedEiadaNo OrElse lastKnownRequestId < 0 Then
                    lastKnownDepartment = SelectedEiadaNo
                    Try
                        loadedNewest = Math.Max(loadedNewest, LabResultService.ReadNewestRequestId(ConnectionString, SelectedEiadaNo, CurrentUser))
                    Catch
                    End Try
                    lastKnownRequestId = loadedNewest
                Else
                    lastKnownRequestId = Math.Max(lastKnownRequestId, loadedNewest)
                End If
            End If

            ' Device markers are applied before binding, so their columns exist when the grid
            ' binds.
            ApplyDeviceMarkers()
            Grid.DataSource = rows
            ' The rejection-note column appears for the Rejected filter or when any row on the
            ' page is rejected.
            ShowRejectNote(selectedState = StateRejected OrElse rows.AsEnumerable().Any(Function(row) RequestState(row) = StateRejected))
            BtnMore.Enabled = hasMore
            ' The status line takes the sample tone while device messages are waiting.
            SetGuidance(DepartmentSummary(), If(attentionMessages > 0, "sample", "ready"))
            UpdateActions()
        Catch ex As Exception
            ClearWorklist()
            SetGuidance("تعذر تحميل طلبات المختبر: " & ex.Message, "error")
        Finally
            UseWaitCursor = False
            loading = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when no data row is focused, for example on an empty grid.
    ''' </summary>
    Private Function FocusedRow() As DataRow
        Return View.GetFocusedDataRow()
    End Function

    ''' <summary>
    ''' Every row action goes through here. It reloads the service context by the row's
    ''' MedicalServiceID and refuses a context whose department, patient or lab flag does not match
    ''' the row and the selected department. The thrown messages reach the user through each
    ''' caller's catch.
    ''' </summary>
    Private Function FocusedContext() As MedicalServiceContext
        Dim row As DataRow = FocusedRow()
        If row Is Nothing OrElse SelectedEiadaNo <= 0 Then Throw New InvalidOperationException("حدد طلباً من القائمة أولاً.")
        Dim context As MedicalServiceContext = MedicalServiceExecutionService.LoadContext(ConnectionString, DirectCast(row("MedicalServiceID"), Guid), CurrentUser)
        If context.EiadaNo <> SelectedEiadaNo OrElse context.SickNo <> Convert.ToInt64(row("SickNo"), Globalization.CultureInfo.InvariantCulture) OrElse Not context.IsLab Then Throw New UnauthorizedAccessException("طلب التحليل لا يطابق القسم والمريض المختارين.")
        Return context
    End Function

    ''' <summary>
    ''' Recomputes each action's enabled state from the focused row and sets one guidance message;
    ''' it runs on focus and selection changes and after each load.
    ''' </summary>
    Private Sub UpdateActions() Handles View.FocusedRowChanged, View.SelectionChanged
        Dim row As DataRow = FocusedRow()
        Dim selectionEnabled As Boolean = row IsNot Nothing AndAlso SelectedEiadaNo > 0
        Dim reportCurrent As Boolean = selectionEnabled AndAlso Convert.ToString(row("ReportStatus"), Globalization.CultureInfo.InvariantCulture) = "Current"

        BtnResult.Enabled = selectionEnabled

        Dim specimenRejected As Boolean = selectionEnabled AndAlso Convert.ToString(row("SpecimenStatus"), Globalization.CultureInfo.InvariantCulture) = StateRejected
        Dim specimenRecorded As Boolean = selectionEnabled AndAlso Not row.IsNull("AccessionText") AndAlso Convert.ToString(row("AccessionText"), Globalization.CultureInfo.InvariantCulture).Length > 0
        Dim completed As Boolean = selectionEnabled AndAlso Convert.ToString(row("Status"), Globalization.CultureInfo.InvariantCulture) = "Completed"
        ' A specimen can be registered while the request is still open, or when
        ' its recorded specimen was not rejected.
        BtnNewSpecimen.Enabled = selectionEnabled AndAlso ((specimenRecorded AndAlso Not specimenRejected) OrElse Not completed)
        BtnTubes.Enabled = selectionEnabled

        ' Several tubes are detected by the Arabic comma separator in the Tubes text; without that
        ' column the request counts as single-tube.
        Dim hasMultipleTubes As Boolean = selectionEnabled AndAlso row.Table.Columns.Contains("Tubes") AndAlso Convert.ToString(row("Tubes"), Globalization.CultureInfo.InvariantCulture).Contains("،")
        ' Once a result is recorded, rejection is only offered when the request
        ' has several tubes.
        BtnReject.Enabled = specimenRecorded AndAlso Not completed AndAlso (Not reportCurrent OrElse hasMultipleTubes) AndAlso Convert.ToString(row("SpecimenStatus"), Globalization.CultureInfo.InvariantCulture) <> StateRejected
        ' When the count columns are missing, a current report stands for one completed and one
        ' approved service. Example: a current report with CompletedCount 3 and ApprovedCount 1
        ' enables both printing and approval.
        Dim approvedServices As Integer = If(selectionEnabled, CountOf(row, "ApprovedCount", If(reportCurrent, 1, 0)), 0)
        Dim completedServices As Integer = If(selectionEnabled, CountOf(row, "CompletedCount", If(reportCurrent, 1, 0)), 0)
        BtnPrint.Enabled = reportCurrent AndAlso approvedServices > 0
        ' Approval is offered while saved results outnumber approved ones.
        BtnApprove.Enabled = reportCurrent AndAlso completedServices > approvedServices
        BtnGroupedPrint.Enabled = BtnPrint.Enabled
        BtnLabel.Enabled = specimenRecorded AndAlso Convert.ToString(row("SpecimenStatus"), Globalization.CultureInfo.InvariantCulture) <> StateRejected
        ' Guidance is chosen in priority order: completed, rejected sample, saved results, device
        ' attention, device values, recorded specimen, then the default prompt.
        If selectionEnabled Then
            Dim requestComplete As Boolean = Convert.ToString(row("Status"), Globalization.CultureInfo.InvariantCulture) = "Completed"
            If requestComplete AndAlso Not BtnApprove.Enabled Then
                SetGuidance("صودق على كل نتائج الطلب؛ يمكنك فتحها أو طباعتها.", "published")
            ElseIf requestComplete Then
                SetGuidance("اكتملت نتائج الطلب؛ افتح الطلب وصادق عليها (أو «إجراءات أخرى» ← «مصادقة الطلب») ثم اطبع.", "published")
            ElseIf RequestState(row) = StateRejected Then
                SetGuidance(RejectedGuidance(row), "sample")
            ElseIf reportCurrent Then
                SetGuidance("توجد نتائج محفوظة؛ افتح الطلب لإكمال الباقي، وصادق على المحفوظ لطباعته.", "published")
            ElseIf row.Table.Columns.Contains("DeviceAttention") AndAlso Not row.IsNull("DeviceAttention") AndAlso CBool(row("DeviceAttention")) Then
                SetGuidance("قيم من الجهاز لم تصل لهذا الطلب؛ افتح الطلب ثم «وارد الجهاز» لربطها أو تجاهلها.", "sample")
            ElseIf row.Table.Columns.Contains("DeviceText") AndAlso Convert.ToString(row("DeviceText"), Globalization.CultureInfo.InvariantCulture).Length > 0 Then
                SetGuidance("وصلت نتائج من جهاز التحاليل لهذا الطلب؛ افتح الطلب لمراجعتها وحفظها.", "ready")
            ElseIf specimenRecorded Then
                SetGuidance("رقم العينة متاح؛ افتح الطلب لإدخال النتائج.", "ready")
            Else
                SetGuidance("افتح الطلب وأدخل النتائج، أو سجّل العينة واطبع ملصقها بزر «العينة والملصق» قبل الجهاز.", "sample")
            End If
        End If
    End Sub

    ' Explains a rejected sample: why it was rejected, and what to do next —
    ' record a new sample or open the request.
    Friend Shared Function RejectedGuidance(ByVal row As DataRow) As String
        ' The reason comes from RejectionReason, trimmed, when that column exists and holds a
        ' value; otherwise the message has no reason part.
        Dim reason As String = If(row IsNot Nothing AndAlso row.Table.Columns.Contains("RejectionReason") AndAlso Not row.IsNull("RejectionReason"),
            Convert.ToString(row("RejectionReason"), Globalization.CultureInfo.InvariantCulture).Trim(), "")
        Return "العينة مرفوضة" & If(reason.Length > 0, ": " & reason, "") &
               "؛ سجّل عينة جديدة بزر «العينة والملصق» أو افتح الطلب."
    End Function

    ''' <summary>
    ''' Reads an integer count column. A missing column, DBNull, or text that is not a plain integer
    ''' (for example 2.5) returns the fallback.
    ''' </summary>
    Private Shared Function CountOf(ByVal row As DataRow, ByVal column As String, ByVal fallback As Integer) As Integer
        If Not row.Table.Columns.Contains(column) OrElse row.IsNull(column) Then Return fallback
        Dim value As Integer
        Return If(Integer.TryParse(Convert.ToString(row(column), Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, value), value, fallback)
    End Function

    ''' <summary>
    ''' Derives the displayed state from the row's count and specimen columns, so the filter, colors
    ''' and status text agree. A null row counts as under processing.
    ''' </summary>
    Friend Shared Function RequestState(ByVal row As DataRow) As String
        If row Is Nothing Then Return StateUnderProcess

        ' A request is approved only when all its services are completed and approved.
        Dim serviceCount As Integer = CountOf(row, "ServiceCount", 0)
        ' Example: ServiceCount 3, ApprovedCount 3 and CompletedCount 3 give Approved;
        ' ApprovedCount 2 does not. A missing CompletedCount defaults to ServiceCount, and a
        ' ServiceCount of 0 never counts as approved.
        If serviceCount > 0 AndAlso CountOf(row, "ApprovedCount", 0) >= serviceCount AndAlso CountOf(row, "CompletedCount", serviceCount) >= serviceCount Then Return StateApproved

        ' A request with a rejected sample shows as rejected; rows without the
        ' HasRejectedSample column fall back to their own specimen status.
        If row.Table.Columns.Contains("HasRejectedSample") Then
            ' When HasRejectedSample exists it decides alone, and the specimen status is not
            ' consulted.
            Return If(CountOf(row, "HasRejectedSample", 0) > 0, StateRejected, StateUnderProcess)
        End If
        If row.Table.Columns.Contains("SpecimenStatus") AndAlso
           Convert.ToString(row("SpecimenStatus"), Globalization.CultureInfo.InvariantCulture) = StateRejected Then Return StateRejected

        Return StateUnderProcess
    End Function

    ' Display text of a request state, with the approval progress while the
    ' request is still under processing.
    Friend Shared Function StateText(ByVal row As DataRow) As String
        Dim state As String = RequestState(row)
        If state = StateApproved Then Return "مصادق"
        If state = StateRejected Then Return "عينة مرفوضة"

        ' Progress is shown only when something is approved; for example, 2 of 5 adds 2/5 to the
        ' under-processing text. With none approved, the plain text is used.
        Dim total As Integer = If(row Is Nothing, 0, CountOf(row, "ServiceCount", 0))
        Dim approved As Integer = If(row Is Nothing, 0, CountOf(row, "ApprovedCount", 0))
        If total > 0 AndAlso approved > 0 Then Return "تحت الإجراء (" & approved.ToString(Globalization.CultureInfo.InvariantCulture) & "/" & total.ToString(Globalization.CultureInfo.InvariantCulture) & " مصادق)"
        Return "تحت الإجراء"
    End Function

    ' The rejection note column stays hidden until a rejected sample asks for it;
    ' it is then shown right after the status column.
    Private Sub ShowRejectNote(ByVal visibleNote As Boolean)
        ' Setting VisibleIndex to a non-negative value also makes the grid column visible, placing
        ' it right after the status column.
        If ColRejectNote.Visible <> visibleNote Then
            If visibleNote Then
                ColRejectNote.VisibleIndex = ColStatus.VisibleIndex + 1
            Else
                ColRejectNote.Visible = False
            End If
        End If
    End Sub

    ' Reports through the status line instead of a message box.
    Private Sub SetGuidance(ByVal message As String, ByVal state As String)
        ' Maps the tones error, sample and published to guidance kinds; any other value, including
        ' ready, becomes neutral.
        SilaLabChrome.SetGuidance(StatusLabel, message,
            If(state = "error", LabGuidanceKind.[Error],
            If(state = "sample", LabGuidanceKind.Sample,
            If(state = "published", LabGuidanceKind.Published, LabGuidanceKind.Neutral))))
    End Sub

    Private Sub ActionsClicked(sender As Object, e As EventArgs) Handles BtnActions.Click
        ' The menu is refreshed each time it opens. Its items mirror the enabled state of the
        ' matching buttons as UpdateActions last set them.
        MenuSpecimen.Enabled = BtnNewSpecimen.Enabled
        Dim focusedSpecimen As String = If(FocusedRow() Is Nothing, "", Convert.ToString(FocusedRow()("SpecimenStatus"), Globalization.CultureInfo.InvariantCulture))
        ' The specimen item text depends on the focused specimen status: rejected, another
        ' recorded status, or none.
        MenuSpecimen.Text = If(focusedSpecimen = StateRejected, "تسجيل عينة جديدة (بعد الرفض)", If(focusedSpecimen.Length > 0, "طباعة ملصق العينة", "تسجيل عينة جديدة وطباعة الملصق"))
        MenuReject.Enabled = BtnReject.Enabled
        MenuLabel.Enabled = BtnLabel.Enabled
        MenuApprove.Enabled = BtnApprove.Enabled
        Dim row As DataRow = FocusedRow()
        ' Revocation is offered whenever the row shows at least one approved service.
        MenuRevoke.Enabled = row IsNot Nothing AndAlso CountOf(row, "ApprovedCount", 0) > 0

        MenuTemplates.Visible = False
        MenuExternal.Visible = SelectedEiadaNo > 0 AndAlso MedicalServicePermissions.IsAllowed("Document", CurrentUser, SelectedEiadaNo)

        ' Rows whose DocumentType is 900001 cannot open the service-invoice editor;
        ' MenuEditInvoiceClicked checks the same value.
        Dim isLabToLab As Boolean = row IsNot Nothing AndAlso
                                    row.Table.Columns.Contains("DocumentType") AndAlso
                                    Convert.ToInt64(row("DocumentType"), Globalization.CultureInfo.InvariantCulture) = 900001L
        MenuEditInvoice.Enabled = row IsNot Nothing AndAlso Not isLabToLab AndAlso
                                  CanEditServiceInvoice()
        Dim hasPatient As Boolean = False
        Dim patientNumber As Long
        ' A patient counts as present only when SickNo parses as a positive integer.
        If row IsNot Nothing AndAlso row.Table.Columns.Contains("SickNo") AndAlso Not row.IsNull("SickNo") AndAlso Long.TryParse(Convert.ToString(row("SickNo"), Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, patientNumber) Then
            hasPatient = patientNumber > 0
        End If
        MenuEditPatient.Enabled = hasPatient AndAlso CanEditPatientCard()
        MenuEditTemplate.Enabled = row IsNot Nothing AndAlso
                                   MedicalSpecialtySettingsService.CanConfigureLaboratory()
        MenuEditDeviceLink.Enabled = MenuEditTemplate.Enabled

        ' A negative vertical offset equal to the menu's preferred height opens the menu above the
        ' button.
        Dim menuHeight As Integer = ActionsMenu.GetPreferredSize(Size.Empty).Height
        ActionsMenu.Show(BtnActions, New Point(0, -menuHeight))
    End Sub

    Private Sub ActionMenuClicked(sender As Object, e As EventArgs) _
        Handles MenuApprove.Click, MenuRevoke.Click, MenuSpecimen.Click, MenuReject.Click, MenuLabel.Click,
                MenuTemplates.Click, MenuExternal.Click, MenuEditInvoice.Click, MenuEditPatient.Click,
                MenuEditTemplate.Click, MenuEditDeviceLink.Click
        ' Dispatches by the sending item, so menu items run the same handlers as the matching
        ' buttons, with the same checks.
        If sender Is MenuApprove Then
            ApproveClicked(sender, e)
        ElseIf sender Is MenuRevoke Then
            RevokeRequestClicked()
        ElseIf sender Is MenuSpecimen Then
            NewSpecimenClicked(sender, e)
        ElseIf sender Is MenuReject Then
            RejectClicked(sender, e)
        ElseIf sender Is MenuLabel Then
            LabelClicked(sender, e)
        ElseIf sender Is MenuTemplates Then
            TemplatesClicked(sender, e)
        ElseIf sender Is MenuExternal Then
            ExternalRequestClicked(sender, e)
        ElseIf sender Is MenuEditInvoice Then
            MenuEditInvoiceClicked(sender, e)
        ElseIf sender Is MenuEditPatient Then
            MenuEditPatientClicked(sender, e)
        ElseIf sender Is MenuEditTemplate Then
            MenuEditTemplateClicked(sender, e)
        ElseIf sender Is MenuEditDeviceLink Then
            MenuEditDeviceLinkClicked(sender, e)
        End If
    End Sub

    Private Function CanEditServiceInvoice() As Boolean
        ' Requires the InvoiceSave permission. User 0 is then allowed outright; other users need a
        ' non-null ChEditFat flag on the session user row, passed as nonzero-or-not to the invoice
        ' Edit resource check.
        If Not MedicalServicePermissions.IsAllowed("InvoiceSave", CurrentUser, 0) Then Return False
        If CurrentUser = 0 Then Return True

        Return TelvaBexModule.UserDr IsNot Nothing AndAlso
               TelvaBexModule.UserDr.Table.Columns.Contains("ChEditFat") AndAlso
               Not TelvaBexModule.UserDr.IsNull("ChEditFat") AndAlso
               SilaPermissionEvaluator.CanExecuteResource("hospital.invoice", "Edit",
                                                          Convert.ToDecimal(TelvaBexModule.UserDr("ChEditFat"), Globalization.CultureInfo.InvariantCulture) <> 0D)
    End Function

    Private Function CanEditPatientCard() As Boolean
        ' Same shape for the patient card, with ChEditSick and without the InvoiceSave check.
        If CurrentUser = 0 Then Return True

        Return TelvaBexModule.UserDr IsNot Nothing AndAlso
               TelvaBexModule.UserDr.Table.Columns.Contains("ChEditSick") AndAlso
               Not TelvaBexModule.UserDr.IsNull("ChEditSick") AndAlso
               SilaPermissionEvaluator.CanExecuteResource("hospital.patient", "Edit",
                                                          Convert.ToDecimal(TelvaBexModule.UserDr("ChEditSick"), Globalization.CultureInfo.InvariantCulture) <> 0D)
    End Function

    Private Sub MenuEditInvoiceClicked(sender As Object, e As EventArgs)
        Try
            Dim row As DataRow = FocusedRow()
            If row Is Nothing Then Return

            Dim invoiceNumber As Long = Convert.ToInt64(row("FatoraID"), Globalization.CultureInfo.InvariantCulture)
            Dim documentType As Long = Convert.ToInt64(row("DocumentType"), Globalization.CultureInfo.InvariantCulture)
            ' The same document-type exclusion as the menu state, repeated in the handler.
            If documentType = 900001L Then Return

            ' Runs through RunModalChild with a reload, so a commit made in the invoice editor is
            ' reconciled by RefreshCommittedInvoice when the editor closes.
            RunModalChild(Sub()
                              Using invoiceEditor As New FrmSickFatora() With {
                                  .FatType = "Main_Fat",
                                  .FatNo = invoiceNumber,
                                  .DocumentType_Sheet = CInt(documentType),
                                  .MinimizeBox = False
                              }
                                  invoiceEditor.ShowDialog(Me)
                              End Using
                          End Sub, reloadAfter:=True)
        Catch ex As Exception
            SetGuidance("تعذر فتح فاتورة الخدمة: " & ex.Message, "error")
        End Try
    End Sub

    Private Sub MenuEditPatientClicked(sender As Object, e As EventArgs)
        Try
            Dim row As DataRow = FocusedRow()
            If row Is Nothing OrElse row.IsNull("SickNo") Then Return

            Dim sickNo As Long = Convert.ToInt64(row("SickNo"), Globalization.CultureInfo.InvariantCulture)
            If sickNo <= 0 Then Return

            RunModalChild(Sub()
                              Using patientEditor As New FrmSick()
                                  patientEditor.PrepareWorkspacePatient(sickNo)
                                  patientEditor.MinimizeBox = False
                                  patientEditor.ShowDialog(Me)
                              End Using
                          End Sub, reloadAfter:=True)
        Catch ex As Exception
            SetGuidance("تعذر فتح بطاقة الحالة: " & ex.Message, "error")
        End Try
    End Sub

    ' A request-item selector shared by template and device-link shortcuts: one
    ' test is taken directly, several are resolved through the small picker, none
    ' are a message. Returns the picked item id, or 0.
    Private Function PickRequestItemId() As Long
        ' The context check comes first, so a mismatched row throws before any item is read.
        Dim context As MedicalServiceContext = Me.FocusedContext()
        Dim tests As New DataTable()
        tests.Columns.Add("ItemID", GetType(Long))
        tests.Columns.Add("ItemName", GetType(String))
        For Each test In LabResultService.ReadRequestServices(context, Me.CurrentUser)
            ' Items with an id of zero or less are skipped, and each ItemID is listed once even if
            ' several services share it.
            If test.ItemID > 0 AndAlso
               Not tests.AsEnumerable().Any(Function(row) Convert.ToInt64(row("ItemID"), Globalization.CultureInfo.InvariantCulture) = test.ItemID) Then
                tests.Rows.Add(test.ItemID, test.ItemName)
            End If
        Next

        If tests.Rows.Count = 0 Then
            Me.SetGuidance("لا توجد تحاليل في هذا الطلب.", "sample")
            Return 0
        End If
        If tests.Rows.Count = 1 Then Return Convert.ToInt64(tests.Rows(0)("ItemID"), Globalization.CultureInfo.InvariantCulture)

        Using picker As New FrmLabTestPicker()
            picker.Prepare(tests)
            ' Cancelling the picker returns 0, which callers treat as nothing to do.
            If picker.ShowDialog(Me) <> DialogResult.OK Then Return 0
            Return picker.SelectedItemID
        End Using
    End Function

    Private Sub MenuEditTemplateClicked(sender As Object, e As EventArgs)
        Try
            ' The context is taken before picking, so the snapshot sync after the map closes
            ' targets this request.
            Dim context As MedicalServiceContext = Me.FocusedContext()
            Dim itemId As Long = Me.PickRequestItemId()
            If itemId <= 0 Then Return

            ' The sync runs inside the child action while reloads are still held; reloadAfter True
            ' then reloads once.
            Me.RunModalChild(Sub()
                                 Using templateMap As New FrmLabTemplateMap() With {
                                     .ConnectionString = Me.ConnectionString,
                                     .InitialItemID = itemId
                                 }
                                     templateMap.ShowDialog(Me)
                                 End Using
                                 ' Re-sync the request's snapshots after the template change.
                                 Me.RefreshChangedBeforeApproval(context)
                             End Sub, True)
        Catch ex As Exception
            Me.SetGuidance("تعذر فتح قالب التحليل: " & ex.Message, "error")
        End Try
    End Sub

    Private Sub MenuEditDeviceLinkClicked(sender As Object, e As EventArgs)
        Try
            If SelectedEiadaNo <= 0 Then Return
            Dim itemId As Long = PickRequestItemId()
            If itemId <= 0 Then Return

            ' With reloadAfter False, the page reloads after the device-link window only if a
            ' reload was held while it was open.
            RunModalChild(Sub()
                              Using centerWindow As New FrmLabDeviceCenter() With {
                                  .ConnectionString = ConnectionString,
                                  .ClinicID = SelectedEiadaNo,
                                  .OpenCodes = True,
                                  .InitialItemID = itemId
                              }
                                  centerWindow.ShowDialog(Me)
                              End Using
                          End Sub, False)
        Catch ex As Exception
            SetGuidance("تعذر فتح ربط التحليل بالجهاز: " & ex.Message, "error")
        End Try
    End Sub

    Private Sub ExternalRequestClicked(sender As Object, e As EventArgs) Handles BtnLabToLab.Click
        Try
            ' Uses the same department checks as the new-request button; the department name is
            ' passed from the loaded list.
            If SelectedEiadaNo <= 0 OrElse departments Is Nothing Then Throw New InvalidOperationException("اختر قسم المختبر أولاً.")
            Dim selectedDepartment As DataRow = departments.Rows.Cast(Of DataRow)().FirstOrDefault(Function(row) Convert.ToInt64(row("EiadaNo"), Globalization.CultureInfo.InvariantCulture) = SelectedEiadaNo)
            If selectedDepartment Is Nothing Then Throw New InvalidOperationException("أعد اختيار قسم المختبر.")

            Using externalWindow As New FrmLabExternalRequest() With {
                .ConnectionString = ConnectionString,
                .EiadaNo = SelectedEiadaNo,
                .EiadaName = Convert.ToString(selectedDepartment("EiadaName"), Globalization.CultureInfo.CurrentCulture)
            }
                externalWindow.ShowDialog(Me)
                ' Reloads only when the window reports a change or a saved request.
                If externalWindow.Changed OrElse externalWindow.SavedRequestId > 0 Then LoadPage()
            End Using
        Catch ex As Exception
            SetGuidance(ex.Message, "error")
        End Try
    End Sub

    Private Sub ChooseDepartment()
        Try
            ' Departments are read on first use; an empty list leaves the selector unchanged.
            If departments Is Nothing Then RefreshDepartments()
            If departments Is Nothing OrElse departments.Rows.Count = 0 Then Return

            Using search As New FrmMedicalDepartmentSearch()
                search.Prepare(departments, SelectedEiadaNo)
                ' Cancelling keeps the current department and page.
                If search.ShowDialog(Me) <> DialogResult.OK Then Return
                ClearWorklist()
                SelectedEiadaNo = search.EiadaNo
                DepartmentSelector.Text = search.EiadaName
                LoadPage()
            End Using
        Catch ex As Exception
            ClearWorklist()
            SetGuidance(ex.Message, "error")
        End Try
    End Sub

    Private Sub DepartmentButton(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles DepartmentSelector.ButtonClick
        ' The clear button drops the department and the page; any other button opens the
        ' department search.
        If e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Delete Then
            ClearWorklist()
            SelectedEiadaNo = 0
            DepartmentSelector.Text = String.Empty
            UpdateLabToLab()
            SetGuidance("اختر قسم المختبر لعرض طلباته.", "ready")
        Else
            ChooseDepartment()
        End If
    End Sub

    Private Sub DepartmentKey(sender As Object, e As KeyEventArgs) Handles DepartmentSelector.KeyDown
        If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.F4 Then
            e.Handled = True
            ChooseDepartment()
        End If
    End Sub

    Private Sub RefreshClicked(sender As Object, e As EventArgs) Handles BtnRefresh.Click
        RefreshDepartments()
    End Sub

    Private Sub NewRequestClicked(sender As Object, e As EventArgs) Handles BtnNewRequest.Click
        Try
            ' Checks run in order: permission, host callback, chosen department, and that
            ' department still in the loaded list. The first failure becomes the status-line
            ' error.
            If Not MedicalServicePermissions.IsAllowed("InvoiceSave", CurrentUser, 0) Then Throw New UnauthorizedAccessException("ليس لديك صلاحية إنشاء فاتورة خدمة.")
            If OpenNewRequest Is Nothing Then Throw New InvalidOperationException("تعذر فتح فاتورة الخدمة من هذه النافذة.")
            If SelectedEiadaNo <= 0 OrElse departments Is Nothing Then Throw New InvalidOperationException("اختر قسم المختبر أولاً.")
            Dim selectedDepartment As DataRow = departments.Rows.Cast(Of DataRow)().FirstOrDefault(Function(row) Convert.ToInt64(row("EiadaNo"), Globalization.CultureInfo.InvariantCulture) = SelectedEiadaNo)
            If selectedDepartment Is Nothing Then Throw New InvalidOperationException("أعد اختيار قسم المختبر.")
            OpenNewRequest.Invoke(Convert.ToInt64(selectedDepartment("EiadaTypeNo"), Globalization.CultureInfo.InvariantCulture), SelectedEiadaNo, Convert.ToString(selectedDepartment("EiadaTypeName"), Globalization.CultureInfo.CurrentCulture), Convert.ToString(selectedDepartment("EiadaName"), Globalization.CultureInfo.CurrentCulture))
        Catch ex As Exception
            SetGuidance(ex.Message, "error")
        End Try
    End Sub

    Private Sub MoreClicked(sender As Object, e As EventArgs) Handles BtnMore.Click
        ' Appends the next page after pagingCursor to the bound rows.
        LoadPage(True)
    End Sub

    Private Sub FilterChanged(sender As Object, e As EventArgs) Handles StatusFilter.SelectedIndexChanged, FromDate.EditValueChanged, ToDate.EditValueChanged
        ' The handle check keeps value changes during form setup from loading, and the loading
        ' check stops a reload triggered by a load itself.
        If IsHandleCreated AndAlso Not loading Then LoadPage()
    End Sub

    Private Sub SearchKey(sender As Object, e As KeyEventArgs) Handles SearchText.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            SearchTimer.Stop()
            LoadPage()
        End If
    End Sub

    Private Sub SearchChanged(sender As Object, e As EventArgs) Handles SearchText.TextChanged
        ' Typing restarts the search timer, so the page loads once after a pause; Enter loads at
        ' once and cancels the pending tick.
        SearchTimer.Stop()
        If IsHandleCreated AndAlso SelectedEiadaNo > 0 Then SearchTimer.Start()
    End Sub

    Private Sub SearchReady(sender As Object, e As EventArgs) Handles SearchTimer.Tick
        SearchTimer.Stop()
        LoadPage()
    End Sub

    Private Sub WorklistClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' The notification sources are shared, so the handlers are removed here; otherwise those
        ' sources would keep referencing the closed form.
        RemoveHandler MedicalInvoiceNotifications.InvoiceServicesCommitted, AddressOf InvoiceCommitted
        RemoveHandler LabDeviceNotifications.ResultReceived, AddressOf DeviceResultReceived
        RefreshTimer.Stop()
        SearchTimer.Stop()
        SearchTimer.Dispose()
    End Sub

    Private Sub ClearSearch(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles SearchText.ButtonClick
        If e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Delete Then
            SearchTimer.Stop()
            SearchText.Text = String.Empty
            LoadPage()
        End If
    End Sub

    Private Sub AccessionKey(sender As Object, e As KeyEventArgs) Handles AccessionSearch.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            Dim key As String = AccessionSearch.Text.Trim()
            If key.Length = 0 Then Return

            Try
                ' The key is looked up only in the selected department, and an empty Guid means no
                ' match. After the editor closes, the page reloads.
                Dim serviceId As Guid = LabResultService.FindServiceByAccession(ConnectionString, SelectedEiadaNo, key, CurrentUser)
                If serviceId = Guid.Empty Then
                    SetGuidance("رقم الطلب أو العينة غير موجود في هذا القسم.", "sample")
                    Return
                End If

                Dim context As MedicalServiceContext = MedicalServiceExecutionService.LoadContext(ConnectionString, serviceId, CurrentUser)
                Using editor As New FrmLabRequestEditor() With {.RequestContext = context}
                    editor.ShowDialog(Me)
                End Using
                LoadPage()
            Catch ex As Exception
                SetGuidance(ex.Message, "error")
            End Try
        End If
    End Sub

    Private Sub NewSpecimenClicked(sender As Object, e As EventArgs) Handles BtnNewSpecimen.Click
        Try
            Dim context As MedicalServiceContext = FocusedContext()
            Dim bill As Long = Convert.ToInt64(FocusedRow()("FatoraID"), Globalization.CultureInfo.InvariantCulture)
            ' Returns the request's tubes to label; an empty list means no test needs a new
            ' specimen.
            Dim tubes As List(Of LabSpecimenRecord) = LabResultService.EnsureRequestTubes(context, CurrentUser, True)
            If tubes.Count = 0 Then
                SetGuidance("لا توجد تحاليل تحتاج عينة جديدة في هذا الطلب.", "sample")
                Return
            End If

            ' Tubes still in Registered status are marked collected before the reload, so the grid
            ' shows the new specimen state.
            For Each fresh As LabSpecimenRecord In tubes.Where(Function(item) item.SpecimenStatus = "Registered")
                LabResultService.SetSpecimenCollected(ConnectionString, fresh.IDNumber, CurrentUser)
            Next
            LoadPage()
            RestoreFocus(bill)

            Dim caption As String = String.Join("، ", tubes.Select(Function(tube) tube.SampleCode & If(tube.TubeName.Length > 0, " (" & tube.TubeName & ")", "")))
            SetGuidance(If(tubes.Count = 1,
                "العينة " & caption & " مسجلة؛ اطبع الملصق والصقه ثم اكتب على الجهاز الرقم " & tubes(0).DailyCode & " أو امسح الباركود.",
                "أنابيب الطلب: " & caption & "؛ اطبع الملصقات والصقها ثم اكتب على الجهاز رقم كل أنبوب أو امسح باركوده."), "ready")
            ' Labels are printed last, after the reload and the message, for each returned tube.
            LabResultPrinting.PrintSpecimenLabels(ConnectionString, tubes.Select(Function(tube) tube.IDNumber).ToList(), CurrentUser, Me, False)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabWorklist.NewSpecimenClicked", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub TubesClicked(sender As Object, e As EventArgs) Handles BtnTubes.Click
        Try
            OpenTubes(FocusedContext(), Nothing, 0)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabWorklist.TubesClicked", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ' Opens the tube editor for the request; when it changed anything, the page
    ' reloads and a request that left the current filter is reported.
    Private Sub OpenTubes(ByVal context As MedicalServiceContext, ByVal preselect As IEnumerable(Of Guid), ByVal preferredSpecimen As Long)
        ' Focus is captured before the editor opens. After a change the page reloads, and if the
        ' invoice is no longer in the page, the user is told it left the filter.
        Dim bill As Long = If(FocusedRow() Is Nothing, 0, Convert.ToInt64(FocusedRow()("FatoraID"), Globalization.CultureInfo.InvariantCulture))
        Using editor As New FrmLabSpecimenTubes() With {
            .RequestContext = context,
            .PreferredSpecimenId = preferredSpecimen
        }
            If preselect IsNot Nothing Then editor.Preselected.AddRange(preselect)
            editor.ShowDialog(Me)
            If editor.Changed Then
                LoadPage()
                RestoreFocus(bill)
                If LeftCurrentFilter(bill) Then SetGuidance("تغيّرت حالة الطلب فخرج من الفلتر الحالي؛ اختر «الكل» لرؤيته.", "ready")
            End If
        End Using
    End Sub

    Private Function HasSeveralTubes(ByVal context As MedicalServiceContext) As Boolean
        ' Counts the request's tubes that were not rejected; more than one sends rejection and
        ' label printing through the tube editor.
        Return LabResultService.ReadRequestSpecimens(context, CurrentUser).AsEnumerable().
            Count(Function(tube) Convert.ToString(tube("SpecimenStatus"), Globalization.CultureInfo.InvariantCulture) <> StateRejected) > 1
    End Function

    ' Refocuses the request after a reload; a request that no longer matches
    ' the state filter is detected by LeftCurrentFilter and explained to the user.
    Private Sub RestoreFocus(ByVal bill As Long)
        If rows Is Nothing OrElse bill <= 0 Then Return
        ' Matches by invoice number only and focuses the first row found; nothing happens when the
        ' request is no longer in the page.
        Dim match As DataRow = rows.AsEnumerable().
            FirstOrDefault(Function(item) Convert.ToInt64(item("FatoraID"), Globalization.CultureInfo.InvariantCulture) = bill)
        If match IsNot Nothing Then View.FocusedRowHandle = View.GetRowHandle(rows.Rows.IndexOf(match))
    End Sub

    Private Function LeftCurrentFilter(ByVal bill As Long) As Boolean
        If bill <= 0 OrElse rows Is Nothing Then Return False

        ' True when the invoice is absent from the loaded page; an unloaded page or a zero invoice
        ' gives false.
        Return Not rows.AsEnumerable().Any(Function(row) Convert.ToInt64(row("FatoraID"), Globalization.CultureInfo.InvariantCulture) = bill)
    End Function

    Private Function FocusedSpecimenId(ByVal context As MedicalServiceContext) As Long
        ' Finds the specimen id by an ordinal match of the row's AccessionText across each service
        ' of the request and returns the first match; no match throws.
        Dim accession As String = Convert.ToString(FocusedRow()("AccessionText"), Globalization.CultureInfo.InvariantCulture)
        For Each service In LabResultService.ReadRequestServices(context, CurrentUser)
            For Each row As DataRow In LabResultService.ReadSpecimens(service, CurrentUser).Rows
                If String.Equals(Convert.ToString(row("AccessionText"), Globalization.CultureInfo.InvariantCulture), accession, StringComparison.Ordinal) Then Return Convert.ToInt64(row("IDNumber"), Globalization.CultureInfo.InvariantCulture)
            Next
        Next
        Throw New InvalidOperationException("العينة المحددة غير متاحة.")
    End Function

    Private Sub RejectClicked(sender As Object, e As EventArgs) Handles BtnReject.Click
        Try
            Dim context As MedicalServiceContext = FocusedContext()
            ' With several live tubes, the tube editor handles the rejection instead.
            If HasSeveralTubes(context) Then
                OpenTubes(context, Nothing, 0)
                Return
            End If
            Dim bill As Long = Convert.ToInt64(FocusedRow()("FatoraID"), Globalization.CultureInfo.InvariantCulture)
            Dim justification As String = String.Empty
            ' Cancelling the note dialog rejects nothing.
            If Not FrmLabRejectNote.Ask(Me, justification) Then Return
            LabResultService.RejectSpecimen(ConnectionString, FocusedSpecimenId(context), justification, CurrentUser)
            LoadPage()
            RestoreFocus(bill)
            If LeftCurrentFilter(bill) Then SetGuidance("رُفضت العينة وحُفظت الملاحظة؛ تجد الطلب في فلتر «عينة مرفوضة».", "sample")
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabWorklist.RejectClicked", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub OpenResult()
        Try
            Dim context As MedicalServiceContext = FocusedContext()

            Using editor As New FrmLabRequestEditor() With {.RequestContext = context}
                editor.ShowDialog(Me)
            End Using
            ' The page reloads after the editor closes, whatever was done in it.
            LoadPage()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabWorklist.OpenResult", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub ResultClicked(sender As Object, e As EventArgs) Handles BtnResult.Click
        OpenResult()
    End Sub

    Private Sub GridDoubleClick(sender As Object, e As EventArgs) Handles View.DoubleClick
        ' Only double-clicks inside a row open the request; clicks on headers or empty space do
        ' not.
        If View.CalcHitInfo(Grid.PointToClient(MousePosition)).InRow AndAlso FocusedRow() IsNot Nothing Then OpenResult()
    End Sub

    Private Sub PrintClicked(sender As Object, e As EventArgs) Handles BtnPrint.Click
        Try
            ' Previews the first current report among the request's services; none means no result
            ' has been saved yet.
            Dim report As Long = CurrentRequestReportId(FocusedContext())
            If report <= 0 Then Throw New InvalidOperationException("لا توجد نتيجة محفوظة لهذه الخدمة بعد.")
            LabResultPrinting.PreviewGrouped(ConnectionString, report, CurrentUser, Me)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabWorklist.PrintClicked", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub ApproveClicked(sender As Object, e As EventArgs) Handles BtnApprove.Click
        Try
            Dim context As MedicalServiceContext = FocusedContext()
            Dim bill As Long = Convert.ToInt64(FocusedRow()("FatoraID"), Globalization.CultureInfo.InvariantCulture)
            ' Snapshots are synced first; a sync failure is only traced, and approval goes on.
            RefreshChangedBeforeApproval(context)
            ' Item1 is the number of tests approved now and Item2 the number still without a saved
            ' result; both shape the message.
            Dim published As Tuple(Of Integer, Integer) = LabResultService.ApproveRequest(context, CurrentUser)
            Dim archiveMessage As String = ""
            Dim archiveFailed As Boolean = False
            ' An archive failure does not undo the approval; its text is appended to the message
            ' and turns the tone to error.
            Try
                archiveMessage = LabResultPrinting.ArchiveApprovedRequest(context, CurrentUser)
            Catch archiveEx As Exception
                archiveFailed = True
                archiveMessage = "لم تُحفظ نسخة التقرير في الأرشيف: " & archiveEx.Message
            End Try
            LoadPage()
            RestoreFocus(bill)

            Dim message As String = If(published.Item1 > 0,
                "صودق على " & published.Item1.ToString(Globalization.CultureInfo.CurrentCulture) & " تحليل باسمك؛ يمكنك الطباعة الآن.",
                "لا توجد نتائج محفوظة جديدة للمصادقة في هذا الطلب.")
            If published.Item2 > 0 Then
                message &= " " & published.Item2.ToString(Globalization.CultureInfo.CurrentCulture) & " تحليل بلا نتيجة محفوظة بعد."
            End If
            If LeftCurrentFilter(bill) Then message &= " تجد الطلب في فلتر «مصادق»."
            SetGuidance(message & If(archiveMessage.Length > 0, " " & archiveMessage, ""), If(archiveFailed, "error", "published"))
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabWorklist.ApproveClicked", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ' Re-syncs the request's snapshots before certifying it.
    Private Sub RefreshChangedBeforeApproval(ByVal context As MedicalServiceContext)
        Try
            ' Only the exception type name is traced, not its message.
            LabResultService.SyncRequestSnapshots(context, CurrentUser)
        Catch ex As Exception
            Trace.TraceWarning("Lab snapshot sync: " & ex.GetType().Name)
        End Try
    End Sub

    Private Sub RevokeRequestClicked()
        Try
            Dim context As MedicalServiceContext = FocusedContext()
            Dim bill As Long = Convert.ToInt64(FocusedRow()("FatoraID"), Globalization.CultureInfo.InvariantCulture)
            ' Anything but Yes leaves the approvals in place; the revocation passes an empty
            ' reason.
            If DevExpress.XtraEditors.XtraMessageBox.Show(Me, "إلغاء مصادقة كل تحاليل الطلب؟ لن تُطبع حتى تُصادق من جديد.", "إلغاء مصادقة الطلب", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return

            Dim revoked As Integer = LabResultService.RevokeRequest(context, "", CurrentUser)
            LoadPage()
            RestoreFocus(bill)
            SetGuidance("أُلغيت مصادقة " & revoked.ToString(Globalization.CultureInfo.CurrentCulture) & " تحليل؛ لن تُطبع حتى تُصادق من جديد.", "sample")
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabWorklist.RevokeRequestClicked", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub GroupedPrintClicked(sender As Object, e As EventArgs) Handles BtnGroupedPrint.Click
        ' Guards against a click on a disabled button; printing then works like PrintClicked.
        If Not BtnGroupedPrint.Enabled Then Return
        Try
            Dim report As Long = CurrentRequestReportId(FocusedContext())
            If report <= 0 Then Throw New InvalidOperationException("لم تُتح نتيجة لهذه الخدمة بعد.")
            LabResultPrinting.PreviewGrouped(ConnectionString, report, CurrentUser, Me)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabWorklist.GroupedPrintClicked", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub LabelClicked(sender As Object, e As EventArgs) Handles BtnLabel.Click
        Try
            Dim context As MedicalServiceContext = FocusedContext()
            If HasSeveralTubes(context) Then
                OpenTubes(context, Nothing, 0)
                Return
            End If
            LabResultPrinting.PrintSpecimenLabels(ConnectionString, New List(Of Long) From {FocusedSpecimenId(context)}, CurrentUser, Me, False)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabWorklist.LabelClicked", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Function CurrentRequestReportId(ByVal context As MedicalServiceContext) As Long
        ' Returns the first positive report id in service order, or 0.
        For Each service In LabResultService.ReadRequestServices(context, CurrentUser)
            Dim report As Long = LabResultService.ReadCurrentReportId(service, CurrentUser)
            If report > 0 Then Return report
        Next
        Return 0
    End Function

    Private Sub DisplayStatus(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) Handles View.CustomColumnDisplayText
        If e.Column Is ColStatus Then
            Dim row As DataRow = Nothing
            ' The view reports a data-source index, which is turned into a handle to fetch the
            ' row. Without a row, the raw value decides between cancelled and under processing.
            If e.ListSourceRowIndex >= 0 Then row = View.GetDataRow(View.GetRowHandle(e.ListSourceRowIndex))
            If row IsNot Nothing Then
                ' The display text mirrors the worklist swatch of the state.
                e.DisplayText = StateText(row)
            ElseIf Convert.ToString(e.Value, Globalization.CultureInfo.InvariantCulture) = "Cancelled" Then
                e.DisplayText = "ملغى"
            Else
                e.DisplayText = "تحت الإجراء"
            End If
        ElseIf e.Column Is ColSpecimen Then
            Dim value As String = Convert.ToString(e.Value, Globalization.CultureInfo.InvariantCulture)
            ' Specimen values show only as rejected or recorded; an empty value keeps its default
            ' display text.
            If value = StateRejected Then
                e.DisplayText = "مرفوضة"
            ElseIf value.Length > 0 Then
                e.DisplayText = "مسجلة"
            End If
        End If
    End Sub

    ' The accent of a request state (warning = under processing, success =
    ' approved, danger = specimen rejected): swatch, row tint and status-cell
    ' text color all derive from it, so the three agree by construction.
    Friend Shared Function WorklistAccent(ByVal state As String) As Color
        Select Case state
            Case StateApproved
                Return VelratoWorkspaceThemeHelper.SuccessColor
            Case StateRejected
                Return VelratoWorkspaceThemeHelper.DangerColor
            Case Else
                Return VelratoWorkspaceThemeHelper.WarningColor
        End Select
    End Function

    Friend Shared Function RowTint(ByVal accent As Color) As Color
        ' Blends the window color toward the accent, by 35% on dark themes and 18% on light ones.
        Return VelratoWorkspaceThemeHelper.Blend(VelratoWorkspaceThemeHelper.WindowColor, accent, If(VelratoWorkspaceThemeHelper.IsDarkTheme, 0.35F, 0.18F))
    End Function

    Private Sub RowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles View.RowStyle
        If Not View.IsDataRow(e.RowHandle) Then Return

        Dim row As DataRow = View.GetDataRow(e.RowHandle)
        Dim back As Color = Color.Empty
        ' Rows without all three status columns pass Color.Empty to the style helper.
        If row IsNot Nothing AndAlso row.Table.Columns.Contains("Status") AndAlso
                                     row.Table.Columns.Contains("SpecimenStatus") AndAlso row.Table.Columns.Contains("ReportStatus") Then
            back = RowTint(WorklistAccent(RequestState(row)))
        End If

        SilaLabChrome.ApplyStateRowStyle(View, e, back)
    End Sub

    Private Sub RepaintSelection(sender As Object, e As EventArgs) Handles View.FocusedRowChanged, View.SelectionChanged
        ' Repainting all rows lets RowStyle and ApprovalCellStyle, which depend on focus and
        ' selection, redraw the row that lost focus.
        View.InvalidateRows()
    End Sub

    Private Sub ApprovalCellStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles View.RowCellStyle
        ' Only the status cell of data rows whose table has ApprovedCount is made bold.
        If e.Column IsNot ColStatus OrElse Not View.IsDataRow(e.RowHandle) Then Return

        Dim row As DataRow = View.GetDataRow(e.RowHandle)
        Dim hasProgress As Boolean = row IsNot Nothing AndAlso row.Table.Columns.Contains("ApprovedCount")
        If Not hasProgress Then Return

        e.Appearance.FontStyleDelta = FontStyle.Bold
        e.Appearance.Options.UseFont = True
        ' Focused and selected rows keep the selection colors, and under-processing rows keep the
        ' default text color. Other states take an accent text color that stays readable on their
        ' tint.
        If e.RowHandle <> View.FocusedRowHandle AndAlso Not View.IsRowSelected(e.RowHandle) Then
            Dim state As String = RequestState(row)
            If state <> StateUnderProcess Then
                Dim accent As Color = WorklistAccent(state)
                e.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetAccentTextColor(RowTint(accent), accent)
                e.Appearance.Options.UseForeColor = True
            End If
        End If
    End Sub

    Private Sub ApplyLegendColors()
        ' Legend swatches use the same accent and tint as the rows, so they match the grid.
        LegendProgress.Appearance.BackColor = RowTint(WorklistAccent(StateUnderProcess))
        LegendDone.Appearance.BackColor = RowTint(WorklistAccent(StateApproved))
        LegendRejected.Appearance.BackColor = RowTint(WorklistAccent(StateRejected))
    End Sub

    ''' <summary>
    ''' Sets a legend label to a fixed 104 by 21 box with centered right-to-left text and its own
    ''' back color.
    ''' </summary>
    Private Shared Sub ConfigureLegend(ByVal label As DevExpress.XtraEditors.LabelControl, ByVal controlName As String, ByVal caption As String)
        label.Name = controlName
        label.Text = caption
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Size = New Size(104, 21)
        label.Margin = New Padding(3, 1, 3, 1)
        label.Appearance.Options.UseTextOptions = True
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.Options.UseBackColor = True
        label.RightToLeft = RightToLeft.Yes
    End Sub

End Class
