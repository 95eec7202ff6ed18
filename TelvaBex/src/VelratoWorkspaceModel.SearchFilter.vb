Partial Public NotInheritable Class VelratoWorkspaceModuleDefinition
    ''' <summary>True when the search text appears in the module's caption, category or description, ignoring case.</summary>
    Public Function MatchesFilter(filterText As String) As Boolean
        Return VelratoWorkspaceCommandDefinition.ContainsText(filterText, Caption, Category, Description)
    End Function
End Class

Partial Public NotInheritable Class VelratoWorkspaceCommandDefinition
    ''' <summary>The invoice type the command belongs to; 0 shows it for every type.</summary>
    Public Property InvoiceTypeValue As Integer

    ''' <summary>True when the search text appears in the command's caption, shown caption or description, ignoring case.</summary>
    Public Function MatchesFilter(filterText As String) As Boolean
        Return ContainsText(filterText, Caption, DisplayCaption, Description)
    End Function

    Friend Shared Function ContainsText(filterText As String, ParamArray fields As String()) As Boolean
        Dim wanted = If(filterText, "").Trim()
        If wanted.Length = 0 Then Return True
        Return fields.Any(Function(field) field IsNot Nothing AndAlso
                              Globalization.CultureInfo.CurrentCulture.CompareInfo.IndexOf(field, wanted, Globalization.CompareOptions.IgnoreCase) >= 0)
    End Function
End Class
