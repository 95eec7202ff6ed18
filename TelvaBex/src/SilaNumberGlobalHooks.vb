' Applies per-kind number formatting to the application's own open forms, driven by
' Application.Idle. Each idle pass, throttled by the open-form count and time, attaches to grid
' views and to text editors whose field or control name appears in the Fields map. A format
' snapshot is captured in one of two ways. Without branch profiles it is captured inline and
' shared across a pass. With branch profiles it is captured once on a background task, guarded by
' an owner token, a retry backoff and a revision counter that SettingsSaved bumps. Weak tables
' remember which forms, views and editors are already attached, and in restricted sessions cached
' balance fields are masked after a background clearance check.
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base

Public NotInheritable Class SilaNumberGlobalHooks
    ''' <summary>
    ''' All members are Shared, so the private constructor keeps the class from being instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    Private Shared _installed As Boolean
    ''' <summary>
    ''' The branch fields below describe one session and connection string together, are reset as a
    ''' group when either changes, and are only read or written under BranchSnapshotLock.
    ''' </summary>
    Private Shared _branchCaptureOwner As Object
    Private Shared _branchSession As VelratoSessionContext
    Private Shared _branchSource As String
    Private Shared _branchSnapshot As VelratoNumberFormat.Snapshot
    ''' <summary>
    ''' Until this time, branch scans reuse _branchSnapshot instead of starting a new capture.
    ''' </summary>
    Private Shared _branchRetryUtc As DateTime
    ''' <summary>
    ''' Each accepted SettingsSaved bumps this revision, and a capture that started under an older
    ''' revision is not stored, so a slow read cannot overwrite newer saved settings.
    ''' </summary>
    Private Shared _branchFormatRevision As Long
    Private Shared ReadOnly BranchSnapshotLock As New Object
    Private Shared _fields As Dictionary(Of String, VelratoNumberKind)

    Public Shared ReadOnly Property Fields As IDictionary(Of String, VelratoNumberKind)
        Get
            ' Built on first access and then reused for every later lookup.
            If _fields Is Nothing Then _fields = BuildFields()
            Return _fields
        End Get
    End Property

    ''' <summary>
    ''' Names match case-insensitively, and the first kind added wins. For example, "total" in the
    ''' Amount list is skipped because "Total" is already there, and ItemMelsavel stays Quantity. The
    ''' ContainsKey check stops Dictionary.Add from throwing on such duplicates.
    ''' </summary>
    Private Shared Function BuildFields() As Dictionary(Of String, VelratoNumberKind)
        Dim result As New Dictionary(Of String, VelratoNumberKind)(StringComparer.OrdinalIgnoreCase)
        Dim add = Sub(kind As VelratoNumberKind, names As String)
                      For Each raw In names.Split(","c)
                          Dim name = raw.Trim()
                          If name.Length > 0 AndAlso Not result.ContainsKey(name) Then result.Add(name, kind)
                      Next
                  End Sub
        ' Matched against grid column FieldName values and TextEdit.Name, so these lists decide
        ' which grid columns and editors get formatted.
        add(VelratoNumberKind.Quantity, "Kmia,KmiaShra,KmiaPay,FatoraKmia,UnitKmia,ItemKmia,ItemKmiaGift,MaxUnitKmia,DisplayMaxUnitKmia,EnterKmia,BookKmia,KmiaJard,MontajKmia,PhysicalKmia,WelvezoHajezKmia,SerialKmiaShra,SerialKmiaPay,Quantity,SalesQuantity,PresQuantity,ItemMelsavel,StoreMelsavel,SlahiaMelsavel,UnitMelsavel,Melsavel,ItemMelsavelLow,FatoraKmia_Mardod,OriginalBookKmia,RolledPhysicalKmia,LedgerKmiaAtCount,JardRawCountKmia,JardBookKmiaAtCount,MovementAfterCount,JardMovementAfterCount,ManualSalesQuantity,ActualBaseQuantity,PlannedBaseQuantity,RecipeRawQuantity,RecipeOutputBaseQuantity,WageQuantity,ManualWageQuantity,PieceCount,QtyPerDay,SumKmia,TotalKmia,MelsavelKmia,KmiaBefore,KmiaAfter,Aladad,Altol,Alard,Alertefa,ItemAladad,ItemAltol,ItemAlard,ItemAlertefa,TotalPCs,FatoraPCs,ItemCount,KmiaTotal,TotalQuantity,Weight,Area,Volume")
        add(VelratoNumberKind.Price, "Sar,CurrSar,ItemSar,ItemSarJ,ItemSarJJ,ItemSarPay,ItemSarPayJ,UnitSar,DocSar,SellingPrice,Sar_Mardod,EstimatedUnitPrice,itm_sar_pay,WelvezoNaqlListPrice,RoomSar,room_sar")
        add(VelratoNumberKind.Cost, "ItemCost,CurrCost,UnitCost,NewUnitCost,OldUnitCost,PreviousItemCost,CostBeforeExpenses,CostBeforeExpenses6,CostAfterExpenses6,KmiaCost,CurrCost_da,CurrCost_ma")
        add(VelratoNumberKind.Rate, "CurrSarf,CurrSarf_da,CurrSarf_ma,AvgCurrSarf,SarSarf")
        add(VelratoNumberKind.Percent, "DiscountPercent,WelvezoNisba,CostAllocationPercent,OverheadPercent,KmiaNisba,ItemKmiaNisba,MontajItemNisba,CurrAlkhasmNisba,AlkhasmNisba")
        add(VelratoNumberKind.Amount, "Sum,Alkhasm,Alsafy,Almadfo,Albaqy,Alqema,Alrebah,FatoraTotal,FatoraAlkhasm,FatoraAlsafy,FatoraAlmadfo,FatoraAlmadfoCard,FatoraAlbaqy,FatoraRebah,FatoraTotalCost,FatoraTotalMasrof,CurrFatoraTotal,CurrFatoraAlkhasm,CurrFatoraAlsafy,CurrFatoraAlmadfo,CurrFatoraAlmadfoCard,CurrFatoraAlbaqy,CurrFatoraTotalCost,ma,da,Currma,Currda,ma1,da1,ma2,da2,sum_ma,sum_da,SumMa,SumDa,CurrMelsavel,TreeMelsavel,TreeCurrMelsavel,TreeMelsavelBefor,TreeMelsavelAfter,MelsavelFirstMa,MelsavelFirstDa,OpeningBalance,BookBalance,Amount,AmountBase,AmountCurrency,BaseAmount,TotalCost,InventoryCostTotal,EsalAlQema,EsalAlkhasm,EsalAlQema_da,EsalAlQema_ma,CurrEsalAlQema,CurrEsalAlkhasm,CurrEsalAlQema_da,CurrEsalAlQema_ma,WelvezoTotal,WelvezoSafy,WelvezoHomola,WelvezoNaqlQema,ItemAlKhasm,ItemAledafat,MandobQema,SumAlmadfo,TotalAlmadfo,total,total_almadfo,ExpenseAllocated,ExpenseAllocated3,ManualExpenseAllocation,AltahmelQema,AljardQema,DocAlqema,doc_alqema,DocSum,ItemCostSum,SumCurrCost,SumCurrCost_da,SumCurrCost_ma,AllocatedDiscountBase,AmalQema,BaladyQema,NaqabaQema,DriverQema,EntajCostQema,GarmetraAmalCost,GarmetraAmalCostQema,ContractValue,ClosingAmount,OpeningAmount,CurrentAmount,RemainingAmount,DifferenceAmount,ActualAmount,DefaultAmount,ProceedsAmount,DepAmount,CostAmount,ActualCost,PlannedCost,EstimatedCost,JardCost,NewCostTotal,OldCostTotal,DirectMaterialCost,SharedMaterialCost,CapitalizedCost,CorrectedAmount,OldAmount,ExpectedCash,ActualCash,OpeningCash,OpeningBank,HospitalCashAmount,HospitalCardAmount,RoomTotalSar,room_total_sar,TotalBase,TotalCurrency,TotalZyadaValue,TotalAjezValue,AjezAmount,FaiedAmount,SettlementDelivered,SettlementReceived,ShiftDifference,CustomerMaxMelsavel,MaxMelsavel,max_melsavel,OperatingDebit,OperatingCredit,CurrCredit,ComparativeAmount,UserKhazenaQema,TxtUserKhazenaQema,MasrofQema,Masrof,ItemMasrof,Total,NetTotal,GrossTotal,DiscountTotal,Paid,Remaining,Balance")
        Return result
    End Function

    ''' <summary>
    ''' Starting at -1 guarantees that the first idle event performs a scan, because no real form
    ''' count equals it.
    ''' </summary>
    Private Shared _lastCount As Integer = -1
    Private Shared _lastScan As DateTime = DateTime.MinValue
    ''' <summary>
    ''' Weak keys let forms, views and editors be collected normally. SeenEditors also keeps each
    ''' EditorAttachment alive exactly as long as its editor.
    ''' </summary>
    Private Shared ReadOnly Seen As New ConditionalWeakTable(Of Form, Object)
    Private Shared ReadOnly SeenGrids As New ConditionalWeakTable(Of GridView, Object)
    Private Shared ReadOnly SeenEditors As New ConditionalWeakTable(Of Global.DevExpress.XtraEditors.BaseEdit, EditorAttachment)

    ''' <summary>
    ''' Repeated calls are ignored, so the idle and settings handlers are subscribed only once.
    ''' </summary>
    Public Shared Sub Install()
        If _installed Then Return
        _installed = True
        AddHandler VelratoNumberFormat.SettingsSaved, AddressOf BranchSettingsSaved
        AddHandler Application.Idle, AddressOf OnIdle
    End Sub

    Private Shared Sub OnIdle(sender As Object, e As EventArgs)
        Dim count = Application.OpenForms.Count
        ' Rescans happen only when the open-form count changes or 1200 ms have passed. For
        ' example, with 3 forms and a scan 500 ms ago this returns, while opening a fourth form
        ' scans at once.
        If count = _lastCount AndAlso (DateTime.UtcNow - _lastScan).TotalMilliseconds < 1200 Then Return
        _lastCount = count
        _lastScan = DateTime.UtcNow
        Dim source As String
        ' Any exception while reading the connection string skips this pass. The timestamps are
        ' already updated, so the next attempt follows the normal throttle.
        Try
            source = OBJ.SQLconn.ConnectionString
        Catch
            Return
        End Try
        If String.IsNullOrWhiteSpace(source) Then Return
        ' The branch path is used when branch profiles exist and either the local copy is active
        ' or a profile matches the database named in InitialCatalog. ScanBranchForms is Async Sub,
        ' so this handler returns without waiting for it.
        If VelratoBranchProfileStore.HasAny() AndAlso
           (VelratoConnectionSettings.LocalCopyActive OrElse
            VelratoBranchProfileStore.TryLoad(New SqlConnectionStringBuilder(source).InitialCatalog) IsNot Nothing) Then
            ScanBranchForms(source)
            Return
        End If

        ' Passed ByRef so that the first form needing a snapshot captures it and later forms in
        ' this pass reuse it. An unreadable result makes the next form try again.
        Dim passSnapshot As VelratoNumberFormat.Snapshot = Nothing
        ' The list is copied first because forms opening or closing during attachment would
        ' otherwise invalidate enumeration of OpenForms.
        For Each form In Application.OpenForms.Cast(Of Form)().ToList()
            Try
                AttachForm(form, source, passSnapshot)
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                Trace.TraceWarning("SILA_NUMBER_ATTACH " & ex.GetType().Name)
                ' Unmarking the form lets a later scan retry it. Views and editors already
                ' attached stay in their own tables and are skipped on the retry.
                Seen.Remove(form)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Only readable snapshots that belong to the current branch source are kept. The lock is
    ''' needed because ScanBranchForms reads these fields around its background capture.
    ''' </summary>
    Private Shared Sub BranchSettingsSaved(snapshot As VelratoNumberFormat.Snapshot)
        SyncLock BranchSnapshotLock
            If snapshot Is Nothing OrElse Not snapshot.IsReadable OrElse
               Not snapshot.BelongsTo(_branchSource) Then Return
            _branchSnapshot = snapshot
            _branchFormatRevision += 1
        End SyncLock
    End Sub

    Private Shared Sub AttachForm(form As Form, source As String, ByRef passSnapshot As VelratoNumberFormat.Snapshot)
        ' Forms without a handle are skipped before being marked, so a later scan picks them up
        ' once their handle exists.
        If form Is Nothing OrElse form.IsDisposed OrElse Not form.IsHandleCreated Then Return

        ' Only touch forms belonging to this toolbox (including embedded UserControls).
        If Not ReferenceEquals(form.GetType().Assembly, GetType(SilaNumberGlobalHooks).Assembly) Then Return
        Dim attached As Object = Nothing
        ' The form is marked before the snapshot check. Each form is therefore visited at most
        ' once unless its attach throws, even when no readable snapshot is available for it.
        If Seen.TryGetValue(form, attached) Then Return
        Seen.Add(form, "1")

        ' ScanBranchForms passes an already readable snapshot, so on that path Capture is not
        ' called here.
        If passSnapshot Is Nothing OrElse Not passSnapshot.IsReadable Then
            passSnapshot = VelratoNumberFormat.Capture(source)
        End If
        Dim snapshot = passSnapshot
        If snapshot Is Nothing OrElse Not snapshot.IsReadable Then Return

        AttachControls(form, form, source, snapshot)
    End Sub

    ''' <summary>
    ''' Walks the control tree depth first. Every GridView in a GridControl's ViewCollection is
    ''' attached, and every TextEdit except MemoEdit goes to AttachEditor.
    ''' </summary>
    Private Shared Sub AttachControls(owner As Form, parent As Control, source As String, snapshot As VelratoNumberFormat.Snapshot)
        For Each control As Control In parent.Controls
            If TypeOf control Is GridControl Then
                For Each view As GridView In DirectCast(control, GridControl).ViewCollection.OfType(Of GridView)()
                    AttachView(owner, view, source, snapshot)
                Next
            End If
            If TypeOf control Is TextEdit AndAlso Not TypeOf control Is MemoEdit Then AttachEditor(owner, DirectCast(control, TextEdit), snapshot)
            If control.HasChildren Then AttachControls(owner, control, source, snapshot)
        Next
    End Sub

    Private Const HiddenBalanceText As String = "••••"
    Private Shared _hideCachedBalances As Boolean
    Private Shared _hideSource As String
    Private Shared _hideCheckedUtc As DateTime = DateTime.MinValue
    Private Shared _hideRefreshRunning As Integer

    ''' <summary>
    ''' Answers from cached state without waiting on SQL, and returns True both when the session
    ''' check throws and while no decision exists yet for the current connection string.
    ''' </summary>
    Public Shared Function HideCachedBalances() As Boolean
        Try
            If Not SilaDocumentClassification.IsRestrictedSession() Then Return False
        Catch
            Return True
        End Try
        Dim source = CurrentSource()
        ' A refresh starts when the cached decision is for another source or is 60 seconds old.
        ' CompareExchange lets it start only when the flag was 0, so at most one refresh runs at a
        ' time.
        If Not (String.Equals(source, _hideSource, StringComparison.Ordinal) AndAlso
            (DateTime.UtcNow - _hideCheckedUtc).TotalSeconds < 60) AndAlso
           Interlocked.CompareExchange(_hideRefreshRunning, 1, 0) = 0 Then
            Dim clearance As Integer
            Try
                ' If reading or converting the clearance throws, 0 is used, which is below the
                ' fallback classified level of 2, so balances stay hidden.
                clearance = CByte(SilaDocumentClassification.CurrentClearance())
            Catch
                clearance = 0
            End Try
            ' The SQL query runs on a worker thread so a display-text handler on the UI thread is
            ' never blocked. The flag is cleared in Finally even if the refresh throws.
            Task.Run(Sub()
                         Try
                             RefreshHideDecision(source, clearance)
                         Finally
                             Interlocked.Exchange(_hideRefreshRunning, 0)
                         End Try
                     End Sub)
        End If
        ' After a source switch this returns True until RefreshHideDecision records the new
        ' source. For example, moving from connection A to B hides balances until B's check
        ' finishes.
        Return Not String.Equals(source, _hideSource, StringComparison.Ordinal) OrElse _hideCachedBalances
    End Function
    Private Shared Sub RefreshHideDecision(source As String, clearance As Integer)
        Try
            ' The query also falls back to level 2 when the database defines no
            ' dbo.fnSilaClassifiedMaxLevel scalar function.
            Dim classified As Integer = 2
            Using cn As New SqlConnection(source)
                cn.Open()
                Using cmd As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.fnSilaClassifiedMaxLevel',N'FN') IS NULL THEN CONVERT(tinyint,2) ELSE dbo.fnSilaClassifiedMaxLevel() END", cn)
                    cmd.CommandTimeout = 10
                    classified = Convert.ToInt32(cmd.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
                End Using
            End Using
            ' Balances are hidden when the clearance is below the classified level. For example,
            ' clearance 1 against level 2 hides them, while clearance 2 shows them.
            _hideCachedBalances = clearance < classified
            _hideSource = source
            _hideCheckedUtc = DateTime.UtcNow
        Catch
            ' Any failure hides balances and is cached for 60 seconds, the same as a successful
            ' answer.
            _hideCachedBalances = True
            _hideSource = source
            _hideCheckedUtc = DateTime.UtcNow
        End Try
    End Sub

    ''' <summary>
    ''' Compared case-insensitively against grid column FieldName values and editor control names.
    ''' </summary>
    Public Shared ReadOnly CachedBalanceFields As New HashSet(Of String)(
        New String() {"TreeMelsavel", "TreeCurrMelsavel", "CurrMelsavel", "ItemMelsavel", "StoreMelsavel", "SlahiaMelsavel", "UnitMelsavel"},
        StringComparer.OrdinalIgnoreCase)

    Private Shared Sub HideBalanceCell(sender As Object, e As CustomColumnDisplayTextEventArgs)
        ' Null and DBNull cells keep their normal text, so only cells with a value are masked.
        If e.Column Is Nothing OrElse Not CachedBalanceFields.Contains(e.Column.FieldName) OrElse e.Value Is Nothing OrElse Convert.IsDBNull(e.Value) Then Return
        If HideCachedBalances() Then e.DisplayText = HiddenBalanceText
    End Sub

    Private Shared Sub AttachView(owner As Form, view As GridView, source As String, snapshot As VelratoNumberFormat.Snapshot)
        Dim attached As Object = Nothing
        If SeenGrids.TryGetValue(view, attached) Then Return
        SeenGrids.Add(view, "1")
        ' Restriction is checked once, when the view is first attached. The handler then consults
        ' HideCachedBalances on every cell it draws.
        If SilaDocumentClassification.IsRestrictedSession() Then
            AddHandler view.CustomColumnDisplayText, AddressOf HideBalanceCell
        End If
        ' Forms with their own column-specific presentation retain control.
        If VelratoNumberDisplayHooks.IsGridAttached(view) Then Return
        ' The source is passed both as a fixed value and as a CurrentSource delegate, so the hooks
        ' can also read the live connection string later.
        VelratoNumberDisplayHooks.AttachGridCaptured(owner, view, source, Function() CurrentSource(), Fields, snapshot, Nothing, Nothing)
    End Sub

    Private Shared Function CurrentSource() As String
        Try
            ' Returns an empty string instead of throwing when the connection string cannot be
            ' read.
            Return OBJ.SQLconn.ConnectionString
        Catch
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Owns all subscriptions for one numeric editor. Because VelratoNumberFormat.SettingsSaved is
    ''' a shared event, the attachment unsubscribes on Disposed so the event stops referencing it
    ''' and its editor.
    ''' </summary>
    Private NotInheritable Class EditorAttachment
        Private ReadOnly _editor As Global.DevExpress.XtraEditors.TextEdit
        Private ReadOnly _kind As VelratoNumberKind
        Private _snapshot As VelratoNumberFormat.Snapshot

        Public Sub New(editor As Global.DevExpress.XtraEditors.TextEdit, kind As VelratoNumberKind, snapshot As VelratoNumberFormat.Snapshot)
            _editor = editor
            _kind = kind
            _snapshot = snapshot
            AddHandler editor.CustomDisplayText, AddressOf DisplayText
            AddHandler VelratoNumberFormat.SettingsSaved, AddressOf SettingsSaved
            AddHandler editor.Disposed, AddressOf EditorDisposed
            ' Redraws at once so the value already shown passes through the new display-text
            ' handler.
            editor.Refresh()
        End Sub

        Private Sub DisplayText(sender As Object, e As CustomDisplayTextEventArgs)
            ' Masking is checked before any formatting, so a hidden balance never shows a
            ' formatted number.
            If CachedBalanceFields.Contains(_editor.Name) AndAlso
               SilaDocumentClassification.IsRestrictedSession() AndAlso
               HideCachedBalances() Then
                e.DisplayText = HiddenBalanceText : Return
            End If
            ' Without an override for this kind, the editor keeps its own display text.
            If _snapshot Is Nothing OrElse Not _snapshot.GetOverride(_kind).HasValue Then Return
            Dim value = e.Value, number As Decimal
            If value Is Nothing OrElse Convert.IsDBNull(value) Then Return
            Dim text = TryCast(value, String)
            If text IsNot Nothing Then
                If text.Trim().Length = 0 Then Return
                ' Strings are parsed in the current culture first, then in the invariant culture.
                ' If neither parse succeeds, the text stays as it is.
                If Not Decimal.TryParse(text, Globalization.NumberStyles.Number, Globalization.CultureInfo.CurrentCulture, number) AndAlso
                   Not Decimal.TryParse(text, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, number) Then Return
            Else
                Try
                    ' Non-string values such as boxed numbers are converted directly, and any
                    ' conversion failure leaves the default text.
                    number = Convert.ToDecimal(value, Globalization.CultureInfo.InvariantCulture)
                Catch
                    Return
                End Try
            End If
            Dim formatted As String = Nothing
            If _snapshot.TryFormatValue(_kind, number, formatted) Then e.DisplayText = formatted
        End Sub

        Private Sub SettingsSaved(snapshot As VelratoNumberFormat.Snapshot)
            ' Only a snapshot from the same source replaces the current one. An attachment created
            ' without a snapshot never picks one up here.
            If snapshot Is Nothing OrElse _snapshot Is Nothing OrElse Not _snapshot.SameSourceAs(snapshot) Then Return
            _snapshot = snapshot
            If _editor.IsDisposed Then Return
            ' The event can arrive off the UI thread, so Refresh is marshalled with BeginInvoke.
            ' Failures there are ignored because the editor may be going away.
            If _editor.InvokeRequired Then
                Try
                    _editor.BeginInvoke(New MethodInvoker(Sub() _editor.Refresh()))
                Catch
                End Try
            Else
                _editor.Refresh()
            End If
        End Sub

        Private Sub EditorDisposed(sender As Object, e As EventArgs)
            ' Removing all three handlers drops the shared event's reference to this attachment.
            RemoveHandler _editor.CustomDisplayText, AddressOf DisplayText
            RemoveHandler VelratoNumberFormat.SettingsSaved, AddressOf SettingsSaved
            RemoveHandler _editor.Disposed, AddressOf EditorDisposed
        End Sub
    End Class

    Private Shared Sub AttachEditor(owner As Form, editor As Global.DevExpress.XtraEditors.TextEdit, snapshot As VelratoNumberFormat.Snapshot)
        Dim kind As VelratoNumberKind
        If Not Fields.TryGetValue(editor.Name, kind) Then Return
        Dim attachment As EditorAttachment = Nothing
        ' An editor that already has an attachment keeps it, along with the snapshot it was
        ' created with.
        If Not SeenEditors.TryGetValue(editor, attachment) Then SeenEditors.Add(editor, New EditorAttachment(editor, kind, snapshot))
    End Sub

    ''' <summary>
    ''' Code before the Await runs on the UI thread, and the continuation resumes on the captured UI
    ''' context, so AttachForm runs there too. Every exception is caught inside, which matters
    ''' because an Async Sub has no caller to observe it.
    ''' </summary>
    Private Shared Async Sub ScanBranchForms(source As String)
        Dim sessionContext = VelratoSessionContext.Current
        Dim cancellation = SilaCompanyLinkState.TokenFor(OBJ.SQLconn)
        Dim forms As New List(Of Form)()
        For Each form As Form In Application.OpenForms
            Dim attached As Object = Nothing
            If Not form.IsDisposed AndAlso form.IsHandleCreated AndAlso
               ReferenceEquals(form.GetType().Assembly, GetType(SilaNumberGlobalHooks).Assembly) AndAlso
               Not Seen.TryGetValue(form, attached) Then
                forms.Add(form)
            End If
        Next
        ' When every eligible form is already marked, no capture is started.
        If forms.Count = 0 Then Return

        Dim captureOwner As Object = Nothing
        Dim snapshot As VelratoNumberFormat.Snapshot = Nothing
        Dim formatRevision As Long
        SyncLock BranchSnapshotLock
            ' A new session or connection string drops the cached snapshot and the capture owner,
            ' so an in-flight capture for the old branch fails the owner check after it finishes.
            If Not ReferenceEquals(_branchSession, sessionContext) OrElse
               Not String.Equals(_branchSource, source, StringComparison.Ordinal) Then
                _branchSession = sessionContext
                _branchSource = source
                _branchSnapshot = Nothing
                _branchCaptureOwner = Nothing
                _branchRetryUtc = DateTime.MinValue
            End If
            formatRevision = _branchFormatRevision
            ' AndAlso binds tighter than OrElse. The cached path is taken when the token is
            ' cancelable and the link is not online, or whenever the backoff has not expired.
            If cancellation.CanBeCanceled AndAlso
               SilaCompanyLinkState.Status <> SilaCompanyLinkStatus.Online OrElse
               DateTime.UtcNow < _branchRetryUtc Then
                snapshot = _branchSnapshot
                ' Without a cached snapshot, forms stay unmarked and are retried on a later idle
                ' pass.
                If snapshot Is Nothing Then Return
            Else
                ' Another capture is already in flight, so this call leaves its forms for a later
                ' pass.
                If _branchCaptureOwner IsNot Nothing Then Return
                captureOwner = New Object()
                _branchCaptureOwner = captureOwner
            End If
        End SyncLock

        Try
            If captureOwner IsNot Nothing Then
                ' Capture runs on the thread pool, after GuardOperation is called with the link's
                ' cancellation token.
                Dim captured = Await Task.Run(Function() As VelratoNumberFormat.Snapshot
                                                  SilaCompanyLinkState.GuardOperation(cancellation)
                                                  Return VelratoNumberFormat.Capture(source)
                                              End Function)
                ' The result is dropped if the session or connection string changed during the
                ' capture, because it describes a branch no longer active.
                If Not ReferenceEquals(sessionContext, VelratoSessionContext.Current) OrElse
                   Not String.Equals(CurrentSource(), source, StringComparison.Ordinal) Then Return
                SyncLock BranchSnapshotLock
                    If _branchCaptureOwner IsNot captureOwner Then Return
                    ' The capture is stored only when no settings save happened meanwhile, the
                    ' result is readable and cancellation was not requested. For example, revision
                    ' 4 at start and 5 after a mid-capture save keeps the saved snapshot.
                    If formatRevision = _branchFormatRevision AndAlso
                       captured IsNot Nothing AndAlso captured.IsReadable AndAlso
                       Not cancellation.IsCancellationRequested Then _branchSnapshot = captured
                    ' A failed branch capture retries after a short backoff.
                    snapshot = _branchSnapshot
                    ' A readable capture blocks new captures for 2 seconds, and an unreadable one
                    ' for 15. During that time scans reuse the cached snapshot.
                    _branchRetryUtc =
                        DateTime.UtcNow.AddSeconds(If(captured IsNot Nothing AndAlso captured.IsReadable, 2, 15))
                End SyncLock
            End If
            ' Nothing is attached without a readable snapshot, and the forms stay unmarked for
            ' retry.
            If snapshot Is Nothing OrElse Not snapshot.IsReadable Then Return
            For Each form In forms
                Try
                    AttachForm(form, source, snapshot)
                Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                    Trace.TraceWarning("SILA_BRANCH_NUMBER_ATTACH " & ex.GetType().Name)
                    ' Unmarking lets the next branch scan retry a form whose attachment threw.
                    Seen.Remove(form)
                End Try
            Next
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.TraceWarning("SILA_BRANCH_NUMBER_CAPTURE " & ex.GetType().Name)
        Finally
            SyncLock BranchSnapshotLock
                ' Clear only this owner's flag. A newer branch may
                ' have superseded the failed owner; clearing its
                ' flag here would permit overlapping form scans.
                If captureOwner IsNot Nothing AndAlso _branchCaptureOwner Is captureOwner Then
                    _branchCaptureOwner = Nothing
                End If
            End SyncLock
        End Try
    End Sub

End Class
