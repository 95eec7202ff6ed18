' Supports a category picker by filtering a flat list of category rows down to those worth
' showing, matching and ranking them against search text, and blocking a move of a category under
' itself or its descendants. A shared, lock-guarded dictionary keeps picker state per scope
' (search text, focus, scroll position, expanded nodes), keyed by server, database, context and
' the inactive flag. Load and Save both hand out and store copies, so no caller holds the
' registry's own instance.
Imports System.Data.SqlClient

Public NotInheritable Class SilaItemCategorySelectionResult
    Public Property WasSelected As Boolean
    Public Property CategoryID As Long
    Public Property CategoryCode As String
    Public Property CategoryName As String
    Public Property InternalPath As String
    Public Property DisplayPath As String
    Public Property IsActive As Boolean
    Public Property WasCreated As Boolean
End Class

Public NotInheritable Class SilaItemCategorySelectorState
    Public Property SearchText As String = ""
    Public Property FocusedCategoryID As Long?
    Public Property TopVisibleCategoryID As Long?
    Public Property ExpandedCategoryIDs As New List(Of Long)

    ''' <summary>
    ''' Builds a new expanded-ID list and turns null text or a null list into empty ones, so the
    ''' copy can be edited without touching the original.
    ''' </summary>
    Public Function Copy() As SilaItemCategorySelectorState
        Return New SilaItemCategorySelectorState() With {
            .SearchText = If(SearchText, ""),
            .FocusedCategoryID = FocusedCategoryID,
            .TopVisibleCategoryID = TopVisibleCategoryID,
            .ExpandedCategoryIDs = New List(Of Long)(If(ExpandedCategoryIDs, New List(Of Long)()))
        }
    End Function
End Class

Public NotInheritable Class SilaItemCategorySelectorStateRegistry
    Private Shared ReadOnly SyncRoot As New Object()
    ''' <summary>
    ''' Keys compare ignoring case, so server or database names that differ only in case share one
    ''' state.
    ''' </summary>
    Private Shared ReadOnly States As New Dictionary(Of String, SilaItemCategorySelectorState)(StringComparer.OrdinalIgnoreCase)

    Private Sub New()
    End Sub

    Public Shared Function BuildScopeKey(connectionString As String, contextKey As String, includeInactive As Boolean) As String
        Dim builder As New SqlConnectionStringBuilder(If(connectionString, ""))
        Dim dataSource = If(builder.DataSource, "").Trim()
        Dim catalog = If(builder.InitialCatalog, "").Trim()
        Dim context = If(contextKey, "").Trim()
        If context = "" Then context = "Default"

        ' Part prefixes each value with its length, so a separator inside a value can't make two
        ' scopes collide; e.g. server "a", database "b" and a blank context give
        ' "db|1:a|1:b|context|7:Default|inactive|0".
        Return "db|" & Part(dataSource) & "|" & Part(catalog) & "|context|" & Part(context) & "|inactive|" & If(includeInactive, "1", "0")
    End Function

    Public Shared Function Load(connectionString As String, contextKey As String, includeInactive As Boolean) As SilaItemCategorySelectorState
        Dim key = BuildScopeKey(connectionString, contextKey, includeInactive)

        SyncLock SyncRoot
            Dim state As SilaItemCategorySelectorState = Nothing
            If States.TryGetValue(key, state) Then
                ' A copy is returned, so the caller's edits don't reach the stored state until
                ' Save.
                Return state.Copy()
            End If
        End SyncLock

        ' An unknown scope gets a fresh default state.
        Return New SilaItemCategorySelectorState()
    End Function

    Public Shared Sub Save(connectionString As String, contextKey As String, includeInactive As Boolean, state As SilaItemCategorySelectorState)
        Dim key = BuildScopeKey(connectionString, contextKey, includeInactive)

        SyncLock SyncRoot
            ' A null state stores defaults, and storing a copy keeps the caller's later edits out
            ' of the registry.
            States(key) = If(state, New SilaItemCategorySelectorState()).Copy()
        End SyncLock
    End Sub

    Private Shared Function Part(value As String) As String
        Dim safe = If(value, "")
        Return safe.Length.ToString(System.Globalization.CultureInfo.InvariantCulture) & ":" & safe
    End Function
End Class

