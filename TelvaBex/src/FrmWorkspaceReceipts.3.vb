' Resolves ribbon commands, captions and ribbon groups for receipt document types, loads reference
' data in the background and tears the form's state down on close. Command lookup checks
' configured commands first, then searches the module definition's groups by a fixed source item
' name or by document type. BeginReferenceLoad runs both reference loads together and commits them
' into the ribbon only while its load generation is still current. After that it marks the
' workspace ready and starts the work and dashboard loads. Closing cancels pending work before
' removing generated ribbon items, and a _closing flag makes that teardown run once.
Imports System.Globalization
Imports System.Threading
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors

Partial Public Class FrmWorkspaceReceipts
    Inherits XtraForm
    Implements ISilaWorkspaceModuleRoot,
               ISilaWorkspaceRefreshableModule,
               ISilaWorkspaceActivatableModule,
               ISilaWorkspaceModuleLifecycle,
               ISilaWorkspacePersistentViewModule

    ''' <summary>
    ''' Holds a dashboard snapshot and a dashboard context side by side as one value, with no
    ''' behaviour of its own.
    ''' </summary>
    Private NotInheritable Class AutoAnalyticsPayload
        Public Property Snapshot As VelratoWorkspaceDashboardSnapshot
        Public Property Context As SilaWorkspaceDashboardContext
    End Class

    ''' <summary>
    ''' Pairs a sheet's id and name with the document type it belongs to.
    ''' </summary>
    Private NotInheritable Class ReceiptSheetCommand
        Public Property DocumentType As Integer
        Public Property SheetID As Integer
        Public Property SheetName As String
    End Class

    ''' <summary>
    ''' A configured entry in WorkspaceRibbonCommands with the same DocumentType wins. Otherwise the
    ''' module definition's commands are searched in group order, and the first match is copied into
    ''' a new command. Returns Nothing when neither source matches or the definition has no groups.
    ''' </summary>
    Private Function GetWorkspaceCommand(ByVal documentType As Integer) As SilaWorkspaceRibbonCommand
        Dim configured = If(WorkspaceRibbonCommands Is Nothing, Nothing, WorkspaceRibbonCommands.FirstOrDefault(Function(candidate) candidate IsNot Nothing AndAlso candidate.DocumentType = documentType))
        If configured IsNot Nothing Then
            Return configured
        End If

        If ModuleDefinition Is Nothing OrElse ModuleDefinition.Groups Is Nothing Then
            Return Nothing
        End If

        Dim sourceItemName = GetSourceItemName(documentType)
        ' A command matches on its source item name (case-insensitive) or on its DocumentInfo
        ' type. An empty name from GetSourceItemName turns the name test off, so unmapped types
        ' can match only through DocumentInfo. For example, type 25 matches a command whose
        ' SourceItem is named "barfinancialtxn".
        Dim definition = ModuleDefinition.Groups.
            Where(Function(group) group IsNot Nothing AndAlso group.Commands IsNot Nothing).
            SelectMany(Function(group) group.Commands).
            FirstOrDefault(Function(command) (Not String.IsNullOrEmpty(sourceItemName) AndAlso String.Equals(If(command.SourceItem Is Nothing, String.Empty, command.SourceItem.Name), sourceItemName, StringComparison.OrdinalIgnoreCase)) OrElse
                          (command.DocumentInfo IsNot Nothing AndAlso command.DocumentInfo.DocumentType = documentType))
        If definition Is Nothing Then
            Return Nothing
        End If

        ' Visible comes from the definition's Allowed flag, and AllowMultiple is False whenever
        ' DocumentInfo is missing.
        Return New SilaWorkspaceRibbonCommand With {
            .SourceBarItemName = If(definition.SourceItem Is Nothing, String.Empty, definition.SourceItem.Name),
            .DocumentType = documentType,
            .Caption = definition.Caption,
            .SvgImage = definition.SvgImage,
            .RasterImage = definition.RasterImage,
            .Enabled = definition.Enabled,
            .Visible = definition.Allowed,
            .AllowMultiple = definition.DocumentInfo IsNot Nothing AndAlso definition.DocumentInfo.AllowMultiple
        }
    End Function

    ''' <summary>
    ''' Any document type not listed returns an empty string, which GetWorkspaceCommand treats as no
    ''' name to match.
    ''' </summary>
    Private Shared Function GetSourceItemName(ByVal documentType As Integer) As String
        Select Case documentType
            Case 8 : Return "BarEsalQabd"
            Case 9 : Return "BarEsalSarf"
            Case 12 : Return "BarEsalTahweel"
            Case 25 : Return "BarFinancialTxn"
            Case 19 : Return "BarCurrencyEsalShra"
            Case 20 : Return "BarCurrencyEsalPay"
            Case 11 : Return "BarQaidTaswya"
            Case 1011 : Return "BarQaidTaswyaCard"
            Case Else : Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Falls through three sources in order: the cached _documentCaptions entry, then the receipt
    ''' profile's fallback name, then a fixed caption per type. A blank or whitespace caption from
    ''' either earlier source is skipped rather than returned. Type 25 has no fixed entry here, so
    ''' it gets the generic Else caption.
    ''' </summary>
    Private Function GetDocumentCaption(ByVal documentType As Integer) As String
        Dim caption As String = Nothing
        If _documentCaptions.TryGetValue(documentType, caption) AndAlso Not String.IsNullOrWhiteSpace(caption) Then
            Return caption
        End If

        If ReceiptProfile IsNot Nothing Then
            caption = ReceiptProfile.GetFallbackDocumentName(documentType)
            If Not String.IsNullOrWhiteSpace(caption) Then
                Return caption
            End If
        End If

        Select Case documentType
            Case 8 : Return "إيصالات القبض"
            Case 9 : Return "إيصالات الصرف"
            Case 12 : Return "إيصالات التسوية"
            Case 19 : Return "إذن شراء عملة"
            Case 20 : Return "إذن بيع عملة"
            Case 11 : Return "تسوية خزينة"
            Case 1011 : Return "تسوية بطاقة"
            Case Else : Return "المقبوضات والمدفوعات"
        End Select
    End Function

    ''' <summary>
    ''' Returns the first group mapped to the type, or Nothing when none is, because the default
    ''' pair's Key is Nothing.
    ''' </summary>
    Private Function GetDocumentGroup(ByVal documentType As Integer) As RibbonPageGroup
        Return _groupDocumentTypes.FirstOrDefault(Function(item) item.Value = documentType).Key
    End Function

    ''' <summary>
    ''' The three designer groups always come first, followed by generated groups in creation order.
    ''' </summary>
    Private Function GetDocumentGroups() As RibbonPageGroup()
        Return {groupReceipts, groupPayments, groupTransfers}.Concat(_generatedDocumentGroups).ToArray()
    End Function

    ''' <summary>
    ''' Only grows: a requiredCount at or below the current total adds nothing. Each new group gets
    ''' a 1-based index in its name and is inserted at position index - 1, clamped to the page's
    ''' group count. Example: with no generated groups, requiredCount 5 creates groups 4 and 5 at
    ''' positions 3 and 4, or at the end if the page holds fewer groups.
    ''' </summary>
    Private Sub EnsureDocumentGroupSlots(ByVal requiredCount As Integer)
        Dim staticCount = 3
        Do While staticCount + _generatedDocumentGroups.Count < requiredCount
            Dim index = staticCount + _generatedDocumentGroups.Count + 1
            Dim group As New RibbonPageGroup() With {
                .Name = "groupWorkspaceReceiptDynamic" & index.ToString(CultureInfo.InvariantCulture),
                .Text = "دفاتر النوع"
            }

            pageReceipts.Groups.Insert(Math.Min(index - 1, pageReceipts.Groups.Count), group)
            _generatedDocumentGroups.Add(group)
        Loop
    End Sub

    ''' <summary>
    ''' The reduce policy is cleared first, then each generated group is removed and disposed from
    ''' last to first. Emptying the list lets EnsureDocumentGroupSlots count again from the three
    ''' static groups.
    ''' </summary>
    Private Sub ClearGeneratedDocumentGroups()
        VelratoWorkspaceRibbonReducePolicy.Clear(ribbonReceiptCommands)
        For index = _generatedDocumentGroups.Count - 1 To 0 Step -1
            Dim group = _generatedDocumentGroups(index)
            pageReceipts.Groups.Remove(group)
            group.Dispose()
        Next
        _generatedDocumentGroups.Clear()
    End Sub

    ''' <summary>
    ''' Visibility is reconciled before the reduce policy is applied to the ribbon.
    ''' </summary>
    Private Sub UpdateSingleSurfaceVisibility()
        SilaWorkspaceRibbonVisibilityPolicy.ReconcileRibbon(ribbonReceiptCommands, True)
        VelratoWorkspaceRibbonReducePolicy.Apply(ribbonReceiptCommands)
    End Sub

    ''' <summary>
    ''' A null row, a missing column and DBNull all return 0, the same as a stored zero. Other
    ''' values go through Convert.ToInt32, which throws for non-numeric or out-of-range content.
    ''' </summary>
    Private Shared Function ToInteger(ByVal row As DataRow, ByVal columnName As String) As Integer
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then
            Return 0
        End If

        Return Convert.ToInt32(row(columnName), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Same rules as ToInteger, widened to Int64.
    ''' </summary>
    Private Shared Function ToLong(ByVal row As DataRow, ByVal columnName As String) As Long
        If row Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse IsDBNull(row(columnName)) Then
            Return 0
        End If

        Return Convert.ToInt64(row(columnName), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The caller's field is cleared before cancelling, so a repeated or re-entrant call sees
    ''' Nothing and returns. Exceptions from an already disposed source, and aggregated callback
    ''' exceptions from Cancel, are swallowed so teardown keeps going.
    ''' </summary>
    Private Shared Sub CancelAndDispose(ByRef source As CancellationTokenSource)
        Dim current = source
        source = Nothing
        If current Is Nothing Then
            Return
        End If
        Try
            current.Cancel()
        Catch ex As ObjectDisposedException
        Catch ex As AggregateException
        End Try
        Try
            current.Dispose()
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    ''' <summary>
    ''' Teardown order: stop idle auto-load and reveal, and reset readiness and deferred loads.
    ''' Next, dispose the ribbon manager and cancel the analytics, movement, my-work and lifetime
    ''' tokens. Generated sheet buttons, module buttons and document groups are removed last.
    ''' </summary>
    Private Sub FrmWorkspaceReceipts_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If _closing Then
            Return
        End If
        _closing = True
        CancelIdleAutoLoad()
        _autoReveal.Abandon()
        _workspaceReady = False
        _autoLoadEligibility.Reset()
        _deferredLoadCoordinator.Reset()
        _dynamicRibbonManager.Dispose()
        CancelAndDispose(_analyticsCancellation)
        CancelAndDispose(_movementCancellation)
        CancelMyWorkLoad()
        CancelAndDispose(_lifetimeCancellation)
        ClearGeneratedSheetButtons()
        ClearGeneratedModuleButtons()
        ClearGeneratedDocumentGroups()
    End Sub

    Private Sub FrmWorkspaceReceipts_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Close()
        End If
    End Sub

    ''' <summary>
    ''' Async Sub, so callers cannot await it. It does nothing while closing, disposed or when the
    ''' gate refuses to start. The generation returned by BeginLoad is checked before committing: if
    ''' the form is closing, the lifetime token is cancelled or the generation is no longer current,
    ''' the results are dropped and RetryStaleReferenceLoad runs instead.
    ''' </summary>
    Private Async Sub BeginReferenceLoad()
        If _closing OrElse IsDisposed OrElse Disposing OrElse Not _referenceLoadGate.TryBegin() Then
            Return
        End If
        Dim generation As Integer = _dynamicRibbonManager.BeginLoad(Nothing)

        Try
            ' Both loads share the lifetime token, so closing cancels them together.
            Dim sheetsTask = VelratoWorkspaceReferenceCache.LoadAllowedSheetsAsync(_documentTypes, _lifetimeCancellation.Token)
            Dim typesTask = VelratoWorkspaceReferenceCache.LoadDocumentTypeNamesAsync(_documentTypes, _lifetimeCancellation.Token)

            ' Wait for both at once
            Await Task.WhenAll(sheetsTask, typesTask)

            If _closing OrElse IsDisposed OrElse Disposing OrElse _lifetimeCancellation.IsCancellationRequested OrElse Not _dynamicRibbonManager.IsCurrent(generation) Then
                RetryStaleReferenceLoad()
                Return
            End If

            Dim ownerForm As FrmMain = TryCast(Owner, FrmMain)
            ' A refused commit is treated the same as a stale generation.
            If Not _dynamicRibbonManager.CommitUpdate(generation, ribbonReceiptCommands, Sub()
                                                                                             Me.ConfigureLoadedSheets(ownerForm, sheetsTask.Result)
                                                                                             Me.ConfigureLoadedTypes(typesTask.Result)
                                                                                         End Sub) Then
                RetryStaleReferenceLoad()
                Return
            End If
            _dynamicRibbonManager.CompleteLoad(generation)
            ' A hidden pageReceipts after configuring means the user has nothing to open. The gate
            ' is marked completed so no retry happens, and _workspaceReady stays False.
            If Not pageReceipts.Visible Then
                dashboard?.ShowError("لا توجد دفاتر أو عمليات " & GetModuleCaption() & " مسموحة لهذا المستخدم.")
                Me.ShowMyWorkWithoutBooks()
                _referenceLoadGate.MarkCompleted()
                Return
            End If
            ' The page and primary type are chosen before _workspaceReady is set. Idle auto-load
            ' is scheduled only when the indicators view is showing.
            VelratoWorkspaceRibbonPageSelectionPolicy.SelectInitialPage(ribbonReceiptCommands, pageReceipts)
            ActivatePrimaryDocumentType()
            _workspaceReady = True
            _referenceLoadGate.MarkCompleted()
            RefreshMyWorkQuickNew()
            BeginMyWorkLoad()

            If _shell.IsIndicatorsVisibleView Then
                ScheduleIdleAutoLoad()
            End If

            Dim sharedContext As VelratoWorkspaceDateRangeSelection = Nothing
            Dim resetSession As Boolean = False
            ' Picks up any load requested before the workspace was ready. A stored date range and
            ' a page reset are applied before the refresh. Refresh errors other than cancellation
            ' are shown on the dashboard instead of reaching the outer handler.
            Dim consumed As Boolean = _deferredLoadCoordinator.MarkReadyAndConsume(sharedContext, resetSession)
            If dashboard IsNot Nothing Then
                If sharedContext IsNot Nothing Then
                    dashboard.ApplyCommittedDateRangeSelection(sharedContext)
                End If
                If resetSession Then
                    dashboard.ResetPage()
                End If
            End If
            If consumed AndAlso _canViewDashboard Then
                Try
                    Await RefreshDashboardAsync()
                Catch refreshEx As Exception When Not TypeOf refreshEx Is OperationCanceledException
                    dashboard?.ShowError(refreshEx.Message)
                End Try
            End If
        Catch ex As OperationCanceledException
            ' Cancellation counts as staleness, not failure.
            RetryStaleReferenceLoad()
        Catch ex As Exception
            ' A failure from a superseded generation is retried, not reported. A current one is
            ' marked failed on both the manager and the gate, and is shown only while the form is
            ' alive and its lifetime token is not cancelled.
            If Not _dynamicRibbonManager.IsCurrent(generation) Then
                RetryStaleReferenceLoad()
                Return
            End If
            _dynamicRibbonManager.FailLoad(generation, ex.Message)
            _referenceLoadGate.MarkFailed()

            If _lifetimeCancellation IsNot Nothing AndAlso
               Not _lifetimeCancellation.IsCancellationRequested AndAlso
               Not IsDisposed AndAlso Not Disposing Then
                ShowLoadError(ex)
                ShowMyWorkReferenceError(ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' My-work always reloads. The dashboard reloads only when the indicators view is showing and
    ''' ready. As an Async Sub, errors from RefreshDashboardAsync are not caught here.
    ''' </summary>
    Public Async Sub RefreshWorkspaceData() Implements ISilaWorkspaceRefreshableModule.RefreshWorkspaceData
        BeginMyWorkLoad()
        If _shell.IsIndicatorsVisibleView AndAlso IndicatorsViewReady() Then
            BeginExplicitLoad()
            Await RefreshDashboardAsync()
        End If
    End Sub

    ''' <summary>
    ''' Throws if the token is already cancelled, and returns Suppressed when idle auto-load may no
    ''' longer continue. Otherwise the stage is delegated to _autoReveal.
    ''' </summary>
    Private Async Function RunAutoAnalyticsStageAsync(ByVal token As CancellationToken) As Task(Of SilaWorkspaceIdleAutoLoadStageResult)
        token.ThrowIfCancellationRequested()
        If Not CanContinueIdleAutoLoad() Then
            Return SilaWorkspaceIdleAutoLoadStageResult.Suppressed
        End If
        Return Await _autoReveal.PrepareStageAsync(token)
    End Function

    ''' <summary>
    ''' Unhooks the handler from the static StyleChanged event so the global look-and-feel keeps no
    ''' reference to the disposed form.
    ''' </summary>
    Private Sub FrmWorkspaceReceipts_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        RemoveHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
    End Sub

End Class
