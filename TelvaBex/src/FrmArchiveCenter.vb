' A window for browsing archived files: search, filter, show files as a grid or as tiles, and
' preview the selected file. A single bound list of rows feeds both the grid view and the tile
' view. The constructor wires the events of both views to shared handlers, and a 400 ms timer
' delays each search until typing pauses. The store must be supplied once through Configure. A
' shared access-invalidation event hides and disposes the form.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes

Partial Public Class FrmArchiveCenter
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents ExtensionFilter As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents FromFilter As DevExpress.XtraEditors.DateEdit
    Friend WithEvents ToFilter As DevExpress.XtraEditors.DateEdit
    Friend WithEvents HistoryFilter As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents Jobs As ToolStripMenuItem
    Friend WithEvents PrepareAuto As ToolStripMenuItem
    Friend WithEvents PreviewToggle As ToolStripMenuItem
    Friend WithEvents FolderAccess As ToolStripMenuItem
    Friend WithEvents Diagnostics As ToolStripMenuItem
    Friend WithEvents RefreshFiles As ToolStripMenuItem
    Friend WithEvents Preview As Global.TelvaBex.UcArchivePreview
    Friend StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SearchBox As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents NavigationTree As DevExpress.XtraTreeList.TreeList
    Friend WithEvents FileGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents FileView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents Tiles As DevExpress.XtraGrid.Views.WinExplorer.WinExplorerView
    Friend WithEvents RecordAudio As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents AddFiles As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents NewFolder As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents FiltersToggle As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ToggleView As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents MoreButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents NextPage As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PreviousPage As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents OpenFile As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents OpenRecord As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents OpenRecordArchive As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents EditMetadata As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SendWhatsApp As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ExportFiles As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PrepareSearch As DevExpress.XtraEditors.SimpleButton

    ''' <summary>
    ''' Stays Nothing until Configure assigns it, and Configure refuses to replace it afterwards.
    ''' </summary>
    Private store As VelratoArchiveCenterStore
    ''' <summary>
    ''' ErrorMessage and ClassificationAccessInvalidated check this flag so they skip UI work once
    ''' the form is marked closed.
    ''' </summary>
    Private closed As Boolean
    Private previewIdentity As String = ""
    Private currentFilter As New VelratoArchiveSearchRequest
    ''' <summary>
    ''' Search debounce timer; its Tick is routed to RestartSearch in the constructor.
    ''' </summary>
    Private ReadOnly searchDelay As New Timer With {.Interval = 400}
    Private ReadOnly staging As New SilaArchiveStaging
    ''' <summary>
    ''' Data source of FileGrid, so FileView and Tiles both display this one list and see its
    ''' changes through BindingList notifications.
    ''' </summary>
    Private ReadOnly rows As New BindingList(Of SilaArchiveCenterRow)
    ''' <summary>
    ''' With an initial and maximum count of 1, only one holder can pass this gate at a time.
    ''' </summary>
    Private ReadOnly thumbnailGate As New Threading.SemaphoreSlim(1, 1)
    Private ReadOnly retiredThumbnails As New List(Of Image)
    Private ReadOnly loading As New HashSet(Of String)
    Private ReadOnly branchLoading As New HashSet(Of DevExpress.XtraTreeList.Nodes.TreeListNode)

    Public Sub New()
        InitializeComponent()
        AddHandler VelratoDocumentClassificationRuntime.AccessInvalidated, AddressOf ClassificationAccessInvalidated
        FileGrid.DataSource = rows
        AddHandler searchDelay.Tick, AddressOf RestartSearch
        ' Thumbnails are requested while an item is drawn, so only drawn tiles ask for one;
        ' TryCast passes Nothing when the row is not a SilaArchiveCenterRow.
        AddHandler Tiles.CustomDrawItem, Sub(sender, e) LoadThumbnail(TryCast(Tiles.GetRow(e.RowHandle), SilaArchiveCenterRow))
        ' Both views send focus changes to SelectChanged, so selection behaves the same whichever
        ' view is shown.
        AddHandler FileView.FocusedRowChanged, AddressOf SelectChanged
        AddHandler Tiles.FocusedRowChanged, AddressOf SelectChanged
        AddHandler FileView.RowClick, AddressOf RowClicked
        AddHandler Tiles.ItemClick, AddressOf ItemClicked
        AddHandler FileGrid.DoubleClick, AddressOf OpenFileClicked
        AddHandler FileGrid.MouseUp, AddressOf FileGridMouseUp
        ' Starts the details area from an empty selection before any search has run.
        UpdateFileDetails(New List(Of VelratoArchiveFileRef))
    End Sub

    ''' <summary>
    ''' Runs for the shared classification event, which can fire at any time while the form is open.
    ''' </summary>
    Private Sub ClassificationAccessInvalidated(sender As Object, e As EventArgs)
        ' Returns early so a form that is already closed or disposed is not hidden or disposed
        ' again.
        If closed OrElse IsDisposed Then Return
        ' The form is hidden first, the viewer is cleared while its controls still exist, and only
        ' then is the form disposed.
        Hide()
        ClearViewer()
        Dispose()
    End Sub

    Public Sub Configure(source As VelratoArchiveCenterStore)
        ' Calling Configure a second time throws, which keeps one archive context for the form's
        ' lifetime.
        If store IsNot Nothing Then Throw New InvalidOperationException("Archive context is fixed.")
        store = source
    End Sub

    Private Sub CenterShown(sender As Object, e As EventArgs) Handles Me.Shown
        SearchBox.Focus()
    End Sub

    Private Sub ErrorMessage(ex As Exception)
        If closed Then Return
        ' The status label shows the customer-facing message derived from the exception, or the
        ' fixed fallback text.
        StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
        FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmArchiveCenter.ErrorMessage", Me, ex.Message, MessageBoxIcon.Asterisk, "")
    End Sub

    Private Sub AddBranchPlaceholder(node As TreeListNode)
        ' Adds a child node tagged "pending" so the node appears expandable before its real
        ' children are loaded.
        NavigationTree.AppendNode(New Object() {"تحميل…"}, node).Tag = "pending"
    End Sub

    Private Sub SearchChanged(sender As Object, e As EventArgs) Handles SearchBox.EditValueChanged
        ' Stopping before starting restarts the 400 ms countdown, so RestartSearch runs only after typing
        ' pauses for 400 ms, not on every keystroke.
        searchDelay.Stop()
        searchDelay.Start()
    End Sub

End Class
