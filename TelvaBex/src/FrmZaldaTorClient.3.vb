' Holds the support client form's working state and builds it from injected services and optional
' presets. The constructor stores the workflow, transport, entry point and company details, turns
' each optional string argument that is Nothing into an empty string, and keeps only non-blank
' attachment paths. It then sets up the start and stop icons for the voice button, attaches the
' voice and poll timer Tick handlers, and binds the ticket grid to a shared list before
' conversation presentation is set up.
Imports System.IO
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports Newtonsoft.Json
Imports DevExpress.XtraGrid.Views.Base
Imports ZaldaTor.Core

Partial Public Class FrmZaldaTorClient
    Inherits XtraForm

    Private _selectedStatus As String = String.Empty
    Private ReadOnly _initialLandingPolicy As New ZaldaTorInitialLandingPolicy()
    Private ReadOnly _stagedAttachments As New List(Of ZaldaTorPendingAttachment)()
    Private ReadOnly _operationGate As New ZaldaTorSingleFlightGate()
    Private ReadOnly _lifetimeCancellation As New System.Threading.CancellationTokenSource()
    ''' <summary>
    ''' The ledger lives under the per-user LocalApplicationData folder, in
    ''' TelvaBex\SupportUploadLedger.
    ''' </summary>
    Private ReadOnly _uploadLedger As New SupportUploadRequestLedger(
        IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TelvaBex", "SupportUploadLedger"))
    Private ReadOnly _voiceRecorder As New VelratoWaveRecorder(New SilaMciCommandExecutor(), Nothing, Nothing)
    Private ReadOnly _voicePlayerFactory As New ZaldaTorVoicePlayerFactory()
    Private ReadOnly _voiceCoordinator As New SupportVoiceRecordingCoordinator()
    ''' <summary>
    ''' Preview files go under LocalApplicationData\TelvaBex\SupportPreview, separate from the upload
    ''' ledger folder.
    ''' </summary>
    Private ReadOnly _attachmentOpener As New ZaldaTorAttachmentOpenService(
        IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TelvaBex", "SupportPreview"),
        New ZaldaTorDefaultFileLauncher())
    ''' <summary>
    ''' Ticks every 1000 ms; like the 10000 ms poll timer below, it is only given its Tick handler
    ''' in the constructor, not started.
    ''' </summary>
    Private ReadOnly _voiceTimer As New System.Windows.Forms.Timer() With {.Interval = 1000}
    Private ReadOnly _supportPollTimer As New System.Windows.Forms.Timer() With {.Interval = 10000}
    Private ReadOnly _notificationPlayer As New System.Media.SoundPlayer(My.Resources.notification)
    Private _voiceMode As String = String.Empty
    Private _voicePath As String = String.Empty
    Private _silentRustDeskId As String = String.Empty
    Private ReadOnly _remoteAccessSyncInFlight As New HashSet(Of Long)()
    Private ReadOnly _remoteAccessRetryAfterUtc As New Dictionary(Of Long, DateTime)()
    Private _pendingAttachmentPath As String = String.Empty
    Private ReadOnly _pendingAttachmentPaths As New List(Of String)()
    Private _presetSubject As String = String.Empty
    Private _presetDescription As String = String.Empty
    Private ReadOnly _ticketList As New BindingList(Of ZaldaTorTicketListItemViewModel)()
    Private _lastSupportFailureCaption As String = ""
    Private _lastSupportFailureCode As String = ""
    ''' <summary>
    ''' A fresh Guid is generated for each form instance as it is created.
    ''' </summary>
    Private _problemBundleID As Guid = Guid.NewGuid()
    Private _lastProblemBundleName As String = ""
    Private _problemStatusNote As String = ""

    ' ── Splitter position persistence ────────────────────────────────────────────
    Private ReadOnly _wantedSplitterPositions As New Dictionary(Of String, Integer)(StringComparer.Ordinal)

    Public Sub New(workflow As ZaldaTorSubmissionWorkflow, transport As ZaldaTorSqlTransport, entryPoint As SupportEntryPoint, companyKey As String, companyName As String, configurationDiagnostic As String, Optional attachmentPath As String = Nothing, Optional attachmentPaths As IList(Of String) = Nothing, Optional presetSubject As String = Nothing, Optional presetDescription As String = Nothing)
        InitializeComponent()
        _workflow = workflow
        _transport = transport
        _entryPoint = entryPoint
        ' If(x, String.Empty) turns Nothing into an empty string, so these fields, the single
        ' attachment path and the presets are never Nothing after construction.
        _companyKey = If(companyKey, String.Empty)
        _companyName = If(companyName, String.Empty)
        _configurationDiagnostic = If(configurationDiagnostic, String.Empty)
        _pendingAttachmentPath = If(attachmentPath, String.Empty)
        ' A Nothing list is skipped, and entries that are Nothing, empty or whitespace are dropped
        ' while order and duplicates are kept; for example {"a.txt", " ", "a.txt"} yields two
        ' entries.
        If attachmentPaths IsNot Nothing Then
            For Each path In attachmentPaths
                If Not String.IsNullOrWhiteSpace(path) Then
                    _pendingAttachmentPaths.Add(path)
                End If
            Next
        End If
        _presetSubject = If(presetSubject, String.Empty)
        _presetDescription = If(presetDescription, String.Empty)
        ' Keeps the designer-set image as the start icon, while the stop icon is parsed from SVG
        ' markup encoded as UTF-8 bytes.
        _voiceStartSvg = btnStageVoice.ImageOptions.SvgImage
        _voiceStopSvg = DevExpress.Utils.Svg.SvgImage.FromStream(New MemoryStream(System.Text.Encoding.UTF8.GetBytes(SupportVoiceStopIconSvg)))
        AddHandler _voiceTimer.Tick, AddressOf VoiceTimer_Tick
        AddHandler _supportPollTimer.Tick, AddressOf SupportPollTimer_Tick
        ' A BindingList raises list-change events, so items added to or removed from _ticketList
        ' show in the grid without rebinding.
        gridTickets.DataSource = _ticketList
        ' Runs last, after the grid is bound and every field above is set.
        InitializeConversationPresentation()
    End Sub

End Class
