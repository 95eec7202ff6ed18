' Chooses the selected ribbon page once per ribbon at start, and afterwards only when the current
' page has become hidden. A ConditionalWeakTable keeps a per-ribbon flag recording that the
' initial choice was made. SelectInitialPage reads and sets that flag, EnsureValidSelection
' repairs the selection, and Reset clears the flag so the next SelectInitialPage chooses afresh.
Imports DevExpress.XtraBars.Ribbon
Imports System.Runtime.CompilerServices

''' <summary>
''' Provides one shared initial-page and visibility policy for the single
''' workspace ribbon and ribbon-hosted module pages.
''' </summary>
Public NotInheritable Class VelratoWorkspaceRibbonPageSelectionPolicy
    Private Shared ReadOnly SelectionStates As New ConditionalWeakTable(Of RibbonControl, RibbonSelectionState)()

    Private Sub New()
    End Sub

    Public Shared Function SelectInitialPage(ribbon As RibbonControl, _
                                             Optional preferredPage As RibbonPage = Nothing) As RibbonPage
        If Not CanUseRibbon(ribbon) Then
            Return Nothing
        End If

        Dim selectionState = SelectionStates.GetOrCreateValue(ribbon)
        ' After the first successful choice, the preferred page is ignored and only an invisible
        ' selection gets replaced.
        If selectionState.InitialSelectionApplied Then
            Return EnsureValidSelection(ribbon)
        End If

        Dim selectedPage As RibbonPage = If(IsAvailable(preferredPage), _
                                            preferredPage, _
                                            GetFirstAvailablePage(ribbon))
        ' The flag is set only when some page was selected, so a ribbon with no visible pages gets
        ' a fresh initial choice on the next call.
        If selectedPage IsNot Nothing Then
            ribbon.SelectedPage = selectedPage
            selectionState.InitialSelectionApplied = True
        End If

        Return selectedPage
    End Function

    Public Shared Function EnsureValidSelection(ribbon As RibbonControl) As RibbonPage
        If Not CanUseRibbon(ribbon) Then
            Return Nothing
        End If

        If IsAvailable(ribbon.SelectedPage) Then
            Return ribbon.SelectedPage
        End If

        ' When no page is visible, this returns Nothing and leaves SelectedPage untouched.
        Dim fallbackPage = GetFirstAvailablePage(ribbon)
        If fallbackPage IsNot Nothing Then
            ribbon.SelectedPage = fallbackPage
        End If

        Return fallbackPage
    End Function

    Public Shared Sub Reset(ribbon As RibbonControl)
        If ribbon IsNot Nothing Then
            SelectionStates.Remove(ribbon)
        End If
    End Sub

    Private Shared Function CanUseRibbon(ribbon As RibbonControl) As Boolean
        Return ribbon IsNot Nothing AndAlso
               Not ribbon.IsDisposed AndAlso
               Not ribbon.Disposing
    End Function

    Private Shared Function IsAvailable(page As RibbonPage) As Boolean
        ' Visibility is the only availability test.
        Return page IsNot Nothing AndAlso page.Visible
    End Function

    Private Shared Function GetFirstAvailablePage(ribbon As RibbonControl) As RibbonPage
        ' Pages are scanned in collection order, so the first visible page by position wins.
        For Each page As RibbonPage In ribbon.Pages
            If IsAvailable(page) Then Return page
        Next
        Return Nothing
    End Function

    Private NotInheritable Class RibbonSelectionState
        Public Property InitialSelectionApplied As Boolean
    End Class
End Class
