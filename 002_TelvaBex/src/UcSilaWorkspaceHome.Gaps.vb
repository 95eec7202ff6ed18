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
End Class
