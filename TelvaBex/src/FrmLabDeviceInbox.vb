' A DevExpress form that lists device messages and values that did not reach a patient, and lets
' staff link, reprocess, ignore or map them. It works in two modes: given a RequestContext it
' shows only that request's values, and otherwise it shows the clinic's unresolved messages above
' the values of the focused message. Shown resolves settings and starts ReloadAsync, which fetches
' on a worker thread, binds the grids and refreshes the summary. Every action goes through
' RunAsync, which runs the service call off the UI thread, reloads with the same focus kept, and
' records that something changed.
Imports DevExpress.Utils
Imports DevExpress.Data
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Public Class FrmLabDeviceInbox
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Left empty, this is filled on Shown from the request context or from the clinic SQL default.
    ''' </summary>
    Public Property ConnectionString As String = String.Empty
    ''' <summary>
    ''' Used only when RequestContext is Nothing. If it is not positive, the inbox shows a warning
    ''' and loads nothing on Shown.
    ''' </summary>
    Public Property ClinicID As Long
    ''' <summary>طلب بعينته عند الفتح من شاشة طلب واحد؛ عندها تتغير الشاشة إلى انتباه ذلك الطلب وحده.</summary>
    Public Property RequestContext As MedicalServiceContext

    ''' <summary>
    ''' Set once on Shown. It controls whether the map-code command is shown and enabled, and
    ''' whether unmapped-code rows show a "tell the lab administrator" hint instead.
    ''' </summary>
    Private canConfigure As Boolean
    ''' <summary>
    ''' True while RunAsync is running. UpdateCommands then disables every command, so a second
    ''' action cannot start on stale focus.
    ''' </summary>
    Private busy As Boolean
    ''' <summary>
    ''' Set after any successful action, or after the request editor was opened. It is exposed
    ''' through Changed.
    ''' </summary>
    Private changedAny As Boolean

    ''' <summary>
    ''' Rows of unresolved messages for the clinic. It stays Nothing in request mode, where
    ''' ShowSummary never reads it.
    ''' </summary>
    Private messages As DataTable
    ''' <summary>
    ''' The table currently bound to ValuesGrid. It is Nothing when no message is focused.
    ''' </summary>
    Private values As DataTable
    ''' <summary>
    ''' Incremented at the start of every reload. A load whose captured number no longer matches was
    ''' overtaken by a newer one and must not bind its results.
    ''' </summary>
    Private loadVersion As Integer
    ''' <summary>
    ''' True while ReloadAsync rebinds MessagesGrid. MessageFocusChanged then does nothing, because
    ''' ReloadAsync loads the values itself and passes its own keepResult.
    ''' </summary>
    Private rebindingMessages As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>هل قُبلت قيمة من الجهاز أدت ربطًا أو تجاهلًا في هذه الجلسة؛ تحدّث شاشتَي المريض والطلب فعلًا.</summary>
    Public ReadOnly Property Changed As Boolean
        Get
            Return changedAny
        End Get
    End Property

    Private ReadOnly Property RequestScope As Boolean
        Get
            Return RequestContext IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Read on the UI thread before each Task.Run, so worker lambdas receive a plain number rather
    ''' than calling back into shared state.
    ''' </summary>
    Private ReadOnly Property CurrentUser As Long
        Get
            Return MedicalClinicalSql.UserNo()
        End Get
    End Property

    ''' <summary>
    ''' Checked after every await, because the form may have been closed while a query or dialog was
    ''' pending.
    ''' </summary>
    Private Function IsLive() As Boolean
        Return Not IsDisposed AndAlso Not Disposing
    End Function

    ''' <summary>
    ''' Switches the three right-hand command buttons between labelled and icon-only. It also runs
    ''' on every resize.
    ''' </summary>
    Friend Sub ArrangeCommands() Handles MyBase.Resize
        ' Resize can fire while InitializeComponent is still running, before the buttons exist.
        If BtnRefresh Is Nothing Then
            Return
        End If
        ' The scale is taken from the rendered button height against a 41-pixel base and never
        ' drops below 1. For example, a height of 82 gives a scale of 2.0, so the form is narrow
        ' below 2360 pixels. Icon-only buttons are then 102 pixels wide.
        Dim scaleFactor As Double = Math.Max(1.0, BtnRefresh.Height / 41.0)
        Dim narrow As Boolean = ClientSize.Width < CInt(1180 * scaleFactor)
        For Each commandButton As SimpleButton In {BtnMapCode, BtnOpenResults, BtnRefresh}
            ' The full caption is kept in AccessibleName and the wide width in Tag, so Tag must
            ' hold an integer for every one of these buttons.
            commandButton.Text = If(narrow, "", commandButton.AccessibleName)
            commandButton.Width = CInt(If(narrow, 51, CInt(commandButton.Tag)) * scaleFactor)
            commandButton.ImageOptions.Location = If(narrow, ImageLocation.MiddleCenter, ImageLocation.MiddleRight)
        Next
    End Sub

    ''' <summary>
    ''' Adds display-only columns to a freshly fetched table and binds it. keepResult re-focuses
    ''' that ResultID if it is still present. A Nothing table clears the grid.
    ''' </summary>
    Private Sub BindValues(ByVal table As DataTable, ByVal keepResult As Long)
        If table IsNot Nothing Then
            table.Columns.Add("DeviceText", GetType(String))
            table.Columns.Add("ValueWithUnit", GetType(String))
            For Each result As DataRow In table.Rows
                Dim deviceCode As String = Convert.ToString(result("DeviceCode"), System.Globalization.CultureInfo.InvariantCulture)
                Dim deviceName As String = Convert.ToString(result("DeviceName"), System.Globalization.CultureInfo.CurrentCulture)
                ' Gives, for example, "Analyzer (GLU)" when a name exists, or just "GLU" when it
                ' does not.
                result("DeviceText") = If(deviceName.Length > 0, deviceName & " (" & deviceCode & ")", deviceCode)
                Dim unitText As String = Convert.ToString(result("UnitText"), System.Globalization.CultureInfo.CurrentCulture)
                ' A unit beginning with "?" or the Unicode replacement character gets that first
                ' character replaced by "µ". The rest of the unit text is kept.
                If unitText.StartsWith("?", StringComparison.Ordinal) OrElse unitText.StartsWith("�", StringComparison.Ordinal) Then
                    unitText = "µ" & unitText.Substring(1)
                End If
                ' Wraps value and unit in left-to-right marks, so text such as "5.2 mg/dL" keeps
                ' its order inside the right-to-left layout.
                result("ValueWithUnit") = ChrW(&H200E) & Convert.ToString(result("ValueText"), System.Globalization.CultureInfo.CurrentCulture) & If(unitText.Length > 0, " " & unitText, "") & ChrW(&H200E)
                ' A value with no mapped test still gets a readable test name: the device name, or
                ' failing that the device code.
                If Convert.ToString(result("TestName"), System.Globalization.CultureInfo.CurrentCulture).Length = 0 Then
                    result("TestName") = If(deviceName.Length > 0, deviceName, deviceCode)
                End If
                If Not result.IsNull("ReceivedAt") Then
                    ' The stored time is treated as UTC and shown in local time.
                    result("ReceivedAt") = DateTime.SpecifyKind(CDate(result("ReceivedAt")), DateTimeKind.Utc).ToLocalTime()
                End If
            Next
            ' Clears the row states left by the display edits above, so the table does not look
            ' modified.
            table.AcceptChanges()
        End If
        values = table
        ValuesGrid.DataSource = values
        If keepResult > 0 AndAlso values IsNot Nothing Then
            ' LocateByValue gives a negative handle when the result is gone, for example after it
            ' was applied. In that case focus is left where the grid put it.
            Dim rowHandle As Integer = ValuesView.LocateByValue("ResultID", keepResult)
            If rowHandle >= 0 Then
                ValuesView.FocusedRowHandle = rowHandle
                ValuesView.MakeRowVisible(rowHandle)
            End If
        End If
    End Sub

    ''' <summary>المرشد الذي يخبر بالحقيقة: ما ينتظرك من الجهاز، وما أصبح جاهزًا في شاشة الطلب.</summary>
    Private Sub ShowSummary()
        ' Every value with status Pending counts as ready at the request screen. Every other
        ' status, whatever it is, counts as needing action.
        Dim needsAction As Integer = 0
        Dim readyAtRequest As Integer = 0
        If values IsNot Nothing Then
            For Each result As DataRow In values.Rows
                If Convert.ToString(result("Status"), System.Globalization.CultureInfo.InvariantCulture) = "Pending" Then
                    readyAtRequest += 1
                Else
                    needsAction += 1
                End If
            Next
        End If
        ' In request mode the guidance counts values. The list of messages is not used there.
        If RequestScope Then
            If needsAction = 0 AndAlso readyAtRequest = 0 Then
                SilaLabChrome.SetGuidance(StatusLabel, "لا شيء ينتظرك من الجهاز لهذا الطلب.", LabGuidanceKind.Success)
            Else
                SilaLabChrome.SetGuidance(StatusLabel,
                    "قيم تحتاج تدخلًا: " & needsAction.ToString(System.Globalization.CultureInfo.CurrentCulture) &
                    " · جاهزة للمراجعة في شاشة الطلب: " & readyAtRequest.ToString(System.Globalization.CultureInfo.CurrentCulture) & ".",
                    If(needsAction > 0, LabGuidanceKind.Warning, LabGuidanceKind.Normal))
            End If
            Return
        End If
        ' In clinic mode only the number of listed messages is reported. The values of the focused
        ' message are not counted.
        Dim waiting As Integer = If(messages Is Nothing, 0, messages.Rows.Count)
        SilaLabChrome.SetGuidance(StatusLabel,
            If(waiting = 0,
               "لا شيء ينتظرك من الأجهزة: كل الرسائل وصلت إلى مرضاها.",
               "رسائل لم تصل إلى المريض: " & waiting.ToString(System.Globalization.CultureInfo.CurrentCulture) &
               "؛ اختر الرسالة واقرأ السبب، ثم «ربط بعينة» أو «إعادة معالجة» أو «تجاهل»."),
            If(waiting = 0, LabGuidanceKind.Success, LabGuidanceKind.Warning))
    End Sub

    ''' <summary>
    ''' In request mode there is no message grid, so the message identity comes from the focused
    ''' value row. Zero means nothing is focused.
    ''' </summary>
    Private Function FocusedMessageId() As Long
        If RequestScope Then
            Dim valueRow As DataRow = ValuesView.GetFocusedDataRow()
            Return If(valueRow Is Nothing, 0, Convert.ToInt64(valueRow("MessageID"), System.Globalization.CultureInfo.InvariantCulture))
        End If
        Dim row As DataRow = MessagesView.GetFocusedDataRow()
        Return If(row Is Nothing, 0, Convert.ToInt64(row("MessageID"), System.Globalization.CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' In request mode the message status is in the value row's MessageStatus column. In clinic
    ''' mode it is the message row's own Status.
    ''' </summary>
    Private Function FocusedMessageStatus() As String
        If RequestScope Then
            Dim valueRow As DataRow = ValuesView.GetFocusedDataRow()
            Return If(valueRow Is Nothing, "", Convert.ToString(valueRow("MessageStatus"), System.Globalization.CultureInfo.InvariantCulture))
        End If
        Dim row As DataRow = MessagesView.GetFocusedDataRow()
        Return If(row Is Nothing, "", Convert.ToString(row("Status"), System.Globalization.CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' The focused row's SampleID is passed to the tube picker as a starting hint. It is empty when
    ''' nothing is focused.
    ''' </summary>
    Private Function FocusedSampleHint() As String
        If RequestScope Then
            Dim valueRow As DataRow = ValuesView.GetFocusedDataRow()
            Return If(valueRow Is Nothing, "", Convert.ToString(valueRow("SampleID"), System.Globalization.CultureInfo.CurrentCulture))
        End If
        Dim row As DataRow = MessagesView.GetFocusedDataRow()
        Return If(row Is Nothing, "", Convert.ToString(row("SampleID"), System.Globalization.CultureInfo.CurrentCulture))
    End Function

    ''' <summary>تفعيل الأوامر حسب ما يُسمح به للرسالة والقيمة المحددتين؛ الإقدام لا يُتاح عندما لا يكون له أثر.</summary>
    Private Sub UpdateCommands()
        Dim messageStatus As String = FocusedMessageStatus()
        Dim valueRow As DataRow = ValuesView.GetFocusedDataRow()
        Dim valueStatus As String = If(valueRow Is Nothing, "", Convert.ToString(valueRow("Status"), System.Globalization.CultureInfo.InvariantCulture))
        ' Linking is allowed only for messages that are Parsed, Quarantine, Ignored or Received.
        ' Any other or empty status disables both link buttons.
        Dim bindable As Boolean = (messageStatus = "Parsed" OrElse messageStatus = "Quarantine" OrElse
                                   messageStatus = "Ignored" OrElse messageStatus = "Received")
        BtnLinkHere.Enabled = If(busy, False, bindable)
        BtnLinkOther.Enabled = If(busy, False, bindable)
        ' A single value can be ignored only while it is Pending, Quarantine or Unrequested.
        BtnIgnoreValue.Enabled = Not busy AndAlso (valueStatus = "Pending" OrElse valueStatus = "Quarantine" OrElse valueStatus = "Unrequested")
        BtnIgnoreMessage.Enabled = Not busy AndAlso (messageStatus = "Parsed" OrElse messageStatus = "Quarantine")
        BtnReprocess.Enabled = Not busy AndAlso (messageStatus = "Quarantine" OrElse messageStatus = "Ignored")
        BtnMapCode.Enabled = Not busy AndAlso canConfigure AndAlso valueRow IsNot Nothing
        ' Opening results needs a value already attached to a medical service.
        BtnOpenResults.Enabled = Not busy AndAlso valueRow IsNot Nothing AndAlso Not valueRow.IsNull("MedicalServiceID")
        BtnRefresh.Enabled = Not busy
        ' This runs after ShowSummary on every reload. A user who cannot configure therefore sees
        ' this instruction in place of the summary while an unmapped-code value is focused.
        If valueRow IsNot Nothing AndAlso Not canConfigure AndAlso
           Convert.ToString(valueRow("StatusReason"), System.Globalization.CultureInfo.CurrentCulture).StartsWith("كود الجهاز غير مربوط", StringComparison.Ordinal) Then
            SilaLabChrome.SetGuidance(StatusLabel,
                "الكود «" & Convert.ToString(valueRow("DeviceCode"), System.Globalization.CultureInfo.InvariantCulture) & "» غير مربوط بحقل؛ أبلغ مسؤول إعداد المختبر ليربطه ثم اضغط «إعادة معالجة».",
                LabGuidanceKind.Warning)
        End If
    End Sub

    Private Sub ValueFocusChanged(ByVal sender As Object, ByVal e As FocusedRowChangedEventArgs) Handles ValuesView.FocusedRowChanged
        UpdateCommands()
    End Sub

    Private Sub LinkHereClicked(ByVal sender As Object, ByVal e As EventArgs) Handles BtnLinkHere.Click
        LinkTo(RequestContext)
    End Sub

    Private Sub LinkOtherClicked(ByVal sender As Object, ByVal e As EventArgs) Handles BtnLinkOther.Click
        ' Passes no request context, so the picker is not tied to the current request.
        LinkTo(Nothing)
    End Sub

    ''' <summary>
    ''' Only the Status column is translated. Any status not listed keeps its raw text.
    ''' </summary>
    Private Sub DisplayStatus(ByVal sender As Object, ByVal e As CustomColumnDisplayTextEventArgs) Handles ValuesView.CustomColumnDisplayText
        If e.Column.FieldName = "Status" Then
            Select Case Convert.ToString(e.Value, System.Globalization.CultureInfo.InvariantCulture)
                Case "Pending" : e.DisplayText = "بانتظار المراجعة"
                Case "Quarantine" : e.DisplayText = "تحتاج تدخلاً"
                Case "Unrequested" : e.DisplayText = "غير مطلوب"
                Case "Applied" : e.DisplayText = "طُبقت"
                Case "Ignored" : e.DisplayText = "متجاهلة"
                Case "Superseded" : e.DisplayText = "استُبدلت"
            End Select
        End If
    End Sub

    Private Sub ValueRowStyle(ByVal sender As Object, ByVal e As RowStyleEventArgs) Handles ValuesView.RowStyle
        If ValuesView.IsDataRow(e.RowHandle) Then
            Dim result As DataRow = ValuesView.GetDataRow(e.RowHandle)
            If result IsNot Nothing Then
                ' Pending rows get the warning tint. Every other status gets the danger tint.
                Dim tint As Color = If(Convert.ToString(result("Status"), System.Globalization.CultureInfo.InvariantCulture) = "Pending",
                                       VelratoWorkspaceThemeHelper.WarningColor,
                                       VelratoWorkspaceThemeHelper.DangerColor)
                e.Appearance.BackColor = FrmLabWorklist.RowTint(tint)
                e.Appearance.Options.UseBackColor = True
            End If
        End If
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Escape closes the form, and F5 refreshes just as the Refresh button does, keeping the
        ' current focus.
        If keyData = Keys.Escape Then
            Close()
            Return True
        End If
        If keyData = Keys.F5 Then
            RefreshClicked(Me, EventArgs.Empty)
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Async Sub InboxShown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        ' Permissions are configured before CanConfigureLaboratory is asked.
        MedicalServicePermissions.Configure()
        If String.IsNullOrWhiteSpace(ConnectionString) Then
            ConnectionString = If(RequestContext Is Nothing, MedicalClinicalSql.ConnectionString(), RequestContext.ConnectionString)
        End If
        canConfigure = MedicalSpecialtySettingsService.CanConfigureLaboratory()
        BtnMapCode.Visible = canConfigure
        BtnLinkHere.Visible = RequestScope
        BtnOpenResults.Visible = Not RequestScope
        ' Request mode hides the messages group and gives the whole body to the values. Row 0
        ' collapses to zero height and row 1 takes 100 percent.
        If RequestScope Then
            HeaderLabel.Text = "وارد الجهاز — " & RequestContext.SickName & " | طلب " & RequestContext.FatoraID.ToString(System.Globalization.CultureInfo.CurrentCulture)
            ValuesGroup.Text = "قيم هذا الطلب"
            MessagesGroup.Visible = False
            Body.RowStyles(0).SizeType = SizeType.Absolute
            Body.RowStyles(0).Height = 0
            Body.RowStyles(1).SizeType = SizeType.Percent
            Body.RowStyles(1).Height = 100
        ElseIf ClinicID <= 0 Then
            SilaLabChrome.SetGuidance(StatusLabel, "اختر قسم المختبر أولًا.", LabGuidanceKind.Warning)
            ' Returns without loading. Commands are still updated, so with nothing focused only
            ' Refresh is enabled.
            UpdateCommands()
            Return
        End If
        ArrangeCommands()
        Await ReloadAsync(0, 0)
    End Sub

    Private Async Function ReloadAsync(ByVal keepMessage As Long, ByVal keepResult As Long) As Task
        ' Reads the connection, user and scope on the UI thread before the worker call. Lambdas
        ' passed to Task.Run must not touch the form.
        Dim version As Integer = Threading.Interlocked.Increment(loadVersion)
        Dim connection As String = ConnectionString
        Dim sessionUserNo As Long = CurrentUser
        Try
            If RequestScope Then
                Dim request As MedicalServiceContext = RequestContext
                Dim requestValues As DataTable = Await Task.Run(Function() LabDeviceIngestService.ReadRequestAttention(connection, sessionUserNo, request))
                ' Drops the result if the form closed or a newer reload started during the query.
                If Not IsLive() OrElse version <> loadVersion Then Return
                BindValues(requestValues, keepResult)
            Else
                Dim clinic As Long = ClinicID
                Dim messageTable As DataTable = Await Task.Run(Function() LabDeviceIngestService.ReadAttentionMessages(connection, sessionUserNo, clinic))
                If Not IsLive() OrElse version <> loadVersion Then Return
                messageTable.Columns.Add("PatientText", GetType(String))
                For Each message As DataRow In messageTable.Rows
                    If Not message.IsNull("ReceivedAt") Then
                        ' The same UTC-to-local conversion as for values is applied to message
                        ' receipt times.
                        message("ReceivedAt") = DateTime.SpecifyKind(CDate(message("ReceivedAt")), DateTimeKind.Utc).ToLocalTime()
                    End If
                    Dim sampleCode As String = Convert.ToString(message("SampleCode"), System.Globalization.CultureInfo.CurrentCulture)
                    ' Messages without a sample show a fixed "no sample" label. Otherwise they
                    ' show the sample code followed by the patient name.
                    message("PatientText") = If(sampleCode.Length = 0, "بلا عينة", sampleCode & " — " & Convert.ToString(message("SickName"), System.Globalization.CultureInfo.CurrentCulture))
                Next
                messageTable.AcceptChanges()
                messages = messageTable
                rebindingMessages = True
                ' Try/Finally makes sure the suppression flag is cleared even if binding throws.
                ' Otherwise message focus changes would stop loading values.
                Try
                    MessagesGrid.DataSource = messages
                    If keepMessage > 0 Then
                        Dim messageRow As Integer = MessagesView.LocateByValue("MessageID", keepMessage)
                        If messageRow >= 0 Then MessagesView.FocusedRowHandle = messageRow
                    End If
                Finally
                    rebindingMessages = False
                End Try
                ' Loads the values for whichever message is focused after rebinding. That is the
                ' kept message if it was found, otherwise the grid's default focus.
                Await LoadMessageValuesAsync(keepResult)
            End If
            ShowSummary()
        Catch ex As Exception
            ' Any failure in loading, binding or value loading ends up here as a danger message.
            ' The Finally still updates the commands.
            If IsLive() Then SilaLabChrome.SetGuidance(StatusLabel, "تعذر تحميل الوارد: " & ex.Message, LabGuidanceKind.Danger)
        Finally
            If IsLive() Then UpdateCommands()
        End Try
    End Function

    ''' <summary>
    ''' Fetches the values of the focused message. With no message focused it clears the values grid
    ''' instead.
    ''' </summary>
    Private Async Function LoadMessageValuesAsync(ByVal keepResult As Long) As Task
        Dim focusedMessage As Long = FocusedMessageId()
        If focusedMessage <= 0 Then
            BindValues(Nothing, 0)
            Return
        End If
        Dim connection As String = ConnectionString
        Dim sessionUserNo As Long = CurrentUser
        Dim attention As DataTable = Await Task.Run(Function() LabDeviceIngestService.ReadMessageAttention(connection, sessionUserNo, focusedMessage))
        ' If the user moved to another message during the query, the stale result is discarded.
        ' The newer focus change loads its own values.
        If IsLive() AndAlso FocusedMessageId() = focusedMessage Then BindValues(attention, keepResult)
    End Function

    Private Async Sub MessageFocusChanged(ByVal sender As Object, ByVal e As FocusedRowChangedEventArgs) Handles MessagesView.FocusedRowChanged
        ' The message grid is hidden in request mode. During a rebind, ReloadAsync handles value
        ' loading itself.
        If RequestScope OrElse rebindingMessages Then
            Return
        End If
        Try
            Await LoadMessageValuesAsync(0)
        Catch ex As Exception
            If IsLive() Then SilaLabChrome.SetGuidance(StatusLabel, ex.Message, LabGuidanceKind.Danger)
        Finally
            If IsLive() Then UpdateCommands()
        End Try
    End Sub

    ''' <summary>
    ''' Runs a service call on the thread pool and returns the text to show on success. keepMessage
    ''' and keepResult are passed to the reload so the user stays on the same rows. An exception
    ''' leaves changedAny unchanged.
    ''' </summary>
    Private Async Function RunAsync(ByVal work As Func(Of String), ByVal keepMessage As Long, ByVal keepResult As Long) As Task
        busy = True
        UpdateCommands()
        Try
            Dim outcome As String = Await Task.Run(work)
            ' Set before the IsLive check, so Changed still reports the action even if the form
            ' closed during the call.
            changedAny = True
            If IsLive() Then
                Await ReloadAsync(keepMessage, keepResult)
                ' The outcome is shown after the reload because ReloadAsync's ShowSummary would
                ' otherwise overwrite it. An empty outcome leaves the summary in place.
                If IsLive() AndAlso outcome.Length > 0 Then
                    SilaLabChrome.SetGuidance(StatusLabel, outcome, LabGuidanceKind.Success)
                End If
            End If
        Catch ex As Exception
            If IsLive() Then SilaLabChrome.SetGuidance(StatusLabel, ex.Message, LabGuidanceKind.Danger)
        Finally
            ' Cleared in Finally, so a failed action never leaves every command disabled.
            busy = False
            If IsLive() Then UpdateCommands()
        End Try
    End Function

    ''' <summary>
    ''' Links the focused message to a sample chosen in the tube picker. The picker is scoped to the
    ''' given request, or unscoped when it is Nothing. The user confirms the described target before
    ''' Restage runs.
    ''' </summary>
    Private Async Sub LinkTo(ByVal request As MedicalServiceContext)
        Dim message As Long = FocusedMessageId()
        If message <= 0 Then Return
        Try
            ' The clinic for the picker comes from the request in request mode, otherwise from
            ' ClinicID.
            Dim eiadaNo As Long = If(RequestScope, RequestContext.EiadaNo, ClinicID)
            Dim sampleCode As String
            Using picker As New FrmLabTubePicker With {
                .ConnectionString = ConnectionString, .ClinicID = eiadaNo, .RequestContext = request, .SampleHint = FocusedSampleHint()}
                ' Cancelling the picker leaves everything unchanged.
                If picker.ShowDialog(Me) <> DialogResult.OK Then Return
                sampleCode = picker.SelectedSampleCode
            End Using
            Dim connection As String = ConnectionString
            Dim sessionUserNo As Long = CurrentUser
            Dim target As String = Await Task.Run(Function() LabDeviceIngestService.DescribeLinkTarget(connection, sessionUserNo, message, sampleCode))
            If Not IsLive() Then Return
            If XtraMessageBox.Show(Me,
                "ستُربط الرسالة بالعينة " & target & "." & Environment.NewLine & "هل هذه هي العينة الصحيحة؟",
                "ربط الرسالة بعينة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                ' Declining the confirmation makes no change and only reports that nothing was
                ' linked.
                SilaLabChrome.SetGuidance(StatusLabel, "لم تُربط الرسالة.", LabGuidanceKind.Normal)
                Return
            End If
            Await RunAsync(Function()
                               ' Restage returning "Parsed" means every value is ready. Any other
                               ' result still counts as linked, but some values need attention.
                               Return If(LabDeviceIngestService.Restage(connection, sessionUserNo, message, sampleCode) = "Parsed",
                                         "رُبطت الرسالة بالعينة؛ القيم جاهزة للمراجعة في شاشة الطلب.",
                                         "رُبطت الرسالة لكن بعض القيم ما زالت تحتاج تدخلًا (كود غير مربوط أو تحليل غير مطلوب).")
                           End Function, message, 0)
        Catch ex As Exception
            If IsLive() Then SilaLabChrome.SetGuidance(StatusLabel, "تعذر الربط: " & ex.Message, LabGuidanceKind.Danger)
        End Try
    End Sub

    Private Async Sub IgnoreValueClicked(ByVal sender As Object, ByVal e As EventArgs) Handles BtnIgnoreValue.Click
        Dim result As DataRow = ValuesView.GetFocusedDataRow()
        If result Is Nothing Then Return
        ' Whitespace or an empty reason cancels. The reason is sent as typed.
        Dim reason As String = XtraInputBox.Show("سبب تجاهل هذه القيمة وحدها (بقية قيم الرسالة لا تتغير):", "تجاهل القيمة", String.Empty)
        If String.IsNullOrWhiteSpace(reason) Then Return
        Dim connection As String = ConnectionString
        Dim sessionUserNo As Long = CurrentUser
        Dim resultId As Long = Convert.ToInt64(result("ResultID"), System.Globalization.CultureInfo.InvariantCulture)
        ' The owning message is kept focused, so its remaining values stay visible after the
        ' reload.
        Dim message As Long = Convert.ToInt64(result("MessageID"), System.Globalization.CultureInfo.InvariantCulture)
        Await RunAsync(Function()
                           LabDeviceIngestService.IgnoreValue(connection, sessionUserNo, resultId, reason)
                           Return "تم تجاهل القيمة."
                       End Function, message, 0)
    End Sub

    Private Async Sub IgnoreMessageClicked(ByVal sender As Object, ByVal e As EventArgs) Handles BtnIgnoreMessage.Click
        Dim message As Long = FocusedMessageId()
        If message <= 0 Then Return
        ' A blank reason cancels. Afterwards no message or result is kept focused.
        Dim reason As String = XtraInputBox.Show("سبب تجاهل الرسالة كلها؛ كل قيمها لن تصل إلى المريض (يبقى نصها الخام محفوظًا):", "تجاهل الرسالة", String.Empty)
        If String.IsNullOrWhiteSpace(reason) Then Return
        Dim connection As String = ConnectionString
        Dim sessionUserNo As Long = CurrentUser
        Await RunAsync(Function()
                           LabDeviceIngestService.IgnoreMessage(connection, sessionUserNo, message, reason)
                           Return "تم تجاهل الرسالة."
                       End Function, 0, 0)
    End Sub

    Private Async Sub ReprocessClicked(ByVal sender As Object, ByVal e As EventArgs) Handles BtnReprocess.Click
        Dim message As Long = FocusedMessageId()
        If message <= 0 Then Return
        Dim connection As String = ConnectionString
        Dim sessionUserNo As Long = CurrentUser
        Await RunAsync(Function()
                           Dim outcome As String = LabDeviceIngestService.Reprocess(connection, sessionUserNo, message)
                           ' "Parsed" and "NoSpecimen" get specific messages. Any other outcome is
                           ' reported as partly resolved.
                           Select Case outcome
                               Case "Parsed"
                                   Return "أُعيدت المعالجة؛ القيم جاهزة للمراجعة في شاشة الطلب."
                               Case "NoSpecimen"
                                   Return "لا أنبوب مطابق لهذه الرسالة؛ اربطها بالعينة أولًا من «ربط بعينة»."
                               Case Else
                                   Return "أُعيدت المعالجة؛ بعض القيم ما زالت تحتاج تدخلًا (راجع السبب)."
                           End Select
                       End Function, message, 0)
    End Sub

    Private Async Sub MapCodeClicked(ByVal sender As Object, ByVal e As EventArgs) Handles BtnMapCode.Click
        Dim result As DataRow = ValuesView.GetFocusedDataRow()
        ' The button is hidden without configure rights; the check here covers direct calls.
        If result Is Nothing OrElse Not canConfigure Then Return
        Dim message As Long = Convert.ToInt64(result("MessageID"), System.Globalization.CultureInfo.InvariantCulture)
        Dim instrument As Long = Convert.ToInt64(result("InstrumentID"), System.Globalization.CultureInfo.InvariantCulture)
        Dim eiadaNo As Long = If(RequestScope, RequestContext.EiadaNo, ClinicID)
        ' Opens the device centre on the focused value's instrument with its code list, so the
        ' unmapped code can be mapped. The dialog result is not checked.
        Using picker As New FrmLabDeviceCenter With {.ConnectionString = ConnectionString, .ClinicID = eiadaNo, .InstrumentID = instrument, .OpenCodes = True}
            picker.ShowDialog(Me)
        End Using
        If Not IsLive() Then Return
        ' Status is read after the dialog closes, from whatever row is focused now.
        Dim status As String = FocusedMessageStatus()
        ' Quarantined or ignored messages are reprocessed at once so a new mapping takes effect.
        ' Other messages are only reloaded.
        If status = "Quarantine" OrElse status = "Ignored" Then
            ReprocessClicked(sender, e)
        Else
            Await ReloadAsync(message, 0)
        End If
    End Sub

    Private Async Sub OpenResultsClicked(ByVal sender As Object, ByVal e As EventArgs) Handles BtnOpenResults.Click
        Dim result As DataRow = ValuesView.GetFocusedDataRow()
        If result Is Nothing OrElse result.IsNull("MedicalServiceID") Then Return
        Try
            ' MedicalServiceID must hold a Guid; the cast fails otherwise and is reported through
            ' the Catch below.
            Dim request As MedicalServiceContext = MedicalServiceExecutionService.LoadContext(
                ConnectionString, DirectCast(result("MedicalServiceID"), Guid), CurrentUser)
            Using screen As New FrmLabRequestEditor
                screen.RequestContext = request
                screen.ShowDialog(Me)
            End Using
            ' Marked as changed whether or not anything was edited in the request editor.
            changedAny = True
            If Not IsLive() Then Return
            Await ReloadAsync(FocusedMessageId(), 0)
        Catch ex As Exception
            If IsLive() Then SilaLabChrome.SetGuidance(StatusLabel, "تعذر فتح النتائج: " & ex.Message, LabGuidanceKind.Danger)
        End Try
    End Sub

    Private Async Sub RefreshClicked(ByVal sender As Object, ByVal e As EventArgs) Handles BtnRefresh.Click
        Dim result As DataRow = ValuesView.GetFocusedDataRow()
        ' Keeps both the focused message and the focused result across the reload. Zero is passed
        ' for the result when no value row is focused.
        Await ReloadAsync(FocusedMessageId(), If(result Is Nothing, 0, Convert.ToInt64(result("ResultID"), System.Globalization.CultureInfo.InvariantCulture)))
    End Sub
End Class
