Partial Public Class UcSilaWorkspaceHome

    ''' <summary>Shows the modules whose caption, category or description holds the search text; all of them when the box is empty.</summary>
    Private Sub ApplySearchFilter()
        Dim filterText = If(searchApps Is Nothing, "", If(searchApps.Text, "").Trim())
        gridApps.DataSource = _modules.Where(Function(moduleDefinition) moduleDefinition IsNot Nothing AndAlso moduleDefinition.MatchesFilter(filterText)).ToList()
    End Sub
End Class
