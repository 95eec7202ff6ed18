' Edits one CRM record of the kind given by `kind`, where a `recordId` of 0 means the record has
' not been saved yet. The constructor stores the kind, the id and any parent ids, and hooks the
' layout handlers. It sizes and titles the window, builds the action rail from the kind, and
' defers data loading until the form is first shown. Every button handler goes through `Run`,
' which turns any exception into a failure dialog. Actions that need an existing record call
' `RequireSaved` first, so they stop by throwing rather than by returning a flag.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTab

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated>
Partial Public Class FrmCrmEditor : Inherits DevExpress.XtraEditors.XtraForm
    Private ReadOnly service As SilaCrmService
    Private ReadOnly kind As String
    ''' <summary>
    ''' Not ReadOnly, so it can change after construction; `SavedRecordId` exposes it, and
    ''' `ApplySavedState` treats any value above 0 as saved.
    ''' </summary>
    Private recordId As Long
    Private version As Byte()
    ''' <summary>
    ''' Keyed by field name; `PartyId` looks up the "PartyId" entry here.
    ''' </summary>
    Private ReadOnly editors As New Dictionary(Of String, BaseEdit)
    Public ReadOnly InitialValues As New Dictionary(Of String, Object)
    Private ReadOnly customEditors As New Dictionary(Of Long, BaseEdit)
    Private ReadOnly customKinds As New Dictionary(Of Long, String)
    ''' <summary>
    ''' Each of these is 0 when the caller omits the matching optional constructor argument.
    ''' </summary>
    Private ReadOnly initialParty, initialDeal, initialStage, initialCase As Long
    ''' <summary>
    ''' Holds the rail buttons collected by `ConfigureRail`; `ApplySavedState` shows or hides them
    ''' as a group.
    ''' </summary>
    Private ReadOnly savedActions As New List(Of SimpleButton)

    Private components As System.ComponentModel.IContainer
    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl, DescriptionLabel As DevExpress.XtraEditors.LabelControl, tabs As DevExpress.XtraTab.XtraTabControl, DataPage As DevExpress.XtraTab.XtraTabPage, FieldsPanel As TableLayoutPanel, AdvancedPage As DevExpress.XtraTab.XtraTabPage, AdvancedPanel As TableLayoutPanel, ChangesPage As DevExpress.XtraTab.XtraTabPage, ChangesGrid As DevExpress.XtraGrid.GridControl, ChangesView As DevExpress.XtraGrid.Views.Grid.GridView, ChangesEmpty As DevExpress.XtraEditors.LabelControl, MessagesPage As DevExpress.XtraTab.XtraTabPage, MessagesGrid As DevExpress.XtraGrid.GridControl, MessagesView As DevExpress.XtraGrid.Views.Grid.GridView, MessagesEmpty As DevExpress.XtraEditors.LabelControl, DocumentsPage As DevExpress.XtraTab.XtraTabPage, DocumentsGrid As DevExpress.XtraGrid.GridControl, DocumentsView As DevExpress.XtraGrid.Views.Grid.GridView, DocumentsEmpty As DevExpress.XtraEditors.LabelControl, BalancesPage As DevExpress.XtraTab.XtraTabPage, BalancesGrid As DevExpress.XtraGrid.GridControl, BalancesView As DevExpress.XtraGrid.Views.Grid.GridView, BalancesEmpty As DevExpress.XtraEditors.LabelControl, AttachmentsPage As DevExpress.XtraTab.XtraTabPage, AttachmentsGrid As DevExpress.XtraGrid.GridControl, AttachmentsView As DevExpress.XtraGrid.Views.Grid.GridView, AttachmentsEmpty As DevExpress.XtraEditors.LabelControl, ContactsListPage As DevExpress.XtraTab.XtraTabPage, ContactsListGrid As DevExpress.XtraGrid.GridControl, ContactsListView As DevExpress.XtraGrid.Views.Grid.GridView, ContactsListEmpty As DevExpress.XtraEditors.LabelControl, BtnAddContact As DevExpress.XtraEditors.SimpleButton, DealsListPage As DevExpress.XtraTab.XtraTabPage, DealsListGrid As DevExpress.XtraGrid.GridControl, DealsListView As DevExpress.XtraGrid.Views.Grid.GridView, DealsListEmpty As DevExpress.XtraEditors.LabelControl, BtnAddDeal As DevExpress.XtraEditors.SimpleButton, ActivitiesListPage As DevExpress.XtraTab.XtraTabPage, ActivitiesListGrid As DevExpress.XtraGrid.GridControl, ActivitiesListView As DevExpress.XtraGrid.Views.Grid.GridView, ActivitiesListEmpty As DevExpress.XtraEditors.LabelControl, BtnAddActivity As DevExpress.XtraEditors.SimpleButton, CasesListPage As DevExpress.XtraTab.XtraTabPage, CasesListGrid As DevExpress.XtraGrid.GridControl, CasesListView As DevExpress.XtraGrid.Views.Grid.GridView, CasesListEmpty As DevExpress.XtraEditors.LabelControl, BtnAddCase As DevExpress.XtraEditors.SimpleButton, buttons As FlowLayoutPanel, BtnSave As DevExpress.XtraEditors.SimpleButton, BtnSend As DevExpress.XtraEditors.SimpleButton, BtnNote As DevExpress.XtraEditors.SimpleButton, BtnActivity As DevExpress.XtraEditors.SimpleButton, BtnLinkDocument As DevExpress.XtraEditors.SimpleButton, BtnQuotation As DevExpress.XtraEditors.SimpleButton, BtnAttach As DevExpress.XtraEditors.SimpleButton, BtnContact As DevExpress.XtraEditors.SimpleButton, BtnNewDeal As DevExpress.XtraEditors.SimpleButton, BtnNewCase As DevExpress.XtraEditors.SimpleButton, BtnClose As DevExpress.XtraEditors.SimpleButton, StatusLabel As DevExpress.XtraEditors.LabelControl

    Public ReadOnly Property SavedRecordId As Long
        Get
            Return recordId
        End Get
    End Property

    ''' <summary>
    ''' `InitializeComponent` must run first because the handlers and labels below use designer
    ''' controls. `kind` and `recordId` are assigned before `ConfigureRail` because that method
    ''' reads both of them.
    ''' </summary>
    Public Sub New(s As SilaCrmService, entityKind As String, id As Long, Optional partyId As Long = 0, Optional dealId As Long = 0, Optional caseId As Long = 0, Optional stageId As Long = 0)
        InitializeComponent()
        initialStage = stageId
        service = s
        kind = entityKind
        recordId = id
        initialParty = partyId
        initialDeal = dealId
        initialCase = caseId
        AddHandler Me.FieldsPanel.SizeChanged, Sub() ArrangeFieldsPhone()
        AddHandler Me.AdvancedPanel.SizeChanged, Sub() ArrangeFieldsAdvanced()
        ' The height depends on whether the record is new: id 0 gives 1120x600, and any other id
        ' gives 1120x780.
        Me.Size = New Drawing.Size(1120, If(id = 0, 600, 780))
        Me.Text = WindowTitle()
        HeaderLabel.Text = Caption(kind)
        ConfigureRail()
        ' Loading waits for the `Shown` event, so it starts only after the window is first
        ' displayed, not during construction.
        AddHandler Shown, Sub() LoadDataAsync()
        VelratoCrmUi.Attach(Me, Nothing)
    End Sub

    Private Function WindowTitle() As String
        Return "علاقات العملاء | " & Caption(kind)
    End Function

    Private Sub ConfigureRail()
        ' This is true only for the four listed kinds. For example, with kind "Contact" every rail
        ' button below is hidden except `BtnQuotation` and the Party-only ones, which are false as
        ' well.
        Dim relationship = {"Party", "Deal", "Activity", "Case"}.Contains(kind)
        BtnSend.Visible = relationship
        BtnNote.Visible = relationship
        BtnActivity.Visible = relationship
        BtnLinkDocument.Visible = relationship
        BtnAttach.Visible = relationship
        BtnContact.Visible = kind = "Party"
        BtnNewDeal.Visible = kind = "Party"
        BtnNewCase.Visible = kind = "Party"
        BtnQuotation.Visible = kind = "Deal"
        ' Clearing first keeps the list from growing if this method runs again.
        savedActions.Clear()
        ' Only buttons whose `Visible` reads true at this point are collected, so later
        ' saved-state toggling never touches the buttons hidden for this kind.
        For Each b In {BtnSend, BtnNote, BtnActivity, BtnLinkDocument, BtnQuotation, BtnAttach, BtnContact, BtnNewDeal, BtnNewCase}
            If b.Visible Then savedActions.Add(b)
        Next
        ApplySavedState()
    End Sub

    Private Sub ApplySavedState()
        ' A new record (id 0) hides every collected action, and a saved one shows them.
        Dim saved = recordId > 0
        For Each b In savedActions
            b.Visible = saved
        Next
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        Run(AddressOf SaveRecord)
    End Sub

    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        Close()
    End Sub

    Private Sub BtnSend_Click(sender As Object, e As EventArgs) Handles BtnSend.Click
        ' Sends require a saved record. The compose dialog is modal, and once it closes, the
        ' details are reloaded and the theme is reapplied to the form.
        Run(Sub()
                RequireSaved()
                Using d As New FrmCrmCompose(service, kind, recordId)
                    d.ShowDialog(Me)
                End Using
                LoadDetails()
                VelratoCrmUi.ApplyTheme(Me)
            End Sub)
    End Sub

    Private Sub BtnNote_Click(sender As Object, e As EventArgs) Handles BtnNote.Click
        Run(AddressOf LogNote)
    End Sub

    Private Sub BtnActivity_Click(sender As Object, e As EventArgs) Handles BtnActivity.Click
        Run(AddressOf NewActivity)
    End Sub

    Private Sub BtnLinkDocument_Click(sender As Object, e As EventArgs) Handles BtnLinkDocument.Click
        Run(AddressOf LinkDocument)
    End Sub

    Private Sub BtnAttach_Click(sender As Object, e As EventArgs) Handles BtnAttach.Click
        Run(AddressOf AddAttachment)
    End Sub

    Private Sub BtnContact_Click(sender As Object, e As EventArgs) Handles BtnContact.Click
        Run(Sub() Child("Contact"))
    End Sub

    Private Sub BtnNewDeal_Click(sender As Object, e As EventArgs) Handles BtnNewDeal.Click
        Run(Sub() Child("Deal"))
    End Sub

    Private Sub BtnNewCase_Click(sender As Object, e As EventArgs) Handles BtnNewCase.Click
        Run(Sub() Child("Case"))
    End Sub

    Private Sub BtnQuotation_Click(sender As Object, e As EventArgs) Handles BtnQuotation.Click
        Run(Sub()
                RequireSaved()
                ' `BtnQuotation` is shown only for kind "Deal", so `recordId` here is that deal's
                ' id.
                SilaCrmDesktop.NewQuotation(Me, service, recordId)
            End Sub)
    End Sub

    ''' <summary>
    ''' Any exception from the action is caught and shown with a fixed Arabic message, the exception
    ''' text and the source tag "FrmCrmEditor.Run". It is not rethrown, so the form stays open.
    ''' </summary>
    Private Sub Run(action As Action)
        Try
            action()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmCrmEditor.Run", Me, ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Sub

    ''' <summary>
    ''' Throwing here aborts the caller's action inside `Run`. `service.Read` is then called for the
    ''' current kind and id, and any exception it raises stops the action the same way.
    ''' </summary>
    Private Sub RequireSaved()
        If recordId = 0 Then Throw New InvalidOperationException("احفظ السجل أولًا")
        service.Read(kind, recordId)
    End Sub

    ''' <summary>
    ''' Resolution order is: the record itself when the kind is "Party", then the "PartyId" editor
    ''' if it holds a value, then `initialParty`. For example, a Deal whose PartyId editor holds 42
    ''' yields 42, and an empty editor falls back to `initialParty`, which is 0 if none was passed.
    ''' </summary>
    Private Function PartyId() As Long
        If kind = "Party" Then Return recordId
        ' Both Nothing and DBNull count as empty. `Convert.ToInt64` throws if the editor holds a
        ' value it cannot convert.
        If editors.ContainsKey("PartyId") AndAlso editors("PartyId").EditValue IsNot Nothing AndAlso Not IsDBNull(editors("PartyId").EditValue) Then Return Convert.ToInt64(editors("PartyId").EditValue)
        Return initialParty
    End Function
End Class
