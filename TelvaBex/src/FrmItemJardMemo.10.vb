' Loads the chosen store's item rows on a background task, queues and saves row edits in batches,
' and opens a memo session by reading its header before reloading rows. Reloads use a version
' counter so only the newest load updates the grid. Saves go through one shared queue drained by a
' single runner that the running flag guards. The flush routine stops the save timer, commits any
' open cell edit and then waits for that runner before work that could lose edits.
Imports System.Threading
Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.Printing
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraSpreadsheet

Partial Public Class FrmItemJardMemo
    Inherits XtraForm

    ' ============================================================
    ' Data loading / saving / sessions
    ' ============================================================

    Private Async Function ReloadRowsAsync() As Task
        ' Each reload takes a new version number; results or errors are ignored if a newer reload
        ' has started or the form is gone.
        Dim version = Interlocked.Increment(_loadVersion)
        Dim storeNo As Long = CLng(OBJ.ToDec(StoreID.Text))
        ' A store number of zero clears the grid and status and skips loading.
        If storeNo = 0 Then
            BindRows(Nothing)
            _loadingRows = False
            HideLoadingPanel()
            UpdateCommandState()
            SetStatus("")
            Return
        End If

        ' All control values are read here on the UI thread, so the background load does not touch
        ' controls. Lookups are requested only when the store differs from the one they were last
        ' loaded for. The item codes are passed as a new dictionary.
        Dim request As New LoadRequest With {
            .SessionID = CLng(OBJ.ToDec(SessionID.Text)),
            .Deleted = CurrentSessionDeleted,
            .StoreID = storeNo,
            .TreeCostID = CLng(OBJ.ToDec(TreeCostID.Text)),
            .TreeCostName = TreeCostName.Text.Trim(),
            .SheetID = CLng(OBJ.ToDec(SheetID.Text)),
            .NeedLookups = _lookupStoreID <> storeNo,
            .ItemCodes = New Dictionary(Of Long, String)(_itemCodes)
        }
        ' The focused key is read before the data source is cleared, so focus can be restored
        ' after rebinding.
        Dim focusedKey As String = FocusedRowKey()

        _loadingRows = True
        SetStatus("جارٍ التحميل…")
        GridControl1.DataSource = Nothing
        GridControl1.Invalidate()
        UpdateCommandState()
        Dim result As LoadResult
        Try
            result = Await Task.Run(Function() LoadRowsCore(request))
        Catch ex As Exception
            If version <> _loadVersion OrElse IsDisposed Then Return
            _loadingRows = False
            HideLoadingPanel()
            UpdateCommandState()
            SetStatus("تعذر تحميل الأصناف: " & FrmItemJardMemo.ShortReason(ex))
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر تحميل أصناف المخزن. أعد المحاولة.", ex, "FrmItemJardMemo.ReloadRowsAsync", Me, ex.Message, MessageBoxIcon.Error, "")
            Return
        End Try
        If version <> _loadVersion OrElse IsDisposed Then Return
        If result.Lookups IsNot Nothing Then ApplyLookups(result.Lookups, result.StoreID)
        BindRows(result.Rows)
        If focusedKey <> "" Then FocusRowByKey(focusedKey)
        _lastLoadMilliseconds = result.Milliseconds
        _loadingRows = False
        HideLoadingPanel()
        UpdateCommandState()
        Dim rowCount As Integer = result.Rows.Rows.Count
        Dim statusText As String = If(rowCount = 0, "لا توجد أصناف.", "تم تحميل " & FrmItemJardMemo.ItemsCountText(rowCount, False) & ".")
        If OBJ.ToDec(SessionID.Text) <> 0 AndAlso _positionTotal > 0 Then
            statusText &= " المذكرة " & FrmItemJardMemo.PositionSentence(_positionNo, _positionTotal) & "."
        End If
        ' For a deleted memo this message replaces the count and position text.
        If CurrentSessionDeleted AndAlso OBJ.ToDec(SessionID.Text) <> 0 Then statusText = "هذه المذكرة محذوفة؛ تُعرض للقراءة فقط، ويمكنك استرجاعها."
        SetStatus(statusText)
    End Function

    ''' <summary>
    ''' Any exception from the queue is shown in the status bar instead of escaping this Async Sub.
    ''' </summary>
    Private Async Sub StartSaveQueue()
        Try
            Await RunSaveQueueAsync()
        Catch ex As Exception
            SetStatus("تعذر الحفظ: " & FrmItemJardMemo.ShortReason(ex))
        End Try
    End Sub

    Private Async Function RunSaveQueueAsync() As Task
        ' Only one runner drains the queue at a time; the Finally block clears the flag even on an
        ' early return.
        If _saveRunning Then Return
        _saveRunning = True
        Try
            Do While _saveQueue.Count > 0 AndAlso Not IsDisposed
                Dim batch As New List(Of SaveRequest)()
                ' A full save is sent alone. Otherwise consecutive partial requests are grouped up
                ' to MaxBatch. With a queue of partial, partial, full, partial, the batches are
                ' the two partials, then the full save, then the last partial.
                If _saveQueue(0).FullSave Then
                    batch.Add(_saveQueue(0))
                    _saveQueue.RemoveAt(0)
                Else
                    Do While _saveQueue.Count > 0 AndAlso Not _saveQueue(0).FullSave AndAlso batch.Count < MaxBatch
                        batch.Add(_saveQueue(0))
                        _saveQueue.RemoveAt(0)
                    Loop
                End If

                ' The session number is read on the UI thread once per batch, before the
                ' background save.
                Dim sessionNo As Long = CLng(OBJ.ToDec(SessionID.Text))
                For Each req In batch
                    ' The batch's keys are marked as saving and the grid layout is refreshed so
                    ' they show that state.
                    _saveStates(req.Key) = StateSaving
                Next
                GridView1.LayoutChanged()

                Dim saveActivity = SaveStatus.BeginOperation()
                Dim outcome As SaveOutcome = Await Task.Run(Function() ExecuteSaveChunk(sessionNo, batch))
                ' If the form was disposed during the save, the outcome is not applied.
                If IsDisposed Then Return
                ApplySaveOutcome(batch, outcome, saveActivity)
            Loop
        Finally
            _saveRunning = False
        End Try
    End Function

    ''' <summary>تضمن التقاط الحالة الأخيرة: تنتظر إنهاء الحفظ الجاري والقائمة المنتظرة
    ''' (كحد أقصى ~5 دقائق) قبل أي عملية قد تفقد التعديلات.
    ''' ترجع «صحيح» إذا فُرغت قائمة الحفظ (أو لم يكن هناك شيء)، و«خطأ» خلاف ذلك.</summary>
    Private Async Function FlushSavesAsync() As Task(Of Boolean)
        SaveTimer.Stop()
        If GridView1.IsEditing Then GridView1.PostEditor() : GridView1.CloseEditor()
        SaveTimer.Stop()

        Dim waited As Integer = 0
        ' The limit counts loop passes. At 50 ms per wait, 6000 passes is about 300 seconds,
        ' though passes that run the queue may take longer.
        Do While (_saveRunning OrElse _saveQueue.Count > 0) AndAlso Not IsDisposed AndAlso waited < 6000 '   ~5 دقائق قصوى
            ' When no runner is active but requests remain, this method drains the queue itself;
            ' otherwise it polls.
            If Not _saveRunning AndAlso _saveQueue.Count > 0 Then
                Await RunSaveQueueAsync()
            Else
                Await Task.Delay(50)
            End If
            waited += 1
        Loop
        ' This is true only when the queue is empty and idle. After a timeout or disposal it can
        ' be false.
        Return _saveQueue.Count = 0 AndAlso Not _saveRunning
    End Function

    Private Async Function OpenSessionAsync(ByVal sessionNo As Long) As Task
        Dim head As DataRow = Await Task.Run(Function() SilaItemJardMemoService.ReadSessionHeaderForScreen(sessionNo))
        ' A missing header leaves the current screen as it is and skips the reload.
        If IsDisposed OrElse head Is Nothing Then Return
        ApplySessionHeader(head)
        Await ReloadRowsAsync()
    End Function

End Class