Public NotInheritable Class SilaItemCategorySelectorLogic
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Only " / " with a space on each side becomes " \ "; a bare slash is kept.
    ''' </summary>
    Public Shared Function ToDisplayPath(internalPath As String) As String
        Return (If(internalPath, "")).Trim().Replace(" / ", " \ ")
    End Function

    Public Shared Function BuildSelectableCategories(
        values As IEnumerable(Of VelratoItemCategoryLookup),
        includeInactive As Boolean,
        currentCategoryID As Long?) As List(Of VelratoItemCategoryLookup)

        Dim result As New List(Of VelratoItemCategoryLookup)()
        If values Is Nothing Then Return result

        Dim allRows As New List(Of VelratoItemCategoryLookup)()
        Dim byID As New Dictionary(Of Long, VelratoItemCategoryLookup)()
        For Each item In values
            If item Is Nothing Then Continue For
            allRows.Add(item)
            ' A later row with the same ID replaces the earlier one for parent lookups, but both
            ' stay in allRows.
            byID(item.CategoryID) = item
        Next

        Dim requiredNodeIDs As New HashSet(Of Long)()
        For Each item In allRows
            ' Rows that are active, or inactive but allowed (includeInactive, or the current
            ' category), pull in themselves and every ancestor found, so inactive parents of shown
            ' rows stay visible.
            If Not includeInactive AndAlso Not item.IsActive AndAlso
               (Not currentCategoryID.HasValue OrElse item.CategoryID <> currentCategoryID.Value) Then
                Continue For
            End If

            Dim walkID = item.CategoryID
            Dim walkSeen As New HashSet(Of Long)()
            ' The walk stops at IDs of zero or less, at a parent missing from the list, or on a
            ' repeated node, so a parent cycle can't loop forever.
            While walkID > 0 AndAlso byID.ContainsKey(walkID) AndAlso walkSeen.Add(walkID)
                requiredNodeIDs.Add(walkID)
                Dim node = byID(walkID)
                If Not node.ParentCategoryID.HasValue Then Exit While
                walkID = node.ParentCategoryID.Value
            End While
        Next

        For Each item In allRows
            If requiredNodeIDs.Contains(item.CategoryID) Then
                result.Add(item)
            End If
        Next

        Return result
    End Function

    Public Shared Function MatchesSearch(value As VelratoItemCategoryLookup, searchText As String) As Boolean
        If value Is Nothing Then Return False

        Dim search = (If(searchText, "")).Trim()
        If search = "" Then Return True

        ' Null fields count as empty; matching ignores case under the current culture.
        Return Contains(value.CategoryCode, search) OrElse
               Contains(value.DisplayHierarchyCode, search) OrElse
               Contains(value.CategoryName, search) OrElse
               Contains(value.FullPath, search) OrElse
               Contains(value.DisplayPath, search)
    End Function

    Public Shared Function FindBestSearchMatch(values As IEnumerable(Of VelratoItemCategoryLookup), searchText As String) As VelratoItemCategoryLookup
        If values Is Nothing Then Return Nothing

        Dim search = (If(searchText, "")).Trim()
        If search = "" Then Return Nothing

        Dim bestRow As VelratoItemCategoryLookup = Nothing
        Dim bestRank = Integer.MaxValue
        For Each item In values
            If item Is Nothing OrElse Not MatchesSearch(item, search) Then Continue For

            Dim rank = SearchRank(item, search)
            ' A lower rank wins; on ties the earliest row stays, since only a strictly lower rank
            ' replaces it.
            If bestRow Is Nothing OrElse rank < bestRank Then
                bestRow = item
                bestRank = rank
            End If
        Next

        Return bestRow
    End Function

    Public Shared Function CanSelectCategory(value As VelratoItemCategoryLookup, includeInactive As Boolean) As Boolean
        Return value IsNot Nothing AndAlso (includeInactive OrElse value.IsActive)
    End Function

    ''' <summary>
    ''' Returns true when candidateParentID is categoryID or lies below it. With 3 under 2 under 1,
    ''' categoryID 1 and candidate 3 walk 3 to 2 to 1, giving true.
    ''' </summary>
    Public Shared Function IsSelfOrDescendant(values As IEnumerable(Of VelratoItemCategoryLookup), categoryID As Long, candidateParentID As Long) As Boolean
        ' Non-positive IDs mean no category and never conflict.
        If categoryID <= 0 OrElse candidateParentID <= 0 Then Return False
        If categoryID = candidateParentID Then Return True

        Dim byID As New Dictionary(Of Long, VelratoItemCategoryLookup)()
        If values IsNot Nothing Then
            For Each item In values
                If item Is Nothing Then Continue For
                byID(item.CategoryID) = item
            Next
        End If

        Dim seen As New HashSet(Of Long)()
        Dim walkID = candidateParentID
        ' A walk that leaves the list or repeats a node ends in false.
        While byID.ContainsKey(walkID) AndAlso seen.Add(walkID)
            Dim row = byID(walkID)
            If Not row.ParentCategoryID.HasValue Then Return False
            walkID = row.ParentCategoryID.Value
            If walkID = categoryID Then Return True
        End While

        Return False
    End Function

    Private Shared Function Contains(value As String, search As String) As Boolean
        Return (If(value, "")).IndexOf(search, StringComparison.CurrentCultureIgnoreCase) >= 0
    End Function

    ''' <summary>
    ''' Rank -1 is an exact hierarchy-code match, 0 an exact code or name, 1 a name prefix, 2 a name
    ''' or path containing the search, and 3 a match found only in the code or hierarchy code.
    ''' </summary>
    Private Shared Function SearchRank(value As VelratoItemCategoryLookup, search As String) As Integer
        If String.Equals(If(value.DisplayHierarchyCode, "").Trim(), search, StringComparison.CurrentCultureIgnoreCase) Then Return -1
        If String.Equals(If(value.CategoryCode, "").Trim(), search, StringComparison.CurrentCultureIgnoreCase) OrElse
           String.Equals(If(value.CategoryName, "").Trim(), search, StringComparison.CurrentCultureIgnoreCase) Then
            Return 0
        End If
        If If(value.CategoryName, "").Trim().StartsWith(search, StringComparison.CurrentCultureIgnoreCase) Then Return 1
        If Contains(value.CategoryName, search) OrElse Contains(value.FullPath, search) OrElse Contains(value.DisplayPath, search) Then
            Return 2
        End If
        Return 3
    End Function
End Class
