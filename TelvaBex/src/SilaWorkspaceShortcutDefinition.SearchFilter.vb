Partial Public NotInheritable Class SilaWorkspaceShortcutDefinition
    ''' <summary>True when the search text appears in the shortcut's caption or description, ignoring case.</summary>
    Public Function Matches(filterText As String) As Boolean
        Return VelratoWorkspaceCommandDefinition.ContainsText(filterText, Caption, Description)
    End Function
End Class
