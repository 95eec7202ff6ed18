Imports System.Threading.Tasks

''' <summary>
''' The home sidebar's residency pass after startup: the home's sections take the collapse states
''' stored for the signed-in user's group, so the sidebar opens the way the group left it.
''' </summary>
Public NotInheritable Class SilaWorkspaceSidebarViewmodule

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Starts the pass and returns True when it started. With waitForLoad False the stored states
    ''' are read in the background and applied on the home's thread; nothing is applied once
    ''' isCurrent says the session or the form has changed, or when applyToHome is False.
    ''' </summary>
    Public Shared Function ApplyNavigationDrivenResidency(home As UcSilaWorkspaceHome, connectionString As String, userNo As Long,
                                                          waitForLoad As Boolean, applyToHome As Boolean, isCurrent As Func(Of Boolean)) As Boolean
        If home Is Nothing OrElse home.IsDisposed OrElse String.IsNullOrWhiteSpace(connectionString) Then Return False
        Dim session = VelratoWorkspaceShortcutSessionKey.CaptureCurrent(userNo)
        If session Is Nothing OrElse Not session.IsValid Then Return False
        Dim load = SilaWorkspaceGroupHomeSectionService.LoadForSessionAsync(session)
        Dim apply As Action(Of Dictionary(Of String, Boolean)) =
            Sub(states)
                If applyToHome AndAlso states IsNot Nothing AndAlso Not home.IsDisposed AndAlso (isCurrent Is Nothing OrElse isCurrent()) Then home.ApplySectionStates(states)
            End Sub
        If waitForLoad Then
            apply(load.GetAwaiter().GetResult())
        Else
            load.ContinueWith(Sub(t) If t.Status = TaskStatus.RanToCompletion Then apply(t.Result),
                              TaskScheduler.FromCurrentSynchronizationContext())
        End If
        Return True
    End Function

End Class
