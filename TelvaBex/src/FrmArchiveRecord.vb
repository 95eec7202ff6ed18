' Hosts the archive window for one saved record: it lists the record's files in a grid with tile
' and detail views, previews the focused file, and offers commands to add, group, review and share
' files. Public properties carry the record identity and flags that gate writing. ConfigureService
' must run before any archive store is opened or entries are loaded, and then fixes the service
' identity for the life of the window. EnsureContext and CanWrite apply the same read-only rules,
' and ApplyAvailability turns those rules and the busy/scanning state into button and menu states.
Imports System.Text.Json
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.Collections.Concurrent
Imports System.Threading
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.WinExplorer
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraBars
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmArchiveRecord
    Inherits DevExpress.XtraEditors.XtraForm

    Private _TempDocumentID As Long
    ''' <summary>
    ''' Record key that EnsureContext compares with the open store's DocumentID; ConfigureService
    ''' fills it from the context's FatoraID.
    ''' </summary>
    Public Property TempDocumentID() As Long
        Get
            Return _TempDocumentID
        End Get
        Set(ByVal value As Long)
            _TempDocumentID = value
        End Set
    End Property

    Private _TempDocumentType As Long
    ''' <summary>
    ''' Record type that EnsureContext compares with the open store's DocumentType, so changing it
    ''' after the store is opened makes every guarded operation throw.
    ''' </summary>
    Public Property TempDocumentType() As Long
        Get
            Return _TempDocumentType
        End Get
        Set(ByVal value As Long)
            _TempDocumentType = value
        End Set
    End Property

    Private _ArchiveSourceKey As String = ""
    Public Property ArchiveSourceKey() As String
        Get
            Return _ArchiveSourceKey
        End Get
        Set(ByVal value As String)
            _ArchiveSourceKey = value
        End Set
    End Property

    Private _TempLblTitel As String = ""
    ''' <summary>
    ''' ConfigureService fills this from the service context's ItemName.
    ''' </summary>
    Public Property TempLblTitel() As String
        Get
            Return _TempLblTitel
        End Get
        Set(ByVal value As String)
            _TempLblTitel = value
        End Set
    End Property

    Private _TempSickNo As Boolean = False
    Public Property TempSickNo() As Boolean
        Get
            Return _TempSickNo
        End Get
        Set(ByVal value As Boolean)
            _TempSickNo = value
        End Set
    End Property

    Private _IsDocumentDon As Boolean
    ''' <summary>
    ''' When True, CanWrite returns False and EnsureContext(writable:=True) throws
    ''' UnauthorizedAccessException, whatever the service scope says.
    ''' </summary>
    Public Property IsDocumentDon() As Boolean
        Get
            Return _IsDocumentDon
        End Get
        Set(ByVal value As Boolean)
            _IsDocumentDon = value
        End Set
    End Property

    Private _CheckQRCode As Boolean
    ''' <summary>
    ''' ConfigureService always resets this to False.
    ''' </summary>
    Public Property CheckQRCode() As Boolean
        Get
            Return _CheckQRCode
        End Get
        Set(ByVal value As Boolean)
            _CheckQRCode = value
        End Set
    End Property

    Private _SavedServiceFiles As New System.Data.DataTable("SavedServiceFiles")
    ''' <summary>
    ''' Has no columns until ConfigureService adds the IDNumber, MedicalServiceID and FileName
    ''' schema, so callers reading it before configuration get an empty, columnless table.
    ''' </summary>
    Public ReadOnly Property SavedServiceFiles() As System.Data.DataTable
        Get
            Return _SavedServiceFiles
        End Get
    End Property

    ''' <summary>
    ''' Built once per type and shared by every open archive window.
    ''' </summary>
    Private Shared ReadOnly FolderNameComparer As IComparer(Of String) = CreateFolderNameComparer()

    Private serviceArchiveEnabled As Boolean
    ''' <summary>
    ''' Only meaningful while serviceArchiveEnabled is True; CanWrite and EnsureContext read
    ''' IsArchiveReadOnly from it only on that branch.
    ''' </summary>
    Private scopedService As MedicalServiceContext
    Private serviceReadOnly As Boolean
    Private archiveStore As SilaArchiveStore
    Private ReadOnly staging As New SilaArchiveStaging
    ''' <summary>
    ''' Entries with IDNumber = 0 make MenuSaveScan visible; any entry at all makes ConfigureService
    ''' refuse to run.
    ''' </summary>
    Private ReadOnly entries As New BindingList(Of SilaArchiveEntry)
    ''' <summary>
    ''' Bound as the grid's data source in the constructor, so both the tile and detail views show
    ''' these rows.
    ''' </summary>
    Private ReadOnly gridRows As New BindingList(Of SilaArchiveRecordRow)
    ''' <summary>
    ''' Initial and maximum count of 1 lets only one holder at a time past this gate.
    ''' </summary>
    Private ReadOnly previewGate As New SemaphoreSlim(1, 1)
    Private previewVersion As Integer
    ''' <summary>
    ''' Either busy or scanning disables every command that changes the archive, as well as BtnNew,
    ''' MenuSelectSource and MenuWhatsApp.
    ''' </summary>
    Private busy As Boolean
    Private scanning As Boolean
    Private allowClose As Boolean
    Private disposedArchive As Boolean
    Private bindingFiles As Boolean
    Private currentEntry As SilaArchiveEntry
    Private previewFullscreen As Boolean
    Private filesVisibleBeforeFullscreen As Boolean = True
    Private twain As TwainDotNet.Twain
    ''' <summary>
    ''' Keys match case-insensitively, so "PDF" and "pdf" share one icon.
    ''' </summary>
    Private ReadOnly typeIcons As New Dictionary(Of String, Image)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly loadingThumbnails As New HashSet(Of SilaArchiveRecordRow)
    Private ReadOnly thumbnailCache As New Queue(Of SilaArchiveRecordRow)
    Private ReadOnly thumbnailGate As New SemaphoreSlim(1, 1)
    Private thumbnailGeneration As Integer
    Private dragStart As Point
    Private dragEntries As List(Of SilaArchiveEntry)

    Private components As System.ComponentModel.IContainer
    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents MainSplit As System.Windows.Forms.SplitContainer
    Friend WithEvents FilesColumn As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents FolderChips As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents ChipAll As DevExpress.XtraEditors.CheckButton
    Friend WithEvents ToggleView As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents FilesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents Tiles As DevExpress.XtraGrid.Views.WinExplorer.WinExplorerView
    Friend WithEvents FileView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colTileText As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTileDescription As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTileImage As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFileName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFileType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFileGroup As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFileSavedAt As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFileStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PreviewColumn As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PreviewHost As System.Windows.Forms.Panel
    Friend WithEvents Preview As UcArchivePreview
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnAttachment As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPaste As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnScanMulti As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnVelratoScanner As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPhoneUpload As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRecordAudio As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnGroups As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnMore As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ArchiveBarManager As DevExpress.XtraBars.BarManager
    Friend WithEvents GroupsMenu As DevExpress.XtraBars.PopupMenu
    Friend WithEvents MenuGroupNew As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuGroupChild As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuGroupRename As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuGroupDelete As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuMoveTo As DevExpress.XtraBars.BarSubItem
    Friend WithEvents ArchiveMenu As DevExpress.XtraBars.PopupMenu
    Friend WithEvents MenuEdit As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuVersions As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuNotes As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuPrint As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuExport As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuCopy As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuOpenExternal As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuWhatsApp As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuSelectSource As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuDelete As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuDeleteAll As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuSaveScan As DevExpress.XtraBars.BarButtonItem

    Private centerStore As VelratoArchiveCenterStore
    Private centerReference As VelratoArchiveFileRef
    ''' <summary>
    ''' Defaults to every right until narrowed.
    ''' </summary>
    Private centerRights As SilaArchiveFolderRights = SilaArchiveFolderRights.All
    Private groupNames As New List(Of String)
    ''' <summary>
    ''' Ordinal comparer makes folder keys case-sensitive here, unlike typeIcons.
    ''' </summary>
    Private groupParents As New Dictionary(Of String, String)(StringComparer.Ordinal)
    Private currentFilter As String = Nothing
    Private updatingChips As Boolean
    Private groupsReady As Boolean
    Private ReadOnly moveMenuItems As New List(Of DevExpress.XtraBars.BarButtonItem)
    Private reviewStore As SilaArchiveReviewStore
    Private reviewReady As Boolean
    ''' <summary>
    ''' Concurrent so it can be updated from more than one thread without an outer lock.
    ''' </summary>
    Private ReadOnly selectedRevisions As New ConcurrentDictionary(Of Long, Guid)
    Private ReadOnly revisionPaths As New Dictionary(Of Guid, String)
    Private reviewFile As Long
    ''' <summary>
    ''' Both note identifiers get a fresh Guid for each form instance.
    ''' </summary>
    Private noteRequest As Guid = Guid.NewGuid
    Private noteIdentity As Guid = Guid.NewGuid
    Private noteReplyId As Guid
    Private noteOperation As String = "Add"
    Private noteSequence As Long
    Private noteBusy As Boolean
    Private noteLoadVersion As Integer
    Private ReadOnly noteDrafts As New Dictionary(Of Long, ArchiveNoteDraft)

    Friend WithEvents ReviewPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReviewTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReviewTabs As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents NotesTab As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents EventsTab As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents NotesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents NotesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents EventsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents EventsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents NoteInput As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents NoteSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents NoteReply As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents NoteCorrect As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents NoteHide As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents NoteHistory As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ReviewCommands As System.Windows.Forms.FlowLayoutPanel
    ''' <summary>
    ''' Declared without WithEvents, so no Handles clauses can attach to it.
    ''' </summary>
    Friend ReviewMemo As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit

    Private ReadOnly pendingRevisions As New Dictionary(Of Long, PendingArchiveRevision)
    Private audioAllowed As Boolean
    Private phoneUploadAvailable As Boolean

    ''' <summary>
    ''' InitializeComponent must run first because every handler below references designer-created
    ''' controls. Thumbnails load lazily: CustomDrawItem only fires for tiles being drawn, and
    ''' TryCast yields Nothing when the handle has no record row. ApplyAvailability runs last;
    ''' before ConfigureService, IsDocumentDon and serviceArchiveEnabled are both False, so CanWrite
    ''' starts True.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' The form subscribes to a shared event, so it closes itself when classification access is
        ' revoked.
        AddHandler VelratoDocumentClassificationRuntime.AccessInvalidated, AddressOf ClassificationAccessInvalidated
        FilesGrid.DataSource = gridRows
        AddHandler Tiles.CustomDrawItem, Sub(sender As Object, e As WinExplorerViewCustomDrawItemEventArgs) LoadThumbnail(TryCast(Tiles.GetRow(e.RowHandle), SilaArchiveRecordRow))
        AddHandler Tiles.FocusedRowChanged, AddressOf TileFocused
        AddHandler FileView.FocusedRowChanged, AddressOf TileFocused
        AddHandler FilesGrid.DoubleClick, AddressOf OpenFocusedFile
        AddHandler FilesGrid.MouseDown, AddressOf GridMouseDown
        AddHandler FilesGrid.MouseMove, AddressOf GridMouseMove
        AddHandler Preview.FullScreenToggled, Sub(sender As Object, fullScreen As Boolean) SetFullScreen(fullScreen)
        AddHandler Preview.NavigateFileRequested, Sub(sender As Object, delta As Integer) NavigateFiles(delta)
        AddHandler Preview.OpenExternalRequested, AddressOf OpenCurrentExternally
        AddHandler Preview.ExportRequested, AddressOf ExportCurrentFile
        AddHandler entries.ListChanged, AddressOf EntriesChanged
        RegisterDropSurface(Me)
        ApplyAvailability()
    End Sub

    Private Sub ClassificationAccessInvalidated(sender As Object, e As EventArgs)
        ' A second notification after disposal returns here instead of disposing twice.
        If disposedArchive OrElse IsDisposed Then Return
        Hide() : Dispose()
    End Sub

    ''' <summary>
    ''' Binds the window to one saved medical service. Calling it again with the same service ID is
    ''' allowed while nothing is open; a different ID throws. Read-only mode only accumulates: a
    ''' first call with readOnlyMode True followed by a call with False leaves serviceReadOnly True.
    ''' </summary>
    Public Sub ConfigureService(context As MedicalServiceContext, Optional readOnlyMode As Boolean = False)
        ' An empty MedicalServiceID is treated as an unsaved service and rejected.
        If context Is Nothing OrElse context.MedicalServiceID = Guid.Empty Then Throw New ArgumentException("A saved service context is required.")
        If serviceArchiveEnabled AndAlso scopedService.MedicalServiceID <> context.MedicalServiceID Then Throw New InvalidOperationException("An archive window cannot switch service identity.")
        ' Once a store exists or entries are loaded, the record identity below can no longer
        ' change through this method.
        If archiveStore IsNot Nothing OrElse entries.Count > 0 Then Throw New InvalidOperationException("Configure the archive before opening it.")
        scopedService = context : serviceReadOnly = serviceReadOnly OrElse readOnlyMode : serviceArchiveEnabled = True
        TempDocumentID = context.FatoraID : TempDocumentType = context.DocumentType : TempLblTitel = context.ItemName : CheckQRCode = False
        ' In a single-line If every colon-separated statement belongs to the If, so the three
        ' columns are added together and only once; repeat calls skip them and do not add a
        ' duplicate column.
        If SavedServiceFiles.Columns.Count = 0 Then SavedServiceFiles.Columns.Add("IDNumber", GetType(Long)) : SavedServiceFiles.Columns.Add("MedicalServiceID", GetType(Guid)) : SavedServiceFiles.Columns.Add("FileName", GetType(String))
    End Sub

    ''' <summary>
    ''' Guards run in order: the store must exist, it must still match TempDocumentID and
    ''' TempDocumentType, and for writes the archive must not be read-only and HasSavedRecordContext
    ''' must hold. Each failure throws, with a distinct exception type for the read-only case.
    ''' </summary>
    Private Sub EnsureContext(Optional writable As Boolean = False)
        If archiveStore Is Nothing Then Throw New InvalidOperationException("الأرشيف غير جاهز.")
        If archiveStore.DocumentID <> TempDocumentID OrElse archiveStore.DocumentType <> TempDocumentType Then Throw New InvalidOperationException("تغيّر السجل المرتبط؛ أغلق الأرشيف وافتحه من السجل الصحيح.")
        ' This condition mirrors CanWrite, so the buttons' state and the guard agree on read-only
        ' mode.
        If writable AndAlso (IsDocumentDon OrElse (serviceArchiveEnabled AndAlso (serviceReadOnly OrElse scopedService.IsArchiveReadOnly))) Then Throw New UnauthorizedAccessException("هذا الأرشيف للقراءة فقط.")
        If writable AndAlso Not HasSavedRecordContext() Then Throw New InvalidOperationException("حدد سجلًا محفوظًا ونوع المستند أولًا.")
    End Sub

    ''' <summary>
    ''' Same rule as EnsureContext's read-only check, without the store or saved-record checks.
    ''' Example: serviceArchiveEnabled True and scopedService.IsArchiveReadOnly True gives False
    ''' even when IsDocumentDon is False.
    ''' </summary>
    Private Function CanWrite() As Boolean
        Return Not IsDocumentDon AndAlso Not (serviceArchiveEnabled AndAlso (serviceReadOnly OrElse scopedService.IsArchiveReadOnly))
    End Function

    ''' <summary>
    ''' Recomputes every command state from CanWrite, busy, scanning and the current entries; it is
    ''' safe to call repeatedly since each call overwrites the previous states.
    ''' </summary>
    Private Sub ApplyAvailability()
        Dim enabled = CanWrite() AndAlso Not busy AndAlso Not scanning
        ' These five capture buttons follow the combined write flag exactly.
        For Each button In New DevExpress.XtraEditors.SimpleButton() {BtnRecordAudio, BtnAttachment, BtnPaste, BtnScanMulti, BtnVelratoScanner}
            button.Enabled = enabled
        Next
        ' Phone upload also requires the button to be visible at this moment;
        ' ApplyPhoneUploadAvailability below gets the same flag to apply its own rules.
        BtnPhoneUpload.Enabled = enabled AndAlso BtnPhoneUpload.Visible
        ' Starting a new entry and choosing a source are blocked only while busy or scanning, not
        ' by read-only mode.
        BtnNew.Enabled = Not busy AndAlso Not scanning
        MenuSelectSource.Enabled = Not busy AndAlso Not scanning
        ' Delete-all stays disabled in service mode even when writing is allowed; MenuSaveScan is
        ' shown only while at least one entry has IDNumber 0.
        MenuDelete.Enabled = enabled : MenuDeleteAll.Enabled = enabled AndAlso Not serviceArchiveEnabled : MenuSaveScan.Visibility = If(entries.Any(Function(x) x.IDNumber = 0), BarItemVisibility.Always, BarItemVisibility.Never)
        ' Sharing needs at least one entry and no running operation, but not write rights.
        MenuWhatsApp.Enabled = Not busy AndAlso Not scanning AndAlso entries.Count > 0
        UpdateStatusText()
        UpdateChips()
        BtnRecordAudio.Visible = audioAllowed
        ApplyPhoneUploadAvailability(enabled)
        ApplyCenterAvailability()
    End Sub

End Class
