' Lazily loads item images for the rows currently on screen in a DevExpress grid view and serves
' them from one of two caches: this loader's own dictionary of raw bytes, or the process-wide
' thumbnail cache declared below. Each call to RequestVisibleImages starts a 150 ms timer, and its
' tick runs a single load pass. That pass collects up to 80 visible ids that are neither cached
' nor in flight, then starts an async fetch that stores the results and calls the caller's apply
' callback so the grid can repaint. dataVersion and the remembered connection string keep results
' from an older data source or database out of the local cache. fetchRunning and
' reRequestAfterFetch let only one fetch run at a time and replay a request that arrived during
' it.
Imports System.Data
Imports System.Globalization
Imports System.Linq
Imports System.Windows.Forms
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Friend NotInheritable Class VelratoItemImageViewLoader
    Implements IDisposable

    ''' <summary>
    ''' Applied by ApplyImageColumnRowHeight while the image column is visible; it equals the
    ''' thumbnail size so a thumbnail fills a row.
    ''' </summary>
    Public Const ItemImageRowHeight As Integer = 48
    ''' <summary>
    ''' Caps only the local dictionary; shared mode uses the thumbnail cache's own limit.
    ''' </summary>
    Private Const CacheLimit As Integer = 500
    Private Const RequestDelayMilliseconds As Integer = 150
    Private Const ImageReadTimeoutSeconds As Integer = 10
    ''' <summary>
    ''' Bounds the IN list of one query, so a tall grid needs several passes to fill.
    ''' </summary>
    Private Const MaxIdsPerRead As Integer = 80

    Private ReadOnly view As GridView
    Private ReadOnly imageColumn As GridColumn
    Private ReadOnly itemIDFieldName As String
    Private ReadOnly applyFetchedImages As Action
    Private ReadOnly requestTimer As Timer
    Private ReadOnly imageCache As New Dictionary(Of Long, Byte())
    ''' <summary>
    ''' Ids already sent in a query, so an overlapping pass does not request them again.
    ''' </summary>
    Private ReadOnly inFlightIDs As New HashSet(Of Long)
    Private ReadOnly useSharedThumbnails As Boolean
    ''' <summary>
    ''' Bumped on every data-source or connection change; a local-mode fetch started under an older
    ''' value discards its rows.
    ''' </summary>
    Private dataVersion As Integer
    ''' <summary>
    ''' Starts as Nothing, so the first load pass always counts as a connection change and clears
    ''' both sets.
    ''' </summary>
    Private sourceConnectionKey As String
    Private fetchRunning As Boolean
    ''' <summary>
    ''' Set when a load was asked for during a fetch; the fetch's Finally block replays it once.
    ''' </summary>
    Private reRequestAfterFetch As Boolean
    Private forcedRowHeight As Boolean
    ''' <summary>
    ''' Height saved on the first forced resize, restored when the image column is hidden.
    ''' </summary>
    Private originalRowHeight As Integer
    Private disposed As Boolean
    ''' <summary>
    ''' When True, the next pass that finds nothing to fetch still invokes the apply callback once
    ''' and resets the flag.
    ''' </summary>
    Public Property ApplyPending As Boolean

    ''' <summary>
    ''' A blank or unknown id field name makes every row id 0, so nothing is ever fetched; a Nothing
    ''' callback just skips the apply step. The timer is created stopped.
    ''' </summary>
    Public Sub New(gridView As GridView, itemImageColumn As GridColumn, itemIDColumnFieldName As String, applyImages As Action, Optional ByVal sharedThumbnails As Boolean = False)
        If gridView Is Nothing Then
            Throw New ArgumentNullException(NameOf(gridView))
        End If
        If itemImageColumn Is Nothing Then
            Throw New ArgumentNullException(NameOf(itemImageColumn))
        End If
        view = gridView
        imageColumn = itemImageColumn
        itemIDFieldName = itemIDColumnFieldName
        applyFetchedImages = applyImages
        useSharedThumbnails = sharedThumbnails
        requestTimer = New Timer With {.Interval = RequestDelayMilliseconds}
        AddHandler requestTimer.Tick, AddressOf RequestTimer_Tick
    End Sub

    Private Sub RequestTimer_Tick(sender As Object, e As EventArgs)
        ' Stopped before loading so one burst of requests produces exactly one pass;
        ' RequestVisibleImages restarts it later.
        requestTimer.Stop()
        LoadVisibleImages()
    End Sub

    Public Sub OnDataSourceChanged()
        ' Raising the version makes a local fetch already in progress drop its results; the shared
        ' cache is keyed by company rather than data source, so it survives.
        dataVersion += 1
        If Not useSharedThumbnails Then imageCache.Clear()
        inFlightIDs.Clear()
    End Sub

    ''' <summary>
    ''' Returns True with Nothing bytes for an item that was fetched but had no usable image, so
    ''' callers can tell "no image" from "not loaded yet".
    ''' </summary>
    Public Function TryGetImage(itemID As Long, ByRef imageBytes As Byte()) As Boolean
        If useSharedThumbnails Then
            Return VelratoItemImageThumbnailCache.TryGet(VelratoItemImageThumbnailCache.CurrentCompanyKey(), itemID, imageBytes)
        End If
        Return imageCache.TryGetValue(itemID, imageBytes)
    End Function

    Private Function IsCached(itemID As Long) As Boolean
        If useSharedThumbnails Then
            Return VelratoItemImageThumbnailCache.Contains(VelratoItemImageThumbnailCache.CurrentCompanyKey(), itemID)
        End If
        Return imageCache.ContainsKey(itemID)
    End Function

    Private Function ViewUnavailable() As Boolean
        Return disposed OrElse view Is Nothing OrElse view.GridControl Is Nothing OrElse view.GridControl.IsDisposed
    End Function

    Public Sub RequestVisibleImages()
        If ViewUnavailable() Then Exit Sub
        If Not imageColumn.Visible Then
            requestTimer.Stop()
            Exit Sub
        End If
        ' The timer is not restarted if already running, so the delay counts from the first
        ' request of a burst: calls at 0, 50 and 100 ms load once at about 150 ms.
        If Not requestTimer.Enabled Then requestTimer.Start()
    End Sub

    Private Sub LoadVisibleImages()
        If disposed OrElse ViewUnavailable() OrElse Not imageColumn.Visible Then Exit Sub
        ' Only one fetch runs at a time; the request is deferred and replayed from the fetch's
        ' Finally block.
        If fetchRunning Then
            reRequestAfterFetch = True
            Exit Sub
        End If

        ' Compares the raw connection string, so any change in it, even one that names the same
        ' database, empties the local cache.
        Dim connectionKey As String = TelvaBexModule.OBJ.SQLconn.ConnectionString
        If Not String.Equals(connectionKey, sourceConnectionKey, StringComparison.Ordinal) Then
            sourceConnectionKey = connectionKey
            imageCache.Clear()
            inFlightIDs.Clear()
            dataVersion += 1
        End If

        Dim ids As List(Of Long) = CollectVisibleUncachedItemIDs()
        If ids.Count = 0 Then
            ' Lets a caller get one repaint after everything visible is already cached.
            If ApplyPending Then
                ApplyPending = False
                InvokeApply()
            End If
            Exit Sub
        End If

        ' Ids are marked before the fetch starts so a pass replayed during it skips them.
        For Each itemID As Long In ids
            inFlightIDs.Add(itemID)
        Next
        FetchVisibleImages(ids, dataVersion)
    End Sub

    ''' <summary>
    ''' Walks visible rows from the top row down and stops at the first hidden row or at 80 ids.
    ''' Negative handles, such as group rows, are skipped, and ids that are zero or less, cached, in
    ''' flight or repeated are left out.
    ''' </summary>
    Private Function CollectVisibleUncachedItemIDs() As List(Of Long)
        Dim ids As New List(Of Long)
        If view.DataRowCount <= 0 Then Return ids

        For i As Integer = Math.Max(0, view.TopRowIndex) To view.RowCount - 1
            If ids.Count >= MaxIdsPerRead Then Exit For
            Dim handle As Integer = view.GetVisibleRowHandle(i)
            If handle < 0 Then Continue For
            If view.IsRowVisible(handle) = RowVisibleState.Hidden Then Exit For
            Dim itemID As Long = RowItemID(view.GetDataRow(handle))
            If itemID > 0 AndAlso Not IsCached(itemID) AndAlso Not inFlightIDs.Contains(itemID) AndAlso Not ids.Contains(itemID) Then
                ids.Add(itemID)
            End If
        Next
        Return ids
    End Function

    Private Function RowItemID(row As DataRow) As Long
        ' Deleted rows and tables without the id column yield 0, which the caller filters out.
        If row Is Nothing OrElse row.RowState = DataRowState.Deleted Then Return 0
        If String.IsNullOrEmpty(itemIDFieldName) OrElse Not row.Table.Columns.Contains(itemIDFieldName) Then Return 0
        Return CLng(TelvaBexModule.OBJ.ToDec(row(itemIDFieldName), Nothing))
    End Function

    ''' <summary>
    ''' Exceptions from the callback are swallowed so the fetch's Finally block still clears
    ''' fetchRunning and replays deferred loads.
    ''' </summary>
    Private Sub InvokeApply()
        Try
            If applyFetchedImages IsNot Nothing Then applyFetchedImages()
        Catch
        End Try
    End Sub

    Public Sub ApplyImageColumnRowHeight(autoHeightWhenHidden As Boolean)
        If disposed OrElse ViewUnavailable() Then Exit Sub
        If imageColumn.Visible Then
            ' The original height is captured only on the first forced resize, so repeated calls
            ' never save 48 as the height to restore.
            If Not forcedRowHeight Then
                forcedRowHeight = True
                originalRowHeight = view.RowHeight
            End If
            view.OptionsView.RowAutoHeight = False
            view.RowHeight = ItemImageRowHeight
        ElseIf forcedRowHeight Then
            forcedRowHeight = False
            view.RowHeight = originalRowHeight
            view.OptionsView.RowAutoHeight = autoHeightWhenHidden
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Safe to call twice; a fetch still awaiting sees the disposed flag after its await and
        ' stops before touching the grid.
        If disposed Then Exit Sub
        disposed = True
        requestTimer.Stop()
        requestTimer.Dispose()
        imageCache.Clear()
        inFlightIDs.Clear()
    End Sub

    ''' <summary>
    ''' Async Sub runs synchronously up to its first Await, so fetchRunning is already True when
    ''' LoadVisibleImages returns.
    ''' </summary>
    Private Async Sub FetchVisibleImages(ids As List(Of Long), version As Integer)
        fetchRunning = True
        Try
            If disposed OrElse ViewUnavailable() OrElse version <> dataVersion Then Exit Sub
            ' The company key is taken before awaiting, so thumbnails are stored under the company
            ' that was active when the ids were collected; Store resets the shared cache if the
            ' key differs.
            Dim companyKey As String = If(useSharedThumbnails, VelratoItemImageThumbnailCache.CurrentCompanyKey(), String.Empty)
            ' The ids are positive Longs formatted with the invariant culture, so the IN list
            ' holds only digits and commas, e.g. "IN (12,57,903)".
            Dim sqlText As String = "SELECT ItemID, ItemImage FROM dbo.TblItem WHERE ItemID IN (" _
                & String.Join(",", ids.Select(Function(id As Long) id.ToString(CultureInfo.InvariantCulture))) & ")"
            Dim table As DataTable = Nothing
            Try
                ' Silent + bounded: a stuck or erroring image query must
                ' never lock the grid; uncached cells simply stay empty.
                table = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync(sqlText, ImageReadTimeoutSeconds)
            Catch
            End Try
            ' In shared mode the version check is skipped, because entries are keyed by company
            ' and stay valid across data-source changes.
            If useSharedThumbnails Then
                If table IsNot Nothing Then
                    Dim fetched As DataTable = table
                    Dim requested As Long() = ids.ToArray()
                    Try
                        ' Decoding and resizing run on a thread-pool thread so large images do not
                        ' block the UI thread; the table and id array are copied into locals for
                        ' the lambda.
                        Dim thumbnails As Dictionary(Of Long, Byte()) = Await Task.Run(
                            Function() VelratoItemImageThumbnailCache.BuildThumbnails(fetched, requested))
                        VelratoItemImageThumbnailCache.Store(companyKey, thumbnails)
                    Catch
                    End Try
                End If
                ' Every requested id leaves the in-flight set whether or not the read or build
                ' succeeded, so failed ids can be requested again.
                For Each itemID As Long In ids
                    inFlightIDs.Remove(itemID)
                Next
                ' A failed read gets no repaint, since there is nothing new to draw.
                If table Is Nothing OrElse disposed OrElse ViewUnavailable() Then Exit Sub
                InvokeApply()
                Exit Sub
            End If
            If Not disposed AndAlso Not ViewUnavailable() AndAlso version = dataVersion Then
                If table IsNot Nothing Then
                    ' Exceeding 500 entries drops the whole cache rather than evicting single
                    ' entries; it is emptied before a batch that would pass the limit is stored.
                    If imageCache.Count + table.Rows.Count > CacheLimit Then imageCache.Clear()
                    For Each row As DataRow In table.Rows
                        If table.Columns.Contains("ItemID") Then
                            Dim itemID As Long = TelvaBexModule.OBJ.ToDec(row("ItemID"))
                            ' TryCast turns a DBNull image into Nothing, so the item is cached as
                            ' having no image.
                            imageCache(itemID) = TryCast(row("ItemImage"), Byte())
                            inFlightIDs.Remove(itemID)
                        End If
                    Next
                Else
                    ' After a failed read every id is released so the next pass can retry.
                    inFlightIDs.Clear()
                End If
                InvokeApply()
            End If
        Finally
            ' The flag is cleared before replaying so the replayed pass is not deferred again.
            fetchRunning = False
            If reRequestAfterFetch AndAlso Not disposed Then
                reRequestAfterFetch = False
                LoadVisibleImages()
            End If
        End Try
    End Sub
