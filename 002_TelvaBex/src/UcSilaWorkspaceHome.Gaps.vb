Imports System.Threading

Partial Public Class UcSilaWorkspaceHome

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
