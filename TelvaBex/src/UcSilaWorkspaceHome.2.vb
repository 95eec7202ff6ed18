' Tracks which home-screen sections are collapsed, keyed by section name, in the shared
' _collapsedSections map. ApplySectionStates rebuilds that map from a saved dictionary, then
' refreshes headers and layout. GetSectionStates returns the reverse snapshot for every known
' section key. While the search box holds non-blank text, no section counts as hidden, so search
' results show whatever the collapse state.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class UcSilaWorkspaceHome
    Inherits XtraUserControl

#Region "Events"
#End Region

#Region "Section States"

    Friend Sub ApplySectionStates(states As IDictionary(Of String, Boolean))
        If states Is Nothing OrElse IsDisposed OrElse Disposing Then
            Return
        End If
        ' Clearing first means any section that is missing from the input or marked False ends up
        ' expanded. Keys the section service does not recognise are dropped.
        _collapsedSections.Clear()
        For Each kvp As KeyValuePair(Of String, Boolean) In states
            If SilaWorkspaceGroupHomeSectionService.IsKnownSection(kvp.Key) AndAlso kvp.Value Then
                _collapsedSections(kvp.Key) = True
            End If
        Next
        ' Headers and layout are refreshed only after the map is final, so both see the same
        ' state.
        UpdateSectionHeaders()
        LayoutAppsSurface()
    End Sub
    Friend Function IsSectionCollapsed(sectionKey As String) As Boolean
        Dim isCollapsed As Boolean
        ' A Nothing key is looked up as an empty string. Any key that was never stored reads as
        ' expanded.
        If _collapsedSections.TryGetValue(If(sectionKey, String.Empty), isCollapsed) Then
            Return isCollapsed
        End If
        Return False
    End Function
    Friend Function GetSectionStates() As Dictionary(Of String, Boolean)
        Dim Result As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
        For Each sectionKey As String In SilaWorkspaceGroupHomeSectionService.SectionKeys
            Result(sectionKey) = IsSectionCollapsed(sectionKey)
        Next
        Return Result
    End Function
    Private Function IsSectionHidden(sectionKey As String) As Boolean
        If searchApps IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(searchApps.Text) Then
            Return False
        End If
        Return IsSectionCollapsed(sectionKey)
    End Function
    ''' <summary>
    ''' Maps a header label to its section key. Any other object yields an empty string.
    ''' </summary>
    Private Function SectionKeyOf(header As Object) As String
        If header Is lblApplicationsSection Then
            Return "apps"
        ElseIf header Is lblGroupShortcuts Then
            Return "groupshortcuts"
        ElseIf header Is lblShortcutsSection Then
            Return "shortcuts"
        ElseIf header Is lblQuickCommands Then
            Return "quick"
        End If
        Return String.Empty
    End Function
#End Region

End Class
