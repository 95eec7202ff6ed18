' Shows a grid of shortcut buttons on tab pages and serves two modes selected by OpenType. In
' "Set" mode, clicking a button binds the pending ItemID to it, and double-clicking removes that
' binding. In "Get" mode, clicks are queued against the current invoice context, and
' CompletePendingEntriesForInvoice can drain that queue synchronously. FillButton reloads the
' bindings and tab captions in one batched query. It uses a load version counter so that results
' from a superseded load are discarded. When Home Assistant is configured, a throttled refresh
' then colours each bound button by its device state.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraLayout
Imports Newtonsoft.Json.Linq
Imports System.Net.Http
Imports System.Threading

Partial Public Class FrmShortCut
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns False while a click for the same invoice (or any invoice, when invoice is Nothing)
    ''' is mid-processing, and also while loading or processing is under way. Otherwise it stops the
    ''' timer and runs queued clicks inline until none remain for the invoice. A single failed step
    ''' makes it return False with the remaining entries still queued.
    ''' </summary>
    Friend Function CompletePendingEntriesForInvoice(ByVal invoice As FrmFatora) As Boolean
        If _processingShortcutContext IsNot Nothing AndAlso
           (invoice Is Nothing OrElse Object.ReferenceEquals(_processingShortcutContext.Invoice, invoice)) Then
            Return False
        End If

        If Not HasPendingEntriesForInvoice(invoice) Then
            Return True
        End If

        If IsLoadingShortcuts OrElse IsProcessingShortcutClicks Then
            Return False
        End If

        ShortcutClickTimer.Stop()
        Do While HasPendingEntriesForInvoice(invoice)
            If Not ProcessNextShortcutClick() Then
                Return False
            End If
        Loop

        Return True
    End Function

    ''' <summary>
    ''' Stops the timer before disposing it so no tick fires into a torn-down queue, then drops the
    ''' queue and the invoice references held by the form.
    ''' </summary>
    Private Sub DisposeShortcutQueue(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        ShortcutClickTimer.Stop()
        ShortcutClickTimer.Dispose()
        PendingShortcutClicks.Clear()
        _lastShortcutContext = Nothing
        FatoraForm = Nothing
    End Sub
    ''' <summary>
    ''' للتثبت مما إذا كانت الصفحة تحتوي على بيانات صنف أو إختصار
    ''' </summary>
    ''' <param name="Container">المرجع</param>
    ''' <returns>True: في حال توجد بيانات </returns>
    Private Function CheckIfPageHasData(ByVal Container As Control) As Boolean
        ' Searches depth-first through nested containers and stops at the first SimpleButton whose
        ' Tag is non-blank; an empty container yields False.
        For Each C As Control In Container.Controls
            If TypeOf C Is SimpleButton Then
                If C.Tag IsNot Nothing Then
                    If C.Tag.ToString.Trim <> "" Then Return True
                End If
            End If
            If C.HasChildren Then
                If CheckIfPageHasData(C) Then Return True
            End If
        Next
        Return False
    End Function
    Private Sub FrmShortCut_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Get mode starts with no selection, so a stale ItemID from an earlier Set session cannot
        ' leak into a pick.
        If OpenType = "Get" Then ItemID = 0
        ' The flag keeps each button from being subscribed twice when Load runs again; otherwise
        ' one click would raise the handler twice.
        If Not ShortcutButtonHandlersAttached Then
            Dim Buttons As New List(Of SimpleButton)
            CollectShortcutButtons(TabControl1, Buttons)

            For Each Button As Control In Buttons
                AddHandler Button.Click, AddressOf SimpleButton_Click
                AddHandler Button.DoubleClick, AddressOf SimpleButton_DoubleClick
            Next

            ShortcutButtonHandlersAttached = True
        End If

        ' Reloads only when the tab control lacks the loaded marker or the mode changed since the
        ' last load.
        If TabControl1.Tag <> ShortcutLoadedTag OrElse LastLoadedOpenType <> OpenType Then FillButton(TabControl1)
    End Sub

    Private Sub FrmShortCut_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Closing by the user only hides the form, so the instance, its queue and its timer stay
        ' alive for reuse.
        If e.CloseReason <> CloseReason.UserClosing Then Exit Sub
        e.Cancel = True
        Me.Hide()
    End Sub

    Private Sub SimpleButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim B As SimpleButton = TryCast(sender, SimpleButton)
        If IsNothing(B) Then Exit Sub

        If OpenType = "Set" Then
            If ItemID <> 0 Then
                ' An item may be bound to at most one button, so an ItemID already present in
                ' TblShortCut is rejected before anything is written.
                If OBJ.CheckRecordExsist("TblShortCut", "ItemID", ItemID, True) Then
                    XtraMessageBox.Show("عذراً... هذا الصنف محدد لزر أخر", "الإختصارات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    ' A button with an image already carries an item; answering No exits here and
                    ' leaves ItemID unchanged for another try.
                    If Not IsNothing(B.Image) Then
                        If XtraMessageBox.Show("يوجد صنف محدد لهذا الزر, هل تريد تغيره ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning,
                                               MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then Exit Sub
                    End If
                    Dim ButtonName As String = B.Name
                    ' Upserts the row keyed by ButtonName, so rebinding a button overwrites its
                    ' previous item instead of adding a second row.
                    ERR = OBJ.ReplaceFieldRow("TblShortCut", "ButtonName", ButtonName,
                                              New Dictionary(Of String, Object) From {{"ButtonName", ButtonName}, {"ItemID", ItemID}}, True)
                    If ERR <> "" Then
                            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ الإختصار" & vbNewLine & ERR.Trim, "FrmShortCut.SimpleButton_Click", Me, MessageBoxIcon.Error)
                    End If
                    FillButton(TabControl1)
                End If
                ' Reached after both the duplicate warning and a save attempt, so one assignment
                ' consumes the pending ItemID.
                ItemID = 0
                Return
            End If
        ElseIf OpenType = "Get" Then
            Dim SelectedItemID As Long = GetShortcutItemID(B)
            ' While shortcuts are still loading, a zero ID is queued anyway rather than dropped;
            ' after loading, unbound buttons are ignored.
            If SelectedItemID <> 0 OrElse IsLoadingShortcuts Then QueueShortcutClick(B.Name, SelectedItemID)
        End If
    End Sub

    Private Sub SimpleButton_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim B As SimpleButton = TryCast(sender, SimpleButton)
        ' Deletion applies only in Set mode and only to a button whose Tag holds a non-zero value.
        If Val(B.Tag) <> 0 AndAlso OpenType = "Set" Then
            If XtraMessageBox.Show("هل تريد تأكد حذف إختصار  ؟", "تأكيد الحذف", MessageBoxButtons.YesNo, MessageBoxIcon.Error,
                                   MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then Exit Sub
            ' Single quotes in the button name are doubled so the name stays inside the N'...'
            ' literal.
            OBJ.SqlCommand("DELETE FROM TblShortCut WHERE ButtonName=N'" & B.Name.Replace("'", "''") & "'", False)
            FillButton(TabControl1)
        End If
    End Sub



    Private Sub FrmSearch_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            ' The selection is cleared before closing, so a caller reading ItemID after Escape
            ' sees no item chosen.
            ItemID = 0
            Me.Close()
        End If
    End Sub

    Private Sub TabControl1_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles TabControl1.DoubleClick
        If OpenType <> "Get" AndAlso TabControl1.SelectedTabPage.Name <> Nothing Then
            Dim M As String = "الرجاء إدخال الإسم الجديد للصفحة [" & TabControl1.SelectedTabPage.Text & "]..."
            Dim N As String = "تعديل إسم الصفحة [" & TabControl1.SelectedTabPage.Text & "]"
            Dim S As String = XtraInputBox.Show(M, N, TabControl1.SelectedTabPage.Text)
            ' A cancelled or blank entry falls back to a caption built from the page name; for
            ' example, XtraTabPage3 becomes "الصفحة رقم 3".
            If IsNothing(S) OrElse S.Trim = "" Then S = TabControl1.SelectedTabPage.Name.Replace("XtraTabPage", "الصفحة رقم ")
            If Not IsNothing(S) AndAlso S.Trim <> "" Then
                ' Upserts the caption keyed by TabName, and the visible caption changes only when
                ' the save returns no error.
                ERR = OBJ.ReplaceFieldRow("TblTabControl", "TabName", TabControl1.SelectedTabPage.Name,
                                          New Dictionary(Of String, Object) From {{"TabName", TabControl1.SelectedTabPage.Name}, {"TabText", S}}, True)
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ إسم الصفحة" & vbNewLine & ERR.Trim, "FrmShortCut.TabControl1_DoubleClick", Me, MessageBoxIcon.Error)
                    Exit Sub
                End If
                TabControl1.SelectedTabPage.Text = S
            End If
        End If
    End Sub

    ''' <summary>
    ''' Holds the invoice a queued click belongs to, with its identifying numbers and connection.
    ''' Because it is a class, every request built from one context shares the same
    ''' InvalidNoticeShown flag.
    ''' </summary>
    Private Class ShortcutInvoiceContext
        Public Invoice As FrmFatora
        Public DocumentVersion As Long
        Public DocumentType As Long
        Public InvoiceID As Long
        Public ConnectionString As String
        Public InvalidNoticeShown As Boolean
    End Class

    ''' <summary>
    ''' Holds one queued click. The structure copies ButtonName and ItemID by value, while Context
    ''' stays a shared reference.
    ''' </summary>
    Private Structure ShortcutClickRequest
        Public ButtonName As String
        Public ItemID As Long
        Public Context As ShortcutInvoiceContext

        Public Sub New(ByVal buttonNameValue As String, ByVal itemIDValue As Long, ByVal contextValue As ShortcutInvoiceContext)
            ButtonName = buttonNameValue
            ItemID = itemIDValue
            Context = contextValue
        End Sub
    End Structure

    Private Async Function GetStatesAsync() As Task(Of Dictionary(Of String, String))
        ' Keys ignore case, so entity IDs match regardless of how they are written in the item
        ' data.
        Dim States As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        If Not IsHomeAssistantConfigured() Then Return States

        Try
            If client Is Nothing Then
                client = New HttpClient()
                ' The HttpClient is created once and reused, and the two-second timeout keeps a
                ' slow server from stalling the refresh for long.
                client.Timeout = TimeSpan.FromSeconds(2)
            End If
            ' The headers are rebuilt on every call so a changed token takes effect without
            ' recreating the client.
            client.DefaultRequestHeaders.Clear()
            client.DefaultRequestHeaders.Add("Authorization", "Bearer " & GetHomeAssistantToken())

            ' Trailing slashes are trimmed from the base URL so exactly one slash precedes
            ' api/states.
            Dim Response As HttpResponseMessage = Await client.GetAsync(GetHomeAssistantUrl().TrimEnd("/"c) & "/api/states")
            Response.EnsureSuccessStatusCode()
            Dim ResponseText As String = Await Response.Content.ReadAsStringAsync()
            Dim Entities As JArray = JArray.Parse(ResponseText)
            ' Each entity in the returned array adds one entity_id to state pair; a later
            ' duplicate ID overwrites an earlier one.
            For Each Entity As JObject In Entities
                Dim EntityID As String = Entity("entity_id").ToString()
                Dim EntityState As String = Entity("state").ToString()
                States(EntityID) = EntityState
            Next
        Catch ex As Exception
        End Try

        ' Any failure is swallowed, so callers receive an empty or partially filled map instead of
        ' an exception.
        Return States
    End Function

    Public Async Sub FillButton(ByVal Container As Object)
        ' A reload requested during a load is ignored rather than queued.
        If IsLoadingShortcuts Then Exit Sub
        Dim Host As Control = TryCast(Container, Control)
        If Host Is Nothing Then Exit Sub

        ' Each load takes a new version, and results arriving after a newer version or after
        ' disposal are dropped.
        Dim LoadVersion As Integer = Interlocked.Increment(ShortcutLoadVersion)
        IsLoadingShortcuts = True
        IsShortcutDataReady = False
        Dim Buttons As New List(Of SimpleButton)

        Try
            CollectShortcutButtons(Host, Buttons)
            ButtonByName.Clear()
            For Each Btn As SimpleButton In Buttons
                ' If two buttons share a name, the first one found keeps the lookup entry.
                If Not ButtonByName.ContainsKey(Btn.Name) Then ButtonByName.Add(Btn.Name, Btn)
            Next

            Me.UseWaitCursor = True
            Dim Names As New List(Of String)
            For Each Btn As SimpleButton In Buttons
                Names.Add("N'" & SqlLiteral(Btn.Name) & "'")
            Next

            ' With no buttons, IN (N'') keeps the statement valid.
            Dim NameList As String = If(Names.Count = 0, "N''", String.Join(",", Names.ToArray()))
            Dim ShortcutSql As String = "SELECT s.ButtonName, s.ItemID, i.ItemName, i.ItemSar, i.SmartDeviceID FROM TblShortCut s LEFT JOIN TblItem i ON i.ItemID=s.ItemID WHERE s.ButtonName IN (" & NameList & ")"
            Dim TabSql As String = "SELECT TabName, TabText FROM TblTabControl"
            Dim Result As DataSet = Await VelratoReadOnlyDataLoader.ExecuteDataSetBatchAsync(New String() {ShortcutSql, TabSql}, 30, CancellationToken.None)

            ' The finally block still clears the loading flag and the wait cursor on this early
            ' exit.
            If LoadVersion <> ShortcutLoadVersion OrElse Me.IsDisposed Then Exit Sub

            ApplyShortcutData(Buttons, GetDataTableOrEmpty(Result, 0), GetDataTableOrEmpty(Result, 1), LoadVersion)
            ' Cleared before the device refresh so clicks are treated as ready while slow Home
            ' Assistant calls continue.
            IsLoadingShortcuts = False

            If IsHomeAssistantConfigured() Then
                Await RefreshHomeAssistantStatesAsync(LoadVersion)
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmShortCut.FillButton", Me, ex.Message, MessageBoxIcon.Warning, "")
        Finally
            IsLoadingShortcuts = False
            Me.UseWaitCursor = False
        End Try
    End Sub

    Private Async Function RefreshHomeAssistantStatesAsync(ByVal loadVersion As Integer) As Task
        ' Skips the refresh when one is already running or the last one started under ten seconds
        ' ago. For example, a refresh at second 0 blocks the reload at second 7, but the reload at
        ' second 12 goes ahead.
        If Not IsHomeAssistantConfigured() OrElse IsRefreshingHomeAssistant OrElse (DateTime.Now - LastHomeAssistantRefresh).TotalSeconds < 10 Then Exit Function

        IsRefreshingHomeAssistant = True
        Try
            ' The timestamp is set before the request, so a failed request still counts toward the
            ' ten-second throttle.
            LastHomeAssistantRefresh = DateTime.Now
            Dim States As Dictionary(Of String, String) = Await GetStatesAsync()

            If loadVersion <> ShortcutLoadVersion OrElse Me.IsDisposed Then Exit Function

            For Each Pair As KeyValuePair(Of String, String) In SmartDeviceByButtonName
                Dim Btn As SimpleButton = Nothing
                ' A button is updated only if it still exists, its entity reported a state and its
                ' data row is known.
                If ButtonByName.TryGetValue(Pair.Key, Btn) AndAlso Btn IsNot Nothing AndAlso States.ContainsKey(Pair.Value) Then
                    Dim Row As DataRow = Nothing
                    If ButtonRowByName.TryGetValue(Pair.Key, Row) AndAlso Row IsNot Nothing Then
                        Dim DeviceState As String = States(Pair.Value)
                        ' Only "on" reads as occupied; "off" and any other state read as free,
                        ' although the colour differs by state.
                        Dim Info As String = "الحالـة: " & If(DeviceState = "on", "مشغول", "فارغ")

                        If DeviceState = "on" Then
                            Btn.ForeColor = Color.Green
                        ElseIf DeviceState = "off" Then
                            Btn.ForeColor = Color.Red
                        Else
                            Btn.ForeColor = SystemColors.ControlText
                        End If

                        ' A known end time wins; an "on" device with no end time is labelled as
                        ' open.
                        Dim EndTime As DateTime? = My.Forms.FrmFatora.GetEndTime(Pair.Value)
                        If EndTime.HasValue Then
                            Info &= vbNewLine & "الساعـة: " & EndTime.Value.ToShortTimeString()
                        ElseIf DeviceState = "on" Then
                            Info &= vbNewLine & "الساعة: مفتـوح"
                        End If

                        ' A null item name leaves the button text alone, while the colour set
                        ' above still applies.
                        If Not IsDBNull(Row("ItemName")) Then
                            Btn.Text = Row("ItemName").ToString() & vbNewLine & vbNewLine & Info
                        End If
                    End If
                End If
            Next
        Finally
            ' Reset in finally so a failure cannot block all later refreshes.
            IsRefreshingHomeAssistant = False
        End Try
    End Function

End Class
