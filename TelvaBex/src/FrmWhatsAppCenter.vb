' Declares part of a DevExpress XtraForm: WithEvents fields for a group of session labels and text
' edits held in TableLayoutPanels, then private fields for runtime, archive, preview and
' attachment state. The private fields also hold in-flight flags, tick counters, generation
' counters and cancellation sources. Until assigned, the Booleans are False, the numbers are zero
' and the references are Nothing.
Imports System.ComponentModel
Imports System.Text.Json
Imports System.Threading
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraTab

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmWhatsAppCenter
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer

    Friend WithEvents ConnectionScroll As DevExpress.XtraEditors.XtraScrollableControl
    ''' <summary>
    ''' Because these fields are WithEvents, Visual Basic reattaches any Handles-clause handlers
    ''' whenever a new control is assigned to one of them.
    ''' </summary>
    Friend WithEvents LblConnectedNumberCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblSessionStateCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblLastRefreshCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SessionRow As TableLayoutPanel
    Friend WithEvents SessionGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents SessionLayout As TableLayoutPanel
    Friend WithEvents LblSessionNameCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtSessionName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblPhoneCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtPhone As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblExistingSessionCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtExistingSession As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblSessionNote As DevExpress.XtraEditors.LabelControl

    ''' <summary>
    ''' None of the fields from here down is WithEvents, so no Handles clause can bind to their
    ''' events.
    ''' </summary>
    Private _runtime As SilaWhatsAppCenterRuntime
    Private _archiveFiles As List(Of SilaWhatsAppArchiveFile)
    Private _archiveRecipient As String
    Private _archiveMessage As String
    Private _bulkSelectedAccountId As Long
    ''' <summary>
    ''' Nullable, so having no batch id (Nothing) can be told apart from holding any Guid value.
    ''' </summary>
    Private _activeBatchId As Guid?
    Private _currentSessionId As String
    Private _partnerCredentialConfigured As Boolean
    Private _deviceStateReader As Func(Of SilaWhatsAppCenterDeviceState)
    Private _individualPreview As VelratoWhatsAppCommandPreview
    Private _individualAttachmentSnapshot As SilaWhatsAppOutboxAttachment
    Private _individualPreparedAttachment As SilaWhatsAppOutboxAttachment
    Private _individualAttachmentPath As String
    Private _individualPreparedSourceKind As String
    Private _individualPreparedSourceId As String
    Private _individualPhoneNormalizationInvalid As Boolean
    ''' <summary>
    ''' Declared Long, so the counter has far more room before overflow than the Integer tick
    ''' counters below.
    ''' </summary>
    Private _individualVerificationGeneration As Long
    Private _individualVerificationInFlight As Boolean
    Private _individualCommandInFlight As Boolean
    Private _bulkPreview As VelratoWhatsAppBatchCommandPreview
    Private _bulkAttachmentSnapshot As SilaWhatsAppOutboxAttachment
    Private _bulkAttachmentPath As String
    Private _bulkPreviewFingerprint As String
    Private _bulkCommitInFlight As Boolean
    Private _bulkVerificationCancellation As CancellationTokenSource
    Private _bulkRowsGeneration As Long
    Private _qrRefreshInFlight As Boolean
    Private _qrStaleTicks As Integer
    ''' <summary>
    ''' Fixed at 20 and declared next to the _qrStaleTicks counter it is named for.
    ''' </summary>
    Private Const QrRenewTicks As Integer = 20
    Private _qrStatusFailureTicks As Integer
    ''' <summary>
    ''' Fixed at 8 and declared next to the _qrStatusFailureTicks counter.
    ''' </summary>
    Private Const QrStatusFailureLimit As Integer = 8
    Private _batchRefreshInFlight As Boolean
    Private _queueTechnicalOutboxId As Long
    Private _selectedQueueBatchId As Guid?
    Private _closing As Boolean
    Private _templateEditNew As Boolean
    Private _ruleEditNew As Boolean
    Private _configurationDirty As Boolean
    Private _sessionLoading As Boolean
    Private _operationInFlight As Boolean
    Private _advancedLoaded As Boolean
    Private _lastDeviceState As SilaWhatsAppCenterDeviceState
    Private _readIncomingConfirmed As Boolean
    ''' <summary>
    ''' Calling Cancel on this source signals every token taken from it.
    ''' </summary>
    Private _logLoadCancellation As CancellationTokenSource
    Private _logLoadVersion As Long
    Private _logsLoaded As Boolean

End Class
