' Shows a dialog that assigns a follow-up activity to one agent for a list of parties. The
' constructor seeds the party table with ids only, and the form's Shown event fills the lookups
' and resolves missing party names. The add and remove buttons edit the bound table. Assign
' validates the inputs, collects the checked parties, sends one AssignActivities call, stores the
' returned ids and closes with OK. Every user action runs through SafeRun, which reports any
' exception without closing the form.
Imports DevExpress.XtraEditors

''' <summary>
''' Manager action — "Assign agent". Creates follow-up tasks for the chosen agent
''' on one or more customers through SilaCrmService.AssignActivities; the agent
''' is notified of the new assignment.
''' </summary>
Public Class FrmCrmAssign
    Inherits XtraForm

    ReadOnly service As SilaCrmService
    ''' <summary>
    ''' Deal and case ids are passed unchanged to AssignActivities; they are 0 when the caller omits
    ''' them.
    ''' </summary>
    ReadOnly initialDeal As Long
    ReadOnly initialCase As Long
    ''' <summary>
    ''' Holds ID and Name columns and is bound to PartiesList; rows added by the constructor keep an
    ''' empty Name until LoadLookups fills it.
    ''' </summary>
    ReadOnly parties As New DataTable
    ''' <summary>
    ''' CreatedIds exposes this same list, so the caller sees whatever Assign added.
    ''' </summary>
    ReadOnly createdList As New List(Of Long)

    ''' <summary>Ids returned by the assignments made in this dialog.</summary>
    Public ReadOnly Property CreatedIds As List(Of Long)
        Get
            Return createdList
        End Get
    End Property

    Public Sub New(service As SilaCrmService, crmPartyIds As IEnumerable(Of Long),
                   Optional dealId As Long = 0, Optional caseId As Long = 0,
                   Optional defaultName As String = "")
        InitializeComponent()
        Me.service = service
        initialDeal = dealId
        initialCase = caseId
        parties.Columns.Add("ID", GetType(Long))
        parties.Columns.Add("Name", GetType(String))
        If crmPartyIds IsNot Nothing Then
            For Each pid As Long In crmPartyIds
                ' Skips non-positive ids and duplicates; for ids 5, 5, 0, 7 only rows 5 and 7 are
                ' added.
                If pid > 0 AndAlso Not parties.AsEnumerable().Any(Function(r) CLng(r("ID")) = pid) Then
                    parties.Rows.Add(pid, "")
                End If
            Next
        End If
        If Not String.IsNullOrWhiteSpace(defaultName) Then NameEdit.Text = defaultName
        ' The due date defaults to tomorrow at the current time of day.
        DueEdit.DateTime = DateTime.Now.AddDays(1)
        VelratoCrmUi.Attach(Me, Nothing)
        ' Service calls are deferred until the form is shown, so a failure there is reported
        ' through SafeRun.
        AddHandler Me.Shown, Sub() SafeRun(AddressOf LoadLookups)
    End Sub

    ''' <summary>
    ''' Assign raises ArgumentException for bad input, and this catch shows that message in the
    ''' status label and an error dialog while the dialog stays open.
    ''' </summary>
    Private Sub SafeRun(action As Action)
        Try
            action()
        Catch ex As Exception
            StatusLabel.Text = ex.Message
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmCrmAssign", Me, ex.Message, MessageBoxIcon.Hand, "")
        End Try
    End Sub

    Private Sub LoadLookups()
        ConfigureLookup(RepEdit)
        ConfigureLookup(TypeEdit)
        ConfigureLookup(PriorityEdit)
        RepEdit.Properties.DataSource = SilaCrmDesktop.ReferenceData(service, "OwnerUser", 0)
        TypeEdit.Properties.DataSource = SilaCrmDesktop.ReferenceData(service, "ActivityTypeId", 0)
        PriorityEdit.Properties.DataSource = FrmCrmEditor.OptionsFor("Priority", "Activity")
        ' The priority starts at Normal, the same value Assign falls back to when the lookup is
        ' cleared.
        PriorityEdit.EditValue = "Normal"

        ' Default the activity type to the first one.
        If TypeEdit.Properties.DataSource IsNot Nothing Then
            Dim types As DataTable = DirectCast(TypeEdit.Properties.DataSource, DataTable)
            If types.Rows.Count > 0 Then
                TypeEdit.EditValue = types.Rows(0)("ID")
            End If
        End If

        ' Resolve missing names of the parties passed to the constructor.
        For Each row As DataRow In parties.Rows
            ' Only blank names are read from the service; rows added through the picker already
            ' carry a name.
            If Convert.ToString(row("Name")) = "" Then
                row("Name") = CStr(service.Read("Party", CLng(row("ID")))("Name"))
            End If
        Next
        PartiesList.DataSource = parties
        StatusLabel.Text = "حدد المندوب والعملاء ثم اضغط «تكليف»؛ يصل المندوب تنبيه فور الحفظ."
    End Sub

    ''' <summary>
    ''' Expects a data source with ID and Name columns; ID is the stored value and Name is shown and
    ''' searched.
    ''' </summary>
    Private Shared Sub ConfigureLookup(lookup As LookUpEdit)
        lookup.Properties.ValueMember = "ID"
        lookup.Properties.DisplayMember = "Name"
        lookup.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Name", "الاسم"))
        lookup.Properties.SearchMode = DevExpress.XtraEditors.Controls.SearchMode.AutoSearch
        ' A "clear value" (cross) button, so the lookup can be emptied explicitly.
        lookup.Properties.Buttons.Clear()
        lookup.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        lookup.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete))
        AddHandler lookup.ButtonClick,
            Sub(sender As Object, args As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs)
                If args.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Delete Then lookup.EditValue = Nothing
            End Sub
    End Sub

    Private Sub BtnAddCustomer_Click(sender As Object, e As EventArgs) Handles BtnAddCustomer.Click
        SafeRun(Sub()
                    Using picker As New FrmCrmPickParty()
                        ' A cancelled picker or a non-positive id leaves the list unchanged.
                        If picker.ShowDialog(Me) <> DialogResult.OK OrElse picker.SelectedPartyId <= 0 Then Return
                        ' Duplicates are checked against the id returned by EnsureCrmParty, not
                        ' against the picked id.
                        Dim partyId As Long = SilaCrmCustomerFileData.EnsureCrmParty(service, picker.SelectedPartyId)
                        If Not parties.AsEnumerable().Any(Function(r) CLng(r("ID")) = partyId) Then
                            parties.Rows.Add(partyId, CStr(service.Read("Party", partyId)("Name")))
                            StatusLabel.Text = "أُضيف العميل إلى قائمة التكليف."
                        Else
                            StatusLabel.Text = "العميل موجود في القائمة."
                        End If
                    End Using
                End Sub)
    End Sub

    ''' <summary>
    ''' Removes every checked row plus the focused row. For example, with item 1 checked and item 3
    ''' focused, it deletes 3 then 1 and reports 2.
    ''' </summary>
    Private Sub BtnRemoveParty_Click(sender As Object, e As EventArgs) Handles BtnRemoveParty.Click
        SafeRun(Sub()
                    Dim removed As Integer
                    Dim selected As Integer = PartiesList.SelectedIndex
                    ' Walking backwards keeps the indexes that are still to be visited valid after
                    ' each deletion.
                    For i As Integer = PartiesList.ItemCount - 1 To 0 Step -1
                        If PartiesList.GetItemChecked(i) OrElse i = selected Then
                            DirectCast(PartiesList.GetItem(i), DataRowView).Row.Delete()
                            removed += 1
                        End If
                    Next
                    StatusLabel.Text = If(removed = 0, "حدد عميلًا في القائمة ثم «إزالة».", "أُزيل " & removed.ToString("n0") & " من قائمة التكليف.")
                End Sub)
    End Sub

    Private Sub BtnAssign_Click(sender As Object, e As EventArgs) Handles BtnAssign.Click
        SafeRun(AddressOf Assign)
    End Sub

    Private Sub Assign()
        If RepEdit.EditValue Is Nothing Then Throw New ArgumentException("اختر المندوب")
        If TypeEdit.EditValue Is Nothing Then Throw New ArgumentException("اختر نوع المتابعة")
        If DueEdit.EditValue Is Nothing OrElse IsDBNull(DueEdit.EditValue) Then Throw New ArgumentException("حدد الموعد")
        If String.IsNullOrWhiteSpace(NameEdit.Text) Then Throw New ArgumentException("الموضوع مطلوب")

        Dim partyIds As New List(Of Long)
        ' Only checked items are assigned; the focused row alone does not count here, unlike in
        ' the removal handler.
        For i As Integer = 0 To PartiesList.ItemCount - 1
            If PartiesList.GetItemChecked(i) Then partyIds.Add(CLng(DirectCast(PartiesList.GetItem(i), DataRowView)("ID")))
        Next
        If partyIds.Count = 0 Then Throw New ArgumentException("حدد عميلًا واحدًا على الأقل من القائمة")

        Dim due As DateTime = DueEdit.DateTime
        Dim priority As String = If(PriorityEdit.EditValue Is Nothing, "Normal", CStr(PriorityEdit.EditValue))
        Dim notes As String = If(String.IsNullOrWhiteSpace(NotesEdit.Text), Nothing, NotesEdit.Text.Trim())

        ' The picked due time is treated as local and sent as UTC; for example, 10:00 at UTC+3
        ' becomes 07:00 UTC.
        createdList.AddRange(service.AssignActivities(partyIds,
            Convert.ToInt64(RepEdit.EditValue), Convert.ToInt64(TypeEdit.EditValue),
            DateTime.SpecifyKind(due, DateTimeKind.Local).ToUniversalTime(), priority,
            NameEdit.Text.Trim(), notes, initialDeal, initialCase))
        ' The count is the size of createdList after AddRange, that is, the number of ids the
        ' service returned.
        StatusLabel.Text = "كُلِّف بها " & createdList.Count.ToString("n0") & " من العملاء؛ سيصل المندوب تنبيه «تكليف جديد»."
        ' Closing with OK tells the caller it can read CreatedIds.
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub BtnCancel_Click(sender As Object, e As EventArgs) Handles BtnCancel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub
End Class
