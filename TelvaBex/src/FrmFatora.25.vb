' Supports item entry on the invoice form. When a form qualifies, a "two-trip" path shows newly
' entered lines straight from a session's prepared rows and totals. The session is then torn down
' or disposed, and the grid is fully reloaded. The code also traces entry-step timings, wires
' dirty tracking onto text editors, and caches each item's largest unit from TblUnity or from
' prebuilt entry columns. It plays the entry sound, optionally through one reused player, and
' rounds values down to quarters. The display methods share FillGridRequestVersion,
' PendingFatoraGridRead and _gridPresentationTask with the grid-read code, and
' FinishTwoTripItemEntryNow clears the two-trip fields.
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars.Alerter
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraLayout
Imports DevExpress.XtraSpreadsheet.Menu
Imports Npgsql.Replication.PgOutput.Messages
Imports Renci.SshNet.Messages
Imports System.Data.OleDb
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Threading.Tasks
Imports System.Windows.Forms.AxHost
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Xml
Imports WMPLib
Imports MessagingToolkit.QRCode.Codec
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports DevExpress.Utils

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Two-Trip Item Entry"

    ''' <summary>
    ''' Writes a trace only while _entryGapOperation is set and matches _invoiceEntryTraceID
    ''' exactly. Stopwatch ticks become milliseconds through 1000/Frequency: at 10,000,000 ticks per
    ''' second, a 25,000-tick gap reads "2.5". "ms" measures from the previous step and "sinceTripA"
    ''' from _entryGapStart. Moving _entryGapLast forward means the next step is timed from this
    ''' one.
    ''' </summary>
    Private Sub MarkInvoiceEntryGap(stepName As String)
        If _entryGapOperation Is Nothing OrElse String.Equals(_entryGapOperation, _invoiceEntryTraceID, StringComparison.Ordinal) = False Then Return
        Dim now As Long = Stopwatch.GetTimestamp()
        Dim frequency As Double = 1000.0 / Stopwatch.Frequency
        Dim sinceLast As String = ((now - _entryGapLast) * frequency).ToString("0.###", CultureInfo.InvariantCulture)
        Dim sinceStart As String = ((now - _entryGapStart) * frequency).ToString("0.###", CultureInfo.InvariantCulture)
        _entryGapLast = now
        Call SilaWorkspacePerformanceTrace.Write(
            "invoice.entry.steps",
            "FrmFatora",
            "operation=" & _entryGapOperation &
            ";step=" & stepName &
            ";ms=" & sinceLast &
            ";sinceTripA=" & sinceStart)
    End Sub
    ''' <summary>
    ''' Each test below refuses the fast path. It needs the async header, both batch switches and a
    ''' saved invoice id. DocumentWait must be exactly 1, and the document must not be marked as
    ''' finalized. The form type must be 1 to 4, with no expense, manufacturing, smart-import,
    ''' car-edit or Cysarex mode. Gifts on type 1 and group pricing at start are excluded, as are
    ''' Entaj ids. CurrentGridMaxIDNumber must also report a positive value.
    ''' </summary>
    Private Function TwoTripItemEntryEligible(useAsyncHeader As Boolean) As Boolean
        If Not useAsyncHeader Then Return False
        If Not VelratoStartupPerformanceSwitches.InvoiceEntryBatch OrElse Not VelratoStartupPerformanceSwitches.InvoiceEntryTwoTrip Then Return False
        If OBJ.ToDec(FatoraID.Text, Nothing) <= 0 OrElse OBJ.ToDec(DocumentWait.Text, Nothing) <> 1 OrElse DonDocumentLable.Visible Then Return False
        If FormType_Number <> 1 AndAlso FormType_Number <> 2 AndAlso FormType_Number <> 3 AndAlso FormType_Number <> 4 Then Return False
        If IsIntegratedExpenseDocument OrElse IsManufacturingBatchUiActive OrElse SmartImportActive Then Return False
        If OBJ.ToDec(ProgDr("SystemEdit_Car"), Nothing) = 1 OrElse Sheet_ShowCysarex = 1 Then Return False
        If OBJ.ToDec(ProgDr("AllowGift"), Nothing) = 1 AndAlso FormType_Number = 1 Then Return False
        If _itemEntryGroupPriceEnabledAtStart Then Return False
        If OBJ.ToDec(EntajIDNumber.Text, Nothing) <> 0 OrElse OBJ.ToDec(EntajItemID.Text, Nothing) <> 0 Then Return False
        Return CurrentGridMaxIDNumber() > 0
    End Function
    ''' <summary>
    ''' Builds one UPDATE that stamps the header's store, cost centre, project and branch onto this
    ''' invoice's lines. The WHERE clause touches only rows where some value differs. Outside form
    ''' type 14, only lines whose store is empty or equals the original header store take the new
    ''' store. With an old store of 3 and a new one of 5, lines on 0 or 3 move to 5 and a line on 7
    ''' keeps 7. Type 14 never changes the line store.
    ''' </summary>
    Private Function BuildInvoiceLineDimensionFixSql() As String
        Dim StoreIDValue As Long = CLng(OBJ.ToDec(StoreID.Text, Nothing))
        Dim TreeCostIDValue As Long = CLng(OBJ.ToDec(TreeCostID.Text, Nothing))
        Dim ProjectIDValue As Long = SilaDimensionTags.ToId(ProjectID.Text)
        Dim BranchIDValue As Long = SilaDimensionTags.ToId(BranchID.Text)
        Dim oldHeaderDr As DataRow = GetInvoiceOriginalHeader()
        ' Falls back to the current store when there is no original header or its StoreID is
        ' missing or null, so "IN (0, current)" then matches only empty stores.
        Dim oldInternalStoreID As Long = If(oldHeaderDr IsNot Nothing AndAlso oldHeaderDr.Table.Columns.Contains("StoreID") AndAlso Not oldHeaderDr.IsNull("StoreID"), CLng(OBJ.ToDec(oldHeaderDr("StoreID"), Nothing)), StoreIDValue)
        Return "UPDATE TblFatoraHaraka SET StoreID=" & If(FormType_Number = 14, "StoreID", "CASE WHEN ISNULL(StoreID,0) IN (0," & oldInternalStoreID & ") THEN " & StoreIDValue.ToString(CultureInfo.InvariantCulture) & " ELSE StoreID END") & ", TreeCostID=" & TreeCostIDValue & ", ProjectID=" & SilaDimensionTags.SqlValue(ProjectIDValue) & ", BranchID=" & SilaDimensionTags.SqlValue(BranchIDValue) &
               " WHERE FatoraID=" & OBJ.ToDec(FatoraID.Text, Nothing) &
               " AND DocumentType=" & DocumentType_Sheet &
               " AND (" & If(FormType_Number = 14, "ISNULL(StoreID, 0)<>" & StoreIDValue, "(ISNULL(StoreID, 0) IN (0," & oldInternalStoreID & ") AND ISNULL(StoreID, 0)<>" & StoreIDValue & ")") & " OR ISNULL(TreeCostID, 0)<>" & TreeCostIDValue & " OR ISNULL(ProjectID, 0)<>" & ProjectIDValue & " OR ISNULL(BranchID, 0)<>" & BranchIDValue & ")"
    End Function
    ''' <summary>
    ''' Raising FillGridRequestVersion and publishing a new PendingFatoraGridRead makes this display
    ''' the latest grid request, and the same state goes to ApplyFatoraTotalsForRead.
    ''' _gridPresentationTask stays pending until the Finally block completes it with true or false.
    ''' RunContinuationsAsynchronously keeps waiters from running inline inside TrySetResult.
    ''' </summary>
    Private Function ApplyTwoTripEntryDisplay(session As SilaInvoiceLineEntrySession) As Boolean
        Dim oldDirty As Boolean = is_Dirty
        FillGridRequestVersion += 1
        Dim completion As New TaskCompletionSource(Of Boolean)(TaskCreationOptions.RunContinuationsAsynchronously)
        _gridPresentationTask = completion.Task
        Dim readState As New FatoraGridReadState With {
            .Version = FillGridRequestVersion,
            .FatoraID = OBJ.ToDec(FatoraID.Text, Nothing),
            .DocumentType = DocumentType_Sheet,
            .ConnectionString = OBJ.SQLconn.ConnectionString
        }
        PendingFatoraGridRead = readState
        Dim applied As Boolean = False
        Try
            Dim LineID = TryAppendGridRows(session.DisplayRows)
            ' A non-positive id means the rows could not be appended. The caller gets False, and
            ' the Finally block still completes the task.
            If LineID <= 0 Then Return False
            InvalidateInvoiceLineOrderOpening()
            ApplyFatoraTotalsForRead(readState, session.DisplayTotals)
            FocusRowByID(CInt(LineID))
            ' Appending rows and totals may change the dirty flag, so the pre-entry state is
            ' restored.
            is_Dirty = oldDirty
            applied = True
            Return True
        Finally
            ' On any failure, including an exception, a previously approved order discard is
            ' withdrawn.
            If Not applied Then _invoiceOrderDiscardApproved = False
            completion.TrySetResult(applied)
        End Try
    End Function
    ''' <summary>
    ''' Does the same as ApplyTwoTripEntryDisplay but replaces the one row lineID in place. It does
    ''' not invalidate the line-order opening and does not reset the discard approval on failure.
    ''' </summary>
    Private Function ApplyTwoTripSingleRowDisplay(session As SilaInvoiceLineEntrySession, lineID As Long) As Boolean
        Dim oldDirty As Boolean = is_Dirty
        FillGridRequestVersion += 1
        Dim completion As New TaskCompletionSource(Of Boolean)(TaskCreationOptions.RunContinuationsAsynchronously)
        _gridPresentationTask = completion.Task
        Dim readState As New FatoraGridReadState With {
            .Version = FillGridRequestVersion,
            .FatoraID = OBJ.ToDec(FatoraID.Text, Nothing),
            .DocumentType = DocumentType_Sheet,
            .ConnectionString = OBJ.SQLconn.ConnectionString
        }
        PendingFatoraGridRead = readState
        Dim applied As Boolean = False
        Try
            If Not TryApplyGridSingleRow(session.DisplayRows, lineID) Then Return False
            ApplyFatoraTotalsForRead(readState, session.DisplayTotals)
            FocusRowByID(CInt(lineID))
            is_Dirty = oldDirty
            applied = True
            Return True
        Finally
            completion.TrySetResult(applied)
        End Try
    End Function
    ''' <summary>
    ''' The fields are cleared before any teardown, so code reached from here sees no active
    ''' session. An uncommitted session is torn down on the thread pool, without waiting, if the
    ''' entry was abandoned. Otherwise it is disposed. Any session, committed or not, forces a full
    ''' grid reload unless the entry was abandoned. The reload flag is cleared in either case.
    ''' </summary>
    Private Sub FinishTwoTripItemEntryNow()
        Dim session = _twoTripEntry
        _twoTripEntry = Nothing
        _twoTripAuthority = Nothing

        If session IsNot Nothing Then
            If Not session.Committed Then
                If EntryAbandoned() Then
                    Task.Run(Sub() session.TeardownCartAsync())
                Else
                    session.Dispose()
                End If
            End If

            _twoTripNeedsGridReload = True
        End If

        If _twoTripNeedsGridReload Then
            _twoTripNeedsGridReload = False
            If Not EntryAbandoned() Then
                FillGrid("", -1, False, FatoraGridRefreshMode.Full)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Nothing is shown while the form closes for an outage or the company link is lost. If
    ''' CustomerMessage returns the error text unchanged, that text is shown under the fixed "not
    ''' saved" headline. Otherwise genericText is used. A null err is treated as an empty string.
    ''' </summary>
    Private Sub ShowWriterRefusal(stage As String, err As String, genericText As String)
        If _closingForOutage OrElse SilaCompanyLinkState.IsLost Then Return
        Dim e As String = If(err, "").Trim()
        If e <> "" AndAlso String.Equals(VelratoFailureDiagnostics.CustomerMessage(e, ""), e, StringComparison.Ordinal) Then
            FrmVelratoErrorDetails.ShowFailure(
                "لم يُحفظ التعديل.",
                New InvalidOperationException(e),
                stage,
                Me,
                e,
                "")
            Return
        End If
        FrmVelratoErrorDetails.ShowFailure(genericText, New InvalidOperationException(If(err, "")), stage, Me, err, "")
    End Sub
    ''' <summary>
    ''' With the async writer the entry is captured into the batch for FlushItemEntryUserHistory.
    ''' Without it, the history is written immediately.
    ''' </summary>
    Private Sub QueueItemEntryUserHistory(batch As List(Of VelratoUserHistoryBatchEntry), useAsyncWriter As Boolean, historyDocumentType As Long, documentId As Long, movementType As String, description As String)
        If useAsyncWriter Then
            batch.Add(CaptureUserHistoryEntry(historyDocumentType, documentId, movementType, description))
            Return
        End If

        SetUserHistory(historyDocumentType, documentId, movementType, description)
    End Sub
    ''' <summary>
    ''' The batch is copied and then emptied before sending, so the same list can collect the next
    ''' round without resending these entries.
    ''' </summary>
    Private Sub FlushItemEntryUserHistory(batch As List(Of VelratoUserHistoryBatchEntry), useAsyncWriter As Boolean)
        If Not useAsyncWriter OrElse batch Is Nothing OrElse batch.Count = 0 Then Return
        Dim writes = batch.ToArray()
        batch.Clear()
        SetUserHistoryBatch(writes)
    End Sub
