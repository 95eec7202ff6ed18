Imports System.Text.RegularExpressions

''' <summary>
''' Identifies obsolete permission identifiers in a structural tour file
''' without resolving or displaying any live workspace content.
''' </summary>
Friend NotInheritable Class VelratoGuideTourPermissionNames

    Private Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The name must look like an identifier. It is known if the catalog lists it as a legacy
    ''' field, a derived column, or the case-insensitive alias of any legacy field. A catalog
    ''' exception counts as not known.
    ''' </summary>
    Friend Shared Function IsKnownLegacyField(ByVal name As String) As Boolean
        If String.IsNullOrWhiteSpace(name) OrElse
           Not Regex.IsMatch(name, "^[A-Za-z][A-Za-z0-9_]*$") Then Return False
        Try
            If SilaPermissionCatalog.FindByLegacyField(name).Count > 0 OrElse
               SilaPermissionCatalog.IsDerivedLegacyColumn(name) OrElse
               SilaPermissionCatalog.All.Any(
                   Function(definition) definition.LegacyFields.Any(
                       Function([field]) String.Equals(
                           SilaPermissionCatalog.LegacyColumnAlias([field]),
                           name,
                           StringComparison.OrdinalIgnoreCase))) Then Return True
        Catch
            Return False
        End Try
        Return False
    End Function

    Friend Shared Function IsKnownSystemEntry(ByVal name As String) As Boolean
        If String.IsNullOrWhiteSpace(name) Then Return False
        Try
            Dim tableName As String = Nothing
            ' True only when the exclusion maps to a table name starting with "SystemItem:",
            ' compared case-sensitively.
            Return SilaPermissionCatalog.Exclusions.TryGetValue(name, tableName) AndAlso
                   tableName IsNot Nothing AndAlso
                   tableName.StartsWith("SystemItem:", StringComparison.Ordinal)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the union of raw fields, derived columns and aliases, with blanks dropped,
    ''' duplicates removed ignoring case, and sorted. Catalog exceptions are not caught here.
    ''' </summary>
    Friend Shared Function AllKnownLegacyFields() As String()
        Dim catalogFields = SilaPermissionCatalog.All.SelectMany(
            Function(definition) definition.LegacyFields).ToList()

        ' Some structural controls are not declared as explicit legacy
        ' columns, yet their historical identifier may survive inside an old
        ' saved guide file. The parser sanitizer must remove those fragments
        ' without resolving the live control.
        Return catalogFields.Concat(SilaPermissionCatalog.DerivedLegacyColumns).
            Concat(catalogFields.Select(Function([field]) SilaPermissionCatalog.LegacyColumnAlias([field]))).
            Where(Function([field]) Not String.IsNullOrWhiteSpace([field])).
            Distinct(StringComparer.OrdinalIgnoreCase).
            OrderBy(Function([field]) [field], StringComparer.OrdinalIgnoreCase).
            ToArray()
    End Function

End Class
