' Declares the designer half of a DevExpress form: toolbar, review, note, folder and workspace
' controls, plus the private state fields that the rest of the partial class reads and writes.
' Dispose is the only logic here. On an explicit dispose it calls DisposeArchive first, then
' disposes the designer component container, and it always ends with the base form's Dispose.
' Fields keep their language defaults until other code sets them: Booleans start False, numbers
' zero, the Guid Guid.Empty and references Nothing.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Threading
Imports TwainDotNet

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmScanner
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only when Dispose is called directly; when it is False, managed
        ' members are left alone and only the base cleanup below runs.
        If disposing Then
            ' DisposeArchive runs before the component container is released, so any designer
            ' components it touches are still undisposed at that point.
            DisposeArchive()
            ' components stays Nothing unless a container was assigned, so this check avoids a
            ' NullReferenceException.
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        ' The base Dispose runs on both paths, after this class's own resources, so the inherited
        ' form cleanup always happens.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer


    ''' <summary>
    ''' This field has no WithEvents, so no Handles clause can bind to its events; any handlers must
    ''' be attached with AddHandler.
    ''' </summary>
    Friend AudioPreview As UcArchiveAudioPlayer

    ''' <summary>
    ''' WithEvents fields attach and detach Handles-clause handlers automatically whenever the field
    ''' is reassigned, including to Nothing.
    ''' </summary>
    Friend WithEvents BtnSilaScanner As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnWidth As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnActual As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnZoomIn As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnZoomOut As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRotate As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrevious As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNext As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnFullScreen As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCopy As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnExport As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOpen As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton

    ''' <summary>
    ''' Handlers receive the standard EventHandler signature, and RaiseEvent does nothing when no
    ''' handler is attached.
    ''' </summary>
    Public Event ArchiveReady As EventHandler
    Private centerStore As VelratoArchiveCenterStore
    Private centerReference As VelratoArchiveFileRef
    Private centerPreviewOnly As Boolean
    Private phoneUploadAvailable As Boolean
    Private browseFolder As String
    Private folderGeneration As Integer
    Private pendingWorkspaceItem As SilaArchiveFolderItem
    Private searchCollapsed As Dictionary(Of String, Boolean)
    Private workspaceBinding As Boolean
    Private reviewStore As SilaArchiveReviewStore
    Private reviewReady As Boolean
    Private reviewFile As Long
    ''' <summary>
    ''' Holds Guid.Empty until it is assigned.
    ''' </summary>
    Private noteReplyId As Guid
    Private noteSequence As Long
    Private noteBusy As Boolean
    Private noteLoadVersion As Integer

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
    Friend WithEvents FolderGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents FolderView As DevExpress.XtraGrid.Views.WinExplorer.WinExplorerView
    Friend WithEvents FolderDetails As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents WorkspaceBack As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents WorkspaceForward As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents WorkspaceUp As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents WorkspaceView As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents WorkspaceNotes As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents WorkspaceEdit As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents WorkspaceVersions As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents WorkspacePath As DevExpress.XtraEditors.LabelControl
    Friend WithEvents MenuOpenExternal As DevExpress.XtraBars.BarButtonItem
    ''' <summary>
    ''' This field is Private and has no WithEvents, so other types cannot reach it and no Handles
    ''' clause can bind to it.
    ''' </summary>
    Private WorkspaceNavigation As System.Windows.Forms.FlowLayoutPanel

    Private archiveNode As DevExpress.XtraTreeList.Nodes.TreeListNode
    Private selectedGroup As String
    Private updatingGroups As Boolean
    Private groupsReady As Boolean
    ''' <summary>
    ''' Point is a structure, so this field holds a value starting at (0, 0) and is never Nothing.
    ''' </summary>
    Private dragStart As Point
    ''' <summary>
    ''' Nothing until a list is assigned, so readers must check for Nothing before enumerating it.
    ''' </summary>
    Private dragEntries As List(Of SilaArchiveEntry)
    Private serviceArchiveEnabled As Boolean
    Private scopedService As MedicalServiceContext
    Private serviceReadOnly As Boolean
    Private archiveStore As SilaArchiveStore
    Private previewVersion As Integer
    Private busy As Boolean
    Private scanning As Boolean
    Private allowClose As Boolean
    Private disposedArchive As Boolean
    Private currentEntry As SilaArchiveEntry
    Private currentImage As Image
    Private imageFrame As Integer
    Private imageFrames As Integer
    Private twain As Twain
    Private groupsVisibleBeforeFullscreen As Boolean
    Private previewFullscreen As Boolean
    Private audioAllowed As Boolean
End Class