#End Region
#Region "Performance tuning propositions"
    ''' <summary>
    ''' <para>VERDICT: keep lazy, but pooled — one lazy player, reused and stopped,</para>
    ''' rather than a fresh CoCreateInstance of WMPLib on every verified entry.
    ''' </summary>
#End Region

    ''' <summary>
    ''' SetIsDirty ignores editor changes while this is true: inside an update scope, while loading
    ''' the invoice, or while binding the grid.
    ''' </summary>
    Private ReadOnly Property IsProgrammaticUpdate As Boolean
        Get
            Return ProgrammaticUpdateDepth > 0 OrElse IsLoadingInvoice OrElse IsBindingGrid
        End Get
    End Property

    ''' <summary>
    ''' Callers hold the returned scope in a Using block. EnableSkipEvent is passed through to
    ''' FatoraProgrammaticUpdateScope.
    ''' </summary>
    Private Function BeginProgrammaticUpdate(Optional EnableSkipEvent As Boolean = False) As IDisposable
        Return New FatoraProgrammaticUpdateScope(Me, EnableSkipEvent)
    End Function

    ''' <summary>
    ''' DirtyEventsBound makes the binding happen once per form, however often this is called.
    ''' </summary>
    Private Sub AddDirtyEvent(Controls As Control)
        If DirtyEventsBound Then Return
        AddDirtyEventRecursive(Controls)
        DirtyEventsBound = True
    End Sub

    ''' <summary>
    ''' Walks every nested container. Removing the handler before adding it keeps one subscription
    ''' per editor. A Tag of "SkipDirtyEvent" opts an editor out.
    ''' </summary>
    Private Sub AddDirtyEventRecursive(Controls As Control)
        For Each ctl As Control In Controls.Controls
            Dim txt As DevExpress.XtraEditors.TextEdit = TryCast(ctl, DevExpress.XtraEditors.TextEdit)
            If txt IsNot Nothing Then
                If IsNothing(txt.Tag) OrElse txt.Tag.ToString() <> "SkipDirtyEvent" Then
                    RemoveHandler txt.EditValueChanged, AddressOf SetIsDirty
                    AddHandler txt.EditValueChanged, AddressOf SetIsDirty
                End If
            End If
            If ctl.Controls.Count > 0 Then
                AddDirtyEventRecursive(ctl)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The factor resets to 1 rather than 0, so an empty cache never reports a zero unit factor.
    ''' </summary>
    Private Sub ResetMaxUnitCache()
        MaxUnitCacheItemID = 0
        MaxUnitCacheUnitID = 0
        MaxUnitCacheUnitKmia = 1
        MaxUnitCacheDefaultUnitID = 0
        MaxUnitCacheUnitName = ""
        MaxUnitCacheUnitsCount = 0
    End Sub

    ''' <summary>
    ''' The item id comes from the argument, or from ItemID when the argument is 0. Zero in both
    ''' clears the cache and returns False. A repeat request for the cached item returns True
    ''' without querying. Sorting by UnitKmia descending puts the largest factor first.
    ''' </summary>
    Private Function LoadMaxUnitCache(Optional SelectedItemID As Long = 0) As Boolean
        Dim TempItemID As Object = OBJ.ToDec(SelectedItemID, Nothing)
        If TempItemID = 0 Then
            TempItemID = OBJ.ToDec(ItemID.Text, Nothing)
        End If
        If TempItemID = 0 Then
            ResetMaxUnitCache()
            Return False
        End If
        If MaxUnitCacheItemID = TempItemID Then Return True
        Dim MaxUnitDT As DataTable = OBJ.GetDataTable("SELECT UnitID, UnitKmia, UnitName, UnitDefult FROM TblUnity WHERE ItemID=" & TempItemID & " ORDER BY UnitKmia DESC")
        Return ApplyMaxUnitCache(CLng(TempItemID), MaxUnitDT)
    End Function

    ''' <summary>
    ''' Rows arrive in descending factor order. The first row with UnitDefult 0 becomes the max
    ''' unit, and the first with UnitDefult 1 is kept as the default. For units with factors 24 and
    ''' 6 plus a default of 1, the max is the 24 unit. With only the default present, the max falls
    ''' back to it. Rows with other UnitDefult values are counted but not chosen.
    ''' </summary>
    Private Function ApplyMaxUnitCache(TempItemID As Long, MaxUnitDT As DataTable) As Boolean
        ResetMaxUnitCache()
        Dim DefaultUnitKmia As Decimal = 1
        Dim DefaultUnitName As String = ""
        If Not IsNothing(MaxUnitDT) AndAlso MaxUnitDT.Rows.Count > 0 Then
            MaxUnitCacheUnitsCount = MaxUnitDT.Rows.Count
            For i As Integer = 0 To MaxUnitDT.Rows.Count - 1
                Dim RowUnitID As Object = OBJ.ToDec(MaxUnitDT.Rows(i)("UnitID"), Nothing)
                Dim RowUnitKmia As Object = OBJ.ToDec(MaxUnitDT.Rows(i)("UnitKmia"), Nothing)
                Dim RowUnitName As String = MaxUnitDT.Rows(i)("UnitName").ToString()
                Dim RowUnitDefult As Object = OBJ.ToDec(MaxUnitDT.Rows(i)("UnitDefult"), Nothing)
                If RowUnitDefult = 1 AndAlso MaxUnitCacheDefaultUnitID = 0 Then
                    MaxUnitCacheDefaultUnitID = CLng(RowUnitID)
                    DefaultUnitKmia = CDec(RowUnitKmia)
                    DefaultUnitName = RowUnitName
                End If
                If RowUnitDefult = 0 AndAlso MaxUnitCacheUnitID = 0 Then
                    MaxUnitCacheUnitID = CLng(RowUnitID)
                    MaxUnitCacheUnitKmia = CDec(RowUnitKmia)
                    MaxUnitCacheUnitName = RowUnitName
                End If
            Next
        End If
        If MaxUnitCacheUnitID = 0 Then
            MaxUnitCacheUnitID = MaxUnitCacheDefaultUnitID
            MaxUnitCacheUnitKmia = DefaultUnitKmia
            MaxUnitCacheUnitName = DefaultUnitName
        End If
        ' A stored zero factor is replaced by 1.
        If MaxUnitCacheUnitKmia = 0 Then
            MaxUnitCacheUnitKmia = 1
        End If
        MaxUnitCacheItemID = TempItemID
        Return True
    End Function

    ''' <summary>
    ''' Fills the cache from precomputed entry columns to skip the TblUnity query. It needs all nine
    ''' columns, exactly one default unit, and non-zero item, unit-count and default-unit values.
    ''' Returning False before ResetMaxUnitCache leaves the existing cache untouched.
    ''' </summary>
    Private Function TryApplyMaxUnitCacheFromItemRow(ItemDr As DataRow) As Boolean
        If ItemDr Is Nothing OrElse ItemDr.Table Is Nothing Then Return False
        For Each ColumnName As String In New String() {"VelratoEntryItemID", "VelratoEntryUnitCount", "VelratoEntryDefaultUnitCount", "VelratoEntryDefaultUnitID", "VelratoEntryDefaultUnitKmia", "VelratoEntryDefaultUnitName", "VelratoEntryMaxUnitID", "VelratoEntryMaxUnitKmia", "VelratoEntryMaxUnitName"}
            If Not ItemDr.Table.Columns.Contains(ColumnName) Then Return False
        Next
        If OBJ.ToDec(ItemDr("VelratoEntryDefaultUnitCount"), Nothing) <> 1 Then Return False
        Dim EntryItemID As Object = OBJ.ToDec(ItemDr("VelratoEntryItemID"), Nothing)
        Dim EntryUnitCount As Object = OBJ.ToDec(ItemDr("VelratoEntryUnitCount"), Nothing)
        Dim EntryDefaultUnitID As Object = OBJ.ToDec(ItemDr("VelratoEntryDefaultUnitID"), Nothing)
        If EntryItemID = 0 OrElse EntryUnitCount = 0 OrElse EntryDefaultUnitID = 0 Then Return False
        ResetMaxUnitCache()
        MaxUnitCacheItemID = CLng(EntryItemID)
        MaxUnitCacheUnitsCount = CInt(EntryUnitCount)
        MaxUnitCacheDefaultUnitID = CLng(EntryDefaultUnitID)
        Dim DefaultUnitKmia As Object = OBJ.ToDec(ItemDr("VelratoEntryDefaultUnitKmia"), Nothing)
        Dim DefaultUnitName As String = ItemDr("VelratoEntryDefaultUnitName").ToString()
        MaxUnitCacheUnitID = CLng(OBJ.ToDec(ItemDr("VelratoEntryMaxUnitID"), Nothing))
        MaxUnitCacheUnitKmia = CDec(OBJ.ToDec(ItemDr("VelratoEntryMaxUnitKmia"), Nothing))
        MaxUnitCacheUnitName = ItemDr("VelratoEntryMaxUnitName").ToString()
        ' A zero max unit means none was supplied, so the default unit stands in, as in
        ' ApplyMaxUnitCache.
        If MaxUnitCacheUnitID = 0 Then
            MaxUnitCacheUnitID = CLng(EntryDefaultUnitID)
            MaxUnitCacheUnitKmia = CDec(DefaultUnitKmia)
            MaxUnitCacheUnitName = DefaultUnitName
        End If
        If MaxUnitCacheUnitKmia = 0 Then
            MaxUnitCacheUnitKmia = 1
        End If
        Return True
    End Function

    ''' <summary>
    ''' Clearing the key and setting the reload flag forces the next serial selection to reload.
    ''' Optionally the serial grid is unbound too.
    ''' </summary>
    Private Sub InvalidateSerialSelectionCache(Optional ClearDataSource As Boolean = False)
        LastSerialSelectionKey = ""
        SerialSelectionReloadRequired = True
        If ClearDataSource Then
            GridControl6.DataSource = Nothing
        End If
    End Sub

    ''' <summary>
    ''' A finalized document never becomes dirty. For a saved invoice with rows, form types 5, 13,
    ''' 17 and 18 show the "save invoice" caption. Every other case shows "approve document". The
    ''' tag is always BtnDon.
    ''' </summary>
    Private Sub SetIsDirty(sender As Object, e As EventArgs)
        If IsProgrammaticUpdate Then Return
        If DonDocumentLable.Visible Then
            is_Dirty = False
            Return
        End If
        is_Dirty = True
        If OBJ.ToDec(FatoraID.Text, Nothing) <> 0 And GridView1.RowCount > 0 Then
            If FormType_Number = 5 Or FormType_Number = 17 Or FormType_Number = 13 Or FormType_Number = 18 Then
                BtnFatoraDon.Text = "حـفـظ الفاتورة"
                BtnFatoraDon.Tag = "BtnDon"
            Else
                BtnFatoraDon.Text = "اعتماد المستند"
                BtnFatoraDon.Tag = "BtnDon"
            End If
        Else
            BtnFatoraDon.Text = "اعتماد المستند"
            BtnFatoraDon.Tag = "BtnDon"
        End If
    End Sub

    ''' <summary>
    ''' Plays only when both sheet settings are 1. POS and restaurant sheets with the reuse switch
    ''' on share one player. It is created once with autoStart off and is later stopped before
    ''' replay, so each entry restarts the sound. Other sheets create a new player each time. The
    ''' Finally block logs the "sound" step even after an early Return or an exception.
    ''' </summary>
    Private Sub PlayWavRingtone()
        MarkInvoiceEntryGap("before-sound")
        Dim ReusePlayer As Boolean = False
        Try
            If Sheet_ShowUserShortCutButtonLegacy <> 1 OrElse Sheet_ChFatoraLiveEnter <> 1 Then Return
            ReusePlayer = VelratoStartupPerformanceSwitches.InvoiceEntryReuseSoundPlayer AndAlso (Sheet_Fatora_POS = 1 OrElse Sheet_Fatora_Resturant = 1)
            Dim RingPath As String = System.IO.Path.Combine(Application.StartupPath, "Ring.mp3")
            If ReusePlayer Then
                If _invoiceEntrySoundPlayer Is Nothing Then
                    If Not System.IO.File.Exists(RingPath) Then Return
                    _invoiceEntrySoundPlayer = New WindowsMediaPlayer()
                    _invoiceEntrySoundPlayer.settings.autoStart = False
                    _invoiceEntrySoundPlayer.URL = RingPath
                Else
                    _invoiceEntrySoundPlayer.controls.stop()
                End If
                _invoiceEntrySoundPlayer.controls.play()
            ElseIf System.IO.File.Exists(RingPath) Then
                Dim Player As New WindowsMediaPlayer()
                Player.URL = RingPath
                Player.controls.play()
            End If
        Catch ex As Exception
            ' A failure on the shared player discards it, so the next call builds a new one.
            If ReusePlayer Then
                ReleaseInvoiceEntrySoundPlayer()
            End If
        Finally
            MarkInvoiceEntryGap("sound")
        End Try
    End Sub

    ''' <summary>
    ''' Releases the shared player when the form is disposed.
    ''' </summary>
    Private Sub DisposeInvoiceEntrySoundPlayer(sender As Object, e As EventArgs) Handles Me.Disposed
        ReleaseInvoiceEntrySoundPlayer()
    End Sub

    ''' <summary>
    ''' The field is cleared first, so no caller can reach a half-released player. close and
    ''' ReleaseComObject each have their own Try, so a failure in one does not skip the other.
    ''' </summary>
    Private Sub ReleaseInvoiceEntrySoundPlayer()
        Dim Player As WindowsMediaPlayer = _invoiceEntrySoundPlayer
        _invoiceEntrySoundPlayer = Nothing
        If Player Is Nothing Then Return
        Try
            Player.close()
        Catch ex As Exception
        End Try
        Try
            If Marshal.IsComObject(Player) Then
                Marshal.ReleaseComObject(Player)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rounds down to the nearest quarter by the size of the fraction: 7.6 gives 7.5, 7.8 gives
    ''' 7.75 and 7.2 gives 7. Negative values floor first, so -1.3 becomes -2 + 0.5 = -1.5. The
    ''' floor goes into an Integer, so values outside that range overflow.
    ''' </summary>
    Function Taqreep(ByVal value As Decimal) As Decimal
        Dim integerPart As Integer = Math.Floor(value) ' Get the integer part
        Dim decimalPart As Double = value - integerPart ' Get the decimal part
        Dim decimalString As Double
        Select Case True
            Case decimalPart < 0.25
                decimalString = 0
            Case decimalPart < 0.5
                decimalString = 0.25
            Case decimalPart < 0.75
                decimalString = 0.5
            Case Else
                decimalString = 0.75
        End Select
        Return integerPart + decimalString
    End Function

End Class
