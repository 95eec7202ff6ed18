''' <summary>
''' Shows the 100 most recent non-deleted patients from TblSick in a grid and raises
''' PatientRequested with the row's SickNo when a row is double-clicked. Each load runs
''' asynchronously, cancels the previous load's token source and takes a new version number, so only
''' the newest result ever reaches the grid, label or refresh button. Theme colours are applied at
''' construction and again on every look-and-feel style change until the control is disposed.
''' </summary>
Public Class UcWorkspaceRecentPatients

    Private _loadCancellation As Threading.CancellationTokenSource
    ''' <summary>
    ''' Bumped per load; a load whose captured copy no longer matches is stale. E.g. load 1 captures
    ''' 1, a refresh raises it to 2, and load 1 then exits without touching the UI.
    ''' </summary>
    Private _loadVersion As Integer

    Public Event PatientRequested(sickNo As Long)

    Public Sub New()
        InitializeComponent()
        AddHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
        ApplyWorkspaceTheme()
    End Sub

    Private Sub WorkspaceThemeChanged(sender As Object, e As EventArgs)
        ApplyWorkspaceTheme()
    End Sub

    Private Sub ApplyWorkspaceTheme()
        ' Guards against a style change arriving while the child controls are being torn down.
        If IsDisposed OrElse Disposing Then Exit Sub

        Appearance.BackColor = VelratoWorkspaceThemeHelper.ControlColor
        Appearance.Options.UseBackColor = True
        VelratoWorkspaceThemeHelper.ApplyPanel(pnlRecentPatients, True, True)
        VelratoWorkspaceThemeHelper.ApplyPanel(pnlRecentHeader, True, False)
        lblTitle.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetTextColor(VelratoWorkspaceThemeHelper.WindowColor)
        lblLoadState.Appearance.ForeColor = VelratoWorkspaceThemeHelper.GetMutedTextColor(VelratoWorkspaceThemeHelper.WindowColor)
        VelratoWorkspaceThemeHelper.ApplyGrid(gvRecentPatients)
    End Sub

    Public Sub RefreshPatients()
        LoadPatientsAsync()
    End Sub

    Friend Sub CancelPendingLoad()
        ' The field is cleared before cancelling, so the next load always gets a fresh source and
        ' a second call does nothing.
        Dim cancellation As Threading.CancellationTokenSource = _loadCancellation
        _loadCancellation = Nothing

        If cancellation IsNot Nothing Then
            Try
                cancellation.Cancel()
            Catch ex As ObjectDisposedException
            Catch ex As AggregateException
            End Try

            Try
                cancellation.Dispose()
            Catch ex As ObjectDisposedException
            End Try
        End If
    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        RefreshPatients()
    End Sub

    Private Sub gvRecentPatients_DoubleClick(sender As Object, e As EventArgs) Handles gvRecentPatients.DoubleClick
        ' A negative handle means no data row is focused.
        If gvRecentPatients.FocusedRowHandle < 0 Then Exit Sub
        Dim cellValue = gvRecentPatients.GetFocusedRowCellValue(colSickNo)
        Dim sickNo As Long
        ' A null, DBNull, non-numeric or non-positive value such as "0" raises nothing.
        If cellValue IsNot Nothing AndAlso Not IsDBNull(cellValue) AndAlso Long.TryParse(cellValue.ToString(), sickNo) AndAlso sickNo > 0 Then
            RaiseEvent PatientRequested(sickNo)
        End If
    End Sub

    Private Sub UcWorkspaceRecentPatients_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        CancelPendingLoad()
        RemoveHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf WorkspaceThemeChanged
    End Sub

    Private Async Sub LoadPatientsAsync()
        ' Cancels the previous load first, so its token reports cancellation.
        CancelPendingLoad()
        _loadCancellation = New Threading.CancellationTokenSource()
        Dim cancellationToken = _loadCancellation.Token
        _loadVersion += 1
        Dim loadVersion = _loadVersion
        lblLoadState.Text = "جاري تحميل أحدث الحالات..."
        btnRefresh.Enabled = False
        Try
            Dim query = "SELECT TOP (100) a.SickNo,ISNULL(a.SickName,N'') AS SickName,ISNULL(a.Mobile,N'') AS Mobile,ISNULL(a.SickBarcode,N'') AS SickBarcode,a.BirthDate FROM TblSick a WHERE ISNULL(a.Del,0)<>1 ORDER BY a.SickNo DESC"
            Dim patients = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync(query, 30, cancellationToken)
            If cancellationToken.IsCancellationRequested OrElse IsDisposed OrElse loadVersion <> _loadVersion Then Exit Sub
            gcRecentPatients.DataSource = patients
            lblLoadState.Text = If(patients.Rows.Count = 0, "لا توجد حالات مسجلة", patients.Rows.Count & " حالة حديثة")
        Catch ex As OperationCanceledException
        Catch ex As Exception
            ' Canceled loads exit silently in the empty catch above; other errors clear the grid
            ' only for the current load.
            If cancellationToken.IsCancellationRequested OrElse IsDisposed OrElse loadVersion <> _loadVersion Then Exit Sub
            gcRecentPatients.DataSource = New DataTable()
            lblLoadState.Text = "تعذر تحميل أحدث الحالات. اضغط تحديث للمحاولة مجددًا."
        Finally
            ' Only the newest load re-enables the button; a stale one would re-enable it while a
            ' newer load still runs.
            If Not IsDisposed AndAlso loadVersion = _loadVersion Then btnRefresh.Enabled = True
        End Try
    End Sub

End Class
