' Declares the form's designer controls and the per-instance state that the other partial parts of
' the form share: ticket selection and the active ticket, conversation images and templates, voice
' recording, and the last support failure. Operations enter through BeginOperationAsync and leave
' through EndOperation. While they hold that gate they read and write these fields, and
' RefreshTicketsCoreAsync keeps the ticket fields current after each list load.
Option Strict On
Option Explicit On

Imports System.Data
Imports System.Net.Http
Imports System.Text.Json
Imports DevExpress.Utils
Imports DevExpress.Utils.Html
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports ZaldaTor.Core
Imports DevExpress.XtraReports.UI
Imports ZaldaTorReports
Imports DevExpress.XtraTab
Imports CalbeRo

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmZaldaTorClient
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Holds the client, agent and system pictures. EnsureConversationHtmlImages copies them into
    ''' the conversation image collection under the names client, velrato and system.
    ''' </summary>
    Friend WithEvents supportActorImages As DevExpress.Utils.SvgImageCollection
    Friend WithEvents lblTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblHeaderDescription As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SupportHeaderLayout As TableLayoutPanel
    ''' <summary>
    ''' ShowOutboxStatusAsync builds Text from the base text held in Tag plus an outbox suffix. Any
    ''' code that sets the base caption has to set Tag as well, or the next refresh overwrites it.
    ''' </summary>
    Friend WithEvents lblConnectionState As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblCompanyValue As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' The initial landing decision selects tabHistory or tabNewRequest here, and successfully
    ''' staging a problem bundle selects tabNewRequest.
    ''' </summary>
    Friend WithEvents tabsSupport As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents tabNewRequest As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents NewRequestSplit As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents NewRequestLayout As TableLayoutPanel
    Friend WithEvents btnAdditionalOptions As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents RequesterGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents RequesterLayout As TableLayoutPanel
    Friend WithEvents lblRequesterName As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' Besides naming the requester, this is the client-name fallback for the problem bundle when
    ''' both the company name and the activation key owner are blank.
    ''' </summary>
    Friend WithEvents txtRequesterName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents lblRequesterContact As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtRequesterContact As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ProblemGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ProblemLayout As TableLayoutPanel
    Friend WithEvents lblSubject As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' When the problem bundle is staged as an attachment, a blank subject is filled with a fixed
    ''' default before the user is sent to submit.
    ''' </summary>
    Friend WithEvents txtSubject As DevExpress.XtraEditors.TextEdit
    Friend WithEvents lblCategory As DevExpress.XtraEditors.LabelControl
    Friend WithEvents cmbCategory As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblPriority As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' btnSubmit_Click clamps the selected index with Math.Max before casting it to
    ''' SupportPriority, so with no selection (index -1) the request is sent with priority 0.
    ''' </summary>
    Friend WithEvents cmbPriority As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblDepartment As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtDepartment As DevExpress.XtraEditors.TextEdit
    Friend WithEvents lblDescription As DevExpress.XtraEditors.LabelControl
    Friend WithEvents memoDescription As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents ProblemRecordingGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ProblemRecordingLayout As TableLayoutPanel
    ''' <summary>
    ''' This field has no WithEvents, so a Handles clause cannot bind to it. Its events have to be
    ''' hooked with AddHandler and unhooked with RemoveHandler.
    ''' </summary>
    Friend StagedAttachmentsToggle As DevExpress.XtraEditors.ButtonsPanelControl.GroupBoxButton
    ''' <summary>
    ''' Before rebinding, RefreshTicketsCoreAsync reads the StableKey column of the DataTable bound
    ''' here. Rows whose keys were absent before the refresh count as new messages, which can play
    ''' the notification.
    ''' </summary>
    Friend WithEvents gridConversation As DevExpress.XtraGrid.GridControl
    ''' <summary>
    ''' Unlike the other grids on this form, the conversation uses an ItemsView. GridView members,
    ''' casts and events do not apply to it.
    ''' </summary>
    Friend WithEvents viewConversation As DevExpress.XtraGrid.Views.Items.ItemsView
    Friend WithEvents colConversationActorIcon As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colConversationActorName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colConversationCaption As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colConversationMessage As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colConversationTime As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents conversationPictureEdit As DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit
    Friend WithEvents conversationMessageMemo As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
    Friend WithEvents btnUnreadMessages As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ConversationComposerLayout As TableLayoutPanel
    ''' <summary>
    ''' ExecuteDetailActionAsync clears this box only after the action has succeeded and the form
    ''' can still be used, so a failed reply keeps the typed text.
    ''' </summary>
    Friend WithEvents txtCustomerResponse As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents ConversationVoiceStateHost As TableLayoutPanel
    Friend WithEvents lblVoiceRecordingState As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnRetryVoice As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnDiscardVoice As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnVoiceMessage As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnAddMessage As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents AttachmentGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents AttachmentLayout As TableLayoutPanel
    Friend WithEvents AttachmentCommandsLayout As TableLayoutPanel
    Friend WithEvents cmbAttachmentKind As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents AttachmentButtonsFlow As FlowLayoutPanel
    Friend WithEvents btnAttachmentAdd As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnAttachmentOpen As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnAttachmentSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents gridAttachments As DevExpress.XtraGrid.GridControl
    Friend WithEvents viewAttachments As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colAttId As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAttFileName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAttKind As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAttSize As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAttCreated As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Commands As TableLayoutPanel
    Friend WithEvents lblSupportStatus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnSubmit As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCollectedLog As DevExpress.XtraEditors.SimpleButton

    ''' <summary>
    ''' ReadOnly fields on this type can be assigned only in a constructor, and each instance keeps
    ''' them for its whole life.
    ''' </summary>
    Private ReadOnly _workflow As ZaldaTorSubmissionWorkflow
    ''' <summary>
    ''' When this is Nothing, RefreshTicketsCoreAsync skips the ticket list and shows only the
    ''' outbox status, and UploadBundleToActiveTicketAsync returns False.
    ''' </summary>
    Private ReadOnly _transport As ZaldaTorSqlTransport
    Private ReadOnly _entryPoint As ZaldaTor.Core.SupportEntryPoint
    Private ReadOnly _companyKey As String
    ''' <summary>
    ''' This is the first choice for the problem bundle's client name, ahead of the activation key
    ''' owner and the requester name.
    ''' </summary>
    Private ReadOnly _companyName As String
    Private ReadOnly _configurationDiagnostic As String
    ''' <summary>
    ''' RefreshTicketsCoreAsync sets this from the landing decision and resets the selection when
    ''' the ticket has left the list. Ticket details are loaded only while the value is above 0.
    ''' </summary>
    Private _selectedTicketId As Long
    ''' <summary>
    ''' Arrays compare by reference, so two row versions with equal bytes are still unequal under
    ''' Is. Checking them needs an element-by-element comparison. The field is Nothing until it is
    ''' assigned.
    ''' </summary>
    Private _selectedRowVersion() As Byte
    Private _selectedCommercialActionId As Long
    ''' <summary>
    ''' Holds the most recently updated ticket that can still accept conversation, with ties going
    ''' to the higher id, or 0 when there is none. Every list refresh replaces it.
    ''' </summary>
    Private _activeTicketId As Long
    ''' <summary>
    ''' ShowOutboxStatusAsync sets this from the outbox's pending count just before it calls
    ''' ApplyActiveTicketPolicy.
    ''' </summary>
    Private _hasPendingLocalTicket As Boolean
    Private _ticketListLoaded As Boolean
    Private _clientActorImage As System.Drawing.Image
    Private _agentActorImage As System.Drawing.Image
    Private _systemActorImage As System.Drawing.Image
    ''' <summary>
    ''' EnsureConversationHtmlImages fills this once and returns early while it is set.
    ''' DisposeActorImages disposes it and the three actor images, then sets them to Nothing so the
    ''' next call rebuilds them.
    ''' </summary>
    Private _conversationHtmlImages As ImageCollection
    Private _clientConversationTemplate As HtmlTemplate
    Private _velratoConversationTemplate As HtmlTemplate
    Private _systemConversationTemplate As HtmlTemplate
    Private _clientVoiceConversationTemplate As HtmlTemplate
    Private _velratoVoiceConversationTemplate As HtmlTemplate
    Private _neutralVoiceConversationTemplate As HtmlTemplate
    Private _conversationTemplateWidth As Integer
    Private _conversationScrollAdapter As ZaldaTorConversationItemsViewAdapter
    Private _conversationTicketId As Long
    Private _conversationUnreadCount As Integer
    ''' <summary>
    ''' Date values carry a Kind, but the type does not enforce UTC. Whatever assigns this field
    ''' decides which clock it reflects.
    ''' </summary>
    Private _voiceStartedAtUtc As Date
    Private _pendingVoiceUpload As PendingVoiceUpload
    Private _finishingVoice As Integer
    ''' <summary>
    ''' UpdateVoicePresentation shows the stop icon only when the coordinator asks for it and the
    ''' recording belongs to the new-request surface. In every other case it shows this start icon.
    ''' </summary>
    Private _voiceStartSvg As DevExpress.Utils.Svg.SvgImage
    Private _voiceStopSvg As DevExpress.Utils.Svg.SvgImage
    ''' <summary>
    ''' BeginOperationAsync refuses to start while this is True. It checks again after waiting for
    ''' the gate and releases the gate itself in that case.
    ''' </summary>
    Private _isClosing As Boolean
    ''' <summary>
    ''' The 18-unit square starts 7 units in on each axis, so it sits centred in the 32-unit view
    ''' box (7 + 18 + 7 = 32). The red fill is written inline, so the colour does not follow the
    ''' skin.
    ''' </summary>
    Private Const SupportVoiceStopIconSvg As String =
        "<svg xmlns='http://www.w3.org/2000/svg' viewBox='0 0 32 32'><rect x='7' y='7' width='18' height='18' rx='2' fill='#D11C1C'/></svg>"
    Private _applyingTicketList As Boolean
    Private _attachmentTable As DataTable
    ''' <summary>
    ''' Set to True once a problem bundle is built, because the bundle already carries an
    ''' environment snapshot. btnSubmit_Click then passes Nothing instead of capturing a second one.
    ''' </summary>
    Private _environmentSnapshotAttached As Boolean
    Private _supportAccessBlocked As Boolean
    ''' <summary>
    ''' When the problem bundle is built, this decides IncludeLastFailure, that is, whether the last
    ''' failure's trace goes into the bundle.
    ''' </summary>
    Private _supportConnectionFailed As Boolean
    ''' <summary>
    ''' PresentSupportFailure sets this. The problem bundle takes its Reference as the
    ''' DiagnosticReference, or an empty string while the field is Nothing.
    ''' </summary>
    Private _lastSupportFailure As SilaFailureRecord
    Private _lastSupportFailureUtc As Date
    Private _problemRecordStartIcon As DevExpress.Utils.Svg.SvgImage
    Private _layoutDirty As Boolean
    Private _applyingLayout As Boolean
End Class
