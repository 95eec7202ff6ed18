Imports System.Threading

Partial Public Class UcSilaWorkspaceHome

    ''' <summary>Shows the modules whose caption, category or description holds the search text; all of them when the box is empty.</summary>
    Private Sub ApplySearchFilter()
        Dim filterText = If(searchApps Is Nothing, "", If(searchApps.Text, "").Trim())
        gridApps.DataSource = _modules.Where(Function(moduleDefinition) moduleDefinition IsNot Nothing AndAlso moduleDefinition.MatchesFilter(filterText)).ToList()
    End Sub

    ''' <summary>Lets the queued layout passes run, then lays the apps surface out once more so the first paint shows the settled home.</summary>
    Friend Async Function SettlePresentationAsync(cancellation As CancellationToken) As Task
        If IsDisposed OrElse Not IsHandleCreated Then Return
        Await Task.Yield()
        cancellation.ThrowIfCancellationRequested()
        If IsDisposed OrElse Disposing Then Return
        pnlAppsAndFooter.PerformLayout()
        LayoutAppsSurface()
        Update()
    End Function

    ''' <summary>
    ''' Reads the My Day summary of the allowed modules in the background and shows it, unless a
    ''' newer load was queued, the session changed or the control went away meanwhile. A cancelled or
    ''' failed read keeps the card as it was and marks it for the next load.
    ''' </summary>
    Private Async Sub LoadMyDayAsync(loadVersion As Integer, sessionKey As String, cancellation As CancellationToken)
        Dim allowedKeys As New List(Of String)(_myDayAllowedKeys)
        Dim table As DataTable
        Try
            table = Await SilaWorkspaceHomeSummaryDataService.LoadAsync(allowedKeys, cancellation)
        Catch ex As Exception
            If Not TypeOf ex Is OperationCanceledException Then
                _myDayDirty = True
                Trace.WriteLine("My Day load failed: " & ex.GetType().Name)
            End If
            Return
        End Try
        If cancellation.IsCancellationRequested OrElse IsDisposed OrElse Disposing OrElse loadVersion <> _myDayLoadVersion OrElse
           Not String.Equals(sessionKey, VelratoSessionContext.Current.CacheKey, StringComparison.Ordinal) Then Return
        _myDayDocumentRows = ParseMyDayRows(table)
        _myDayLoadedUtc = Date.UtcNow
        RebindMyDay()
    End Sub
End Class