End Class

' Shared, memory-capped cache of 48px thumbnail PNGs keyed by ItemID.
' The raw ItemImage column can be megabytes; grids read these small
' thumbnails instead of building full-size images. When the entry limit
' would be exceeded the whole cache is cleared, which bounds its footprint
' to about EntryLimit thumbnails of a few KB each.
' The cache belongs to the current company (server and database of the
' live connection) and is emptied whenever that changes, so a database
' switch cannot serve another company's thumbnail under the same ItemID.
Friend NotInheritable Class VelratoItemImageThumbnailCache
    ''' <summary>
    ''' Longest side in pixels of each stored thumbnail.
    ''' </summary>
    Public Const ThumbnailSize As Integer = 48
    Private Const EntryLimit As Integer = 2000

    ''' <summary>
    ''' Every read or write of entries and cachedCompanyKey happens while holding this lock.
    ''' </summary>
    Private Shared ReadOnly gate As New Object()
    Private Shared ReadOnly entries As New Dictionary(Of Long, Byte())
    Private Shared cachedCompanyKey As String = String.Empty

    ''' <summary>
    ''' Only shared members are used, so no instance is ever created.
    ''' </summary>
    Private Sub New()
    End Sub

    ' Server and database of the active company connection, upper-cased.
    Public Shared Function CurrentCompanyKey() As String
        Dim connectionString As String = String.Empty
        Try
            If TelvaBexModule.OBJ IsNot Nothing AndAlso TelvaBexModule.OBJ.SQLconn IsNot Nothing Then
                connectionString = TelvaBexModule.OBJ.SQLconn.ConnectionString
            End If
        Catch
        End Try
        If String.IsNullOrEmpty(connectionString) Then Return String.Empty
        Try
            ' For example, "Data Source=srv1;Initial Catalog=Sales" gives "SRV1|SALES"; if the
            ' string cannot be parsed, the raw string is used as the key.
            Dim builder As New System.Data.SqlClient.SqlConnectionStringBuilder(connectionString)
            Return builder.DataSource.Trim().ToUpperInvariant() & "|" & builder.InitialCatalog.Trim().ToUpperInvariant()
        Catch
            Return connectionString
        End Try
    End Function

    ''' <summary>
    ''' Callers must hold gate; Nothing counts as the empty key, and any key change discards every
    ''' entry before the new company is used.
    ''' </summary>
    Private Shared Sub UseCompany(companyKey As String)
        Dim key As String = If(companyKey, String.Empty)
        If Not String.Equals(key, cachedCompanyKey, StringComparison.Ordinal) Then
            entries.Clear()
            cachedCompanyKey = key
        End If
    End Sub

    Public Shared Function TryGet(companyKey As String, itemID As Long, ByRef thumbnail As Byte()) As Boolean
        ' Cleared first so a miss always returns Nothing, never a stale value passed in by the
        ' caller.
        thumbnail = Nothing
        SyncLock gate
            UseCompany(companyKey)
            Return entries.TryGetValue(itemID, thumbnail)
        End SyncLock
    End Function

    Public Shared Function Contains(companyKey As String, itemID As Long) As Boolean
        SyncLock gate
            UseCompany(companyKey)
            Return entries.ContainsKey(itemID)
        End SyncLock
    End Function

    Public Shared Sub Store(companyKey As String, thumbnails As IDictionary(Of Long, Byte()))
        If thumbnails Is Nothing OrElse thumbnails.Count = 0 Then Exit Sub
        SyncLock gate
            UseCompany(companyKey)
            ' Uses the same whole-cache reset as the loader: with 1990 entries and a batch of 20,
            ' the cache is emptied and holds only those 20.
            If entries.Count + thumbnails.Count > EntryLimit Then entries.Clear()
            For Each pair As KeyValuePair(Of Long, Byte()) In thumbnails
                entries(pair.Key) = pair.Value
            Next
        End SyncLock
    End Sub

    ' Drops a cached thumbnail so the next draw rebuilds it from the new
    ' image bytes (call after an item's image is added, changed or deleted).
    Public Shared Sub Invalidate(itemID As Long)
        SyncLock gate
            entries.Remove(itemID)
        End SyncLock
    End Sub

    Public Shared Sub Clear()
        SyncLock gate
            entries.Clear()
            ' Resetting the key means the next lookup adopts whatever company key it is given,
            ' with nothing to carry over.
            cachedCompanyKey = String.Empty
        End SyncLock
    End Sub

    ' Converts fetched rows to a thumbnail map keyed by every requested id;
    ' ids that came back without an image map to Nothing so they are not
    ' re-requested when they scroll back into view.
    Public Shared Function BuildThumbnails(fetched As DataTable, requested As IEnumerable(Of Long)) As Dictionary(Of Long, Byte())
        ' Touches no shared state, so it can run off the UI thread, as the loader does.
        Dim result As New Dictionary(Of Long, Byte())
        For Each id As Long In If(requested, Enumerable.Empty(Of Long)())
            result(id) = Nothing
        Next
        ' Without both columns every requested id stays mapped to Nothing.
        If fetched Is Nothing OrElse Not fetched.Columns.Contains("ItemID") OrElse Not fetched.Columns.Contains("ItemImage") Then Return result
        For Each row As DataRow In fetched.Rows
            If IsDBNull(row("ItemID")) Then Continue For
            ' Converting through Decimal accepts integer or decimal id columns alike.
            Dim itemID As Long = CLng(Convert.ToDecimal(row("ItemID"), CultureInfo.InvariantCulture))
            result(itemID) = MakeThumbnail(TryCast(row("ItemImage"), Byte()))
        Next
        Return result
    End Function

    Public Shared Function MakeThumbnail(source As Byte()) As Byte()
        Return FitThumbnail(source, ThumbnailSize)
    End Function

    ' Aspect-preserving downscale: scales only when the image is wider/taller
    ' than maxSide, never upscales. Non-image payloads (.dwg, .pdf, .docx)
    ' cannot be decoded and map to Nothing so callers skip them silently.
    Friend Shared Function FitThumbnail(source As Byte(), maxSide As Integer) As Byte()
        ' Empty input maps to Nothing, the same as an undecodable file.
        If source Is Nothing OrElse source.Length = 0 Then Return Nothing
        Try
            ' The source stream stays open for as long as the decoded image is used, which image
            ' decoding requires.
            Using stream As New IO.MemoryStream(source)
                Using original As Image = System.Drawing.Image.FromStream(stream)
                    If original.Width <= 0 OrElse original.Height <= 0 Then Return Nothing
                    ' For example, a 200x100 image with maxSide 48 gets scale 0.24 and becomes
                    ' 48x24, while a 30x20 image keeps scale 1 and is only re-encoded as PNG.
                    Dim scale As Double = Math.Min(1.0R, Math.Min(CDbl(maxSide) / original.Width, CDbl(maxSide) / original.Height))
                    ' Math.Max keeps very thin images drawable: 1000x10 scales to 48 by 0.48,
                    ' which rounds to 0 and is raised to 1.
                    Dim width As Integer = Math.Max(1, CInt(original.Width * scale))
                    Dim height As Integer = Math.Max(1, CInt(original.Height * scale))
                    Using thumbnailBitmap As New Bitmap(width, height)
                        Using canvas As Graphics = Graphics.FromImage(thumbnailBitmap)
                            canvas.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                            canvas.Clear(Color.Transparent)
                            canvas.DrawImage(original, 0, 0, width, height)
                        End Using
                        Using output As New IO.MemoryStream()
                            thumbnailBitmap.Save(output, System.Drawing.Imaging.ImageFormat.Png)
                            Return output.ToArray()
                        End Using
                    End Using
                End Using
            End Using
        Catch
            Return Nothing
        End Try
    End Function
End Class
