' Builds a validated, in-memory view of the item-category tree and uses it to resolve categories,
' format their paths and turn a category into a SQL filter over its whole subtree.
' VelratoItemCategoryHierarchyService.Load reads non-deleted rows from dbo.TblItemCategory on an
' open connection the caller supplies. It passes them to
' VelratoItemCategoryHierarchySnapshot.Create, which rejects bad, duplicate, orphaned or cyclic
' rows and then builds sorted child lists and full name paths once. Later lookups only read those
' dictionaries. VelratoItemCategorySheetService separately asks the database whether a sheet
' restricts items and, if it does, whether an item is in that sheet's effective scope.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Linq
Imports System.Text.RegularExpressions

''' <summary>
''' Holds three dictionaries keyed by category ID that Create fills and no member changes
''' afterwards: the records, each parent's ordered child list, and each category's full path.
''' </summary>
Public NotInheritable Class VelratoItemCategoryHierarchySnapshot
    Private ReadOnly _records As Dictionary(Of Long, SilaItemCategoryRecord)
    ''' <summary>
    ''' Only parents with at least one child have an entry here, and AddDescendants treats a missing
    ''' entry as having no children.
    ''' </summary>
    Private ReadOnly _children As Dictionary(Of Long, List(Of SilaItemCategoryRecord))
    ''' <summary>
    ''' Each path joins the names from the root down to the category with " / ", so Tools under
    ''' Hardware gives "Hardware / Tools".
    ''' </summary>
    Private ReadOnly _paths As Dictionary(Of Long, String)

    ''' <summary>
    ''' Private, so instances come only from Create after every check has passed.
    ''' </summary>
    Private Sub New(records As Dictionary(Of Long, SilaItemCategoryRecord), children As Dictionary(Of Long, List(Of SilaItemCategoryRecord)), paths As Dictionary(Of Long, String))
        _records = records
        _children = children
        _paths = paths
    End Sub

    ''' <summary>
    ''' Runs its steps in a fixed order: row checks, parent existence, cycle detection, then child
    ''' lists and paths. The later steps recurse along parent links and rely on the earlier checks
    ''' to find each parent and to stop.
    ''' </summary>
    Public Shared Function Create(source As IEnumerable(Of SilaItemCategoryRecord)) As VelratoItemCategoryHierarchySnapshot
        If source Is Nothing Then
            Throw New ArgumentNullException(NameOf(source))
        End If

        Dim records As New Dictionary(Of Long, SilaItemCategoryRecord)()
        'Load every source row before establishing relationships so sorting never
        'depends on the order in which SQL returned the rows.
        For Each item In source
            If item Is Nothing Then
                Throw New InvalidOperationException("ITEM_CATEGORY_NULL_RECORD")
            ElseIf item.CategoryID <= 0 Then
                Throw New InvalidOperationException("ITEM_CATEGORY_INVALID_ID")
            ElseIf item.CategoryCode = "" Then
                Throw New InvalidOperationException("ITEM_CATEGORY_CODE_REQUIRED")
            ElseIf item.CategoryName = "" Then
                Throw New InvalidOperationException("ITEM_CATEGORY_NAME_REQUIRED")
            ElseIf records.ContainsKey(item.CategoryID) Then
                Throw New InvalidOperationException("ITEM_CATEGORY_DUPLICATE_ID")
            End If
            records.Add(item.CategoryID, item)
        Next

        ' Runs only after all rows are loaded, so a child may come before its parent in the
        ' source.
        For Each item In records.Values
            If item.ParentCategoryID IsNot Nothing AndAlso Not records.ContainsKey(item.ParentCategoryID.Value) Then
                Throw New InvalidOperationException("ITEM_CATEGORY_ORPHAN_PARENT")
            End If
        Next

        ' A value of 1 means the ID is on the parent walk in progress, 2 means it is already known
        ' to reach a root, and a missing entry means it has not been visited.
        Dim validationState As New Dictionary(Of Long, Integer)()
        'The three-state walk recurses over the parent chain and rejects cycles
        'before children or paths are materialized.
        For Each categoryID In records.Keys
            ValidateAcyclic(categoryID, records, validationState)
        Next

        ' Rows are grouped by parent ID, and root rows with no parent go into no bucket.
        Dim children As New Dictionary(Of Long, List(Of SilaItemCategoryRecord))()
        For Each item In records.Values
            If item.ParentCategoryID IsNot Nothing Then
                Dim bucket As List(Of SilaItemCategoryRecord) = Nothing
                If Not children.TryGetValue(item.ParentCategoryID.Value, bucket) Then
                    bucket = New List(Of SilaItemCategoryRecord)()
                    children.Add(item.ParentCategoryID.Value, bucket)
                End If
                bucket.Add(item)
            End If
        Next

        For Each bucket In children.Values
            'Children are ordered by SortOrder, then by ID.
            bucket.Sort(Function(left, right)
                            ' Equal SortOrder values fall back to the unique ID, which gives a
                            ' total order. For example, siblings (SortOrder 1, ID 9) and
                            ' (SortOrder 1, ID 4) sort as ID 4 and then ID 9.
                            Dim compared = left.SortOrder.CompareTo(right.SortOrder)
                            If compared <> 0 Then Return compared
                            Return left.CategoryID.CompareTo(right.CategoryID)
                        End Function)
        Next

        Dim paths As New Dictionary(Of Long, String)()
        'Paths are memoized so long branches do not trigger redundant string
        'composition.
        For Each categoryID In records.Keys
            BuildPath(categoryID, records, paths)
        Next

        Return New VelratoItemCategoryHierarchySnapshot(records, children, paths)
    End Function

    ''' <summary>
    ''' Every loaded ID has an entry here because Create built a path for each key.
    ''' </summary>
    Public Function GetFullPath(categoryID As Long) As String
        Dim path As String = Nothing
        If Not _paths.TryGetValue(categoryID, path) Then
            Throw New InvalidOperationException("ITEM_CATEGORY_NOT_FOUND")
        End If
        Return path
    End Function

    ''' <summary>
    ''' Returns the dictionary's values directly, so they come in dictionary order and not in the
    ''' sibling sort order.
    ''' </summary>
    Public ReadOnly Property AllRecords As IEnumerable(Of SilaItemCategoryRecord)
        Get
            Return _records.Values
        End Get
    End Property

    Public Function GetCategory(categoryID As Long) As SilaItemCategoryRecord
        Dim record As SilaItemCategoryRecord = Nothing
        If Not _records.TryGetValue(categoryID, record) Then
            Throw New InvalidOperationException("ITEM_CATEGORY_NOT_FOUND")
        End If
        Return record
    End Function

    ''' <summary>
    ''' Swaps the " / " separator for " \ " and appends a fixed suffix to inactive categories, so an
    ''' active "Hardware / Tools" is shown as "Hardware \ Tools".
    ''' </summary>
    Public Function GetDisplayPath(categoryID As Long) As String
        Dim record As SilaItemCategoryRecord = Nothing
        If Not _records.TryGetValue(categoryID, record) Then
            Throw New InvalidOperationException("ITEM_CATEGORY_NOT_FOUND")
        End If
        Dim suffix As String = If(record.IsActive, "", " (موقوف)")
        Return GetFullPath(categoryID).Replace(" / ", " \ ") & suffix
    End Function

    ''' <summary>
    ''' Returns the category first and then its descendants depth-first in sibling order. For
    ''' example, A with children B (sort 1) and C (sort 2), where B has child D, yields A, B, D, C.
    ''' </summary>
    Public Function GetSelfAndDescendantIds(categoryID As Long) As IReadOnlyList(Of Long)
        If Not _records.ContainsKey(categoryID) Then
            Throw New InvalidOperationException("ITEM_CATEGORY_NOT_FOUND")
        End If

        Dim ids As New List(Of Long)()
        AddDescendants(categoryID, ids)
        Return ids.AsReadOnly()
    End Function

    Public Function ResolveByCodeOrFullPath(value As String) As SilaItemCategoryRecord
        ' A null value is treated as empty and rejected once trimmed.
        Dim reference As String = If(value, "").Trim()
        If reference = "" Then
            Throw New InvalidOperationException("ITEM_CATEGORY_REFERENCE_REQUIRED")
        End If

        'Only the code and the full path are accepted aliases; the code is compared
        'ordinally and the path with the current culture, both ignoring case.
        Dim matches = _records.Values.Where(Function(record)
                                                Return String.Equals(record.CategoryCode, reference, StringComparison.OrdinalIgnoreCase) OrElse
                                                       String.Equals(GetFullPath(record.CategoryID), reference, StringComparison.CurrentCultureIgnoreCase)
                                            End Function).ToArray()

        ' A reference that equals one row's code and another row's path gives two matches and is
        ' rejected as ambiguous. A single row that matches both ways counts once, since each
        ' record is tested once.
        If matches.Length = 0 Then
            Throw New InvalidOperationException("ITEM_CATEGORY_NOT_FOUND")
        ElseIf matches.Length > 1 Then
            Throw New InvalidOperationException("ITEM_CATEGORY_REFERENCE_AMBIGUOUS")
        End If
        Return matches(0)
    End Function

    Public Function AddParameterizedScope(command As SqlCommand, itemCategoryColumn As String, selectedCategoryID As Long) As String
        If command Is Nothing Then
            Throw New ArgumentNullException(NameOf(command))
        End If
        Dim column As String = If(itemCategoryColumn, "").Trim()
        ' The column must start with a letter or underscore and may then contain only letters,
        ' digits, underscores, dots and square brackets, so a form such as T.[CategoryID] passes.
        If Not Regex.IsMatch(column, "^[A-Za-z_][A-Za-z0-9_\.\[\]]*$") Then
            Throw New ArgumentException("A safe SQL category column is required.", NameOf(itemCategoryColumn))
        End If

        'Descendant identifiers are bound as BigInt parameters; the caller composes
        'only the validated trusted column reference.
        Dim ids = GetSelfAndDescendantIds(selectedCategoryID)
        Dim parameterNames As New List(Of String)()
        For Each categoryID In ids
            ' The numeric suffix is the count of names this call has added so far.
            Dim name = "@VelratoCategoryScope" & parameterNames.Count.ToString(CultureInfo.InvariantCulture)
            ' Parameter numbering restarts at 0 on each call, so a second scope added to the same
            ' command would reuse names. Underscores are appended until the name is unused; an
            ' existing @VelratoCategoryScope0 becomes @VelratoCategoryScope0_.
            While command.Parameters.Contains(name)
                name &= "_"
            End While
            command.Parameters.Add(name, SqlDbType.BigInt).Value = categoryID
            parameterNames.Add(name)
        Next
        ' The IN list uses the final names after any renaming, so the fragment names exactly the
        ' parameters that were added.
        Return " AND " & column & " IN (" & String.Join(",", parameterNames.ToArray()) & ")"
    End Function

    ''' <summary>
    ''' The recursion goes as deep as the subtree and ends because Create rejected cycles.
    ''' </summary>
    Private Sub AddDescendants(categoryID As Long, target As List(Of Long))
        target.Add(categoryID)
        Dim children As List(Of SilaItemCategoryRecord) = Nothing
        If _children.TryGetValue(categoryID, children) Then
            For Each child In children
                AddDescendants(child.CategoryID, target)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Meeting an ID that is still in state 1 means the parent walk has looped back on itself. For
    ''' A→B→A, A and then B are marked 1 and A is found at 1, so it throws. Returning early at state
    ''' 2 means each shared ancestor chain is walked only once.
    ''' </summary>
    Private Shared Sub ValidateAcyclic(categoryID As Long, records As Dictionary(Of Long, SilaItemCategoryRecord), states As Dictionary(Of Long, Integer))
        Dim state As Integer = 0
        If states.TryGetValue(categoryID, state) Then
            If state = 1 Then
                Throw New InvalidOperationException("ITEM_CATEGORY_CYCLE")
            ElseIf state = 2 Then
                Return
            End If
        End If
        states(categoryID) = 1
        ' This lookup finds the parent because the orphan check ran before any walk.
        Dim record = records(categoryID)
        If record.ParentCategoryID IsNot Nothing Then
            ValidateAcyclic(record.ParentCategoryID.Value, records, states)
        End If
        states(categoryID) = 2
    End Sub

    ''' <summary>
    ''' Builds the parent's path first, reusing it if it is already stored, then appends this name.
    ''' It relies on Create's cycle check to stop and on the orphan check for each records lookup.
    ''' </summary>
    Private Shared Function BuildPath(categoryID As Long, records As Dictionary(Of Long, SilaItemCategoryRecord), paths As Dictionary(Of Long, String)) As String
        Dim existing As String = Nothing
        If paths.TryGetValue(categoryID, existing) Then
            Return existing
        End If
        Dim record = records(categoryID)
        Dim path = record.CategoryName
        If record.ParentCategoryID IsNot Nothing Then
            path = BuildPath(record.ParentCategoryID.Value, records, paths) & " / " & record.CategoryName
        End If
        paths.Add(categoryID, path)
        Return path
    End Function
End Class

Public NotInheritable Class VelratoItemCategoryHierarchyService
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Requires an open connection and, when a transaction is given, that it belongs to that same
    ''' connection. The command then runs inside that transaction.
    ''' </summary>
    Public Shared Function Load(connection As SqlConnection, transaction As SqlTransaction) As VelratoItemCategoryHierarchySnapshot
        If connection Is Nothing Then
            Throw New ArgumentNullException(NameOf(connection))
        ElseIf connection.State <> ConnectionState.Open Then
            Throw New InvalidOperationException("The supplied SQL connection must be open.")
        ElseIf transaction IsNot Nothing AndAlso
               (transaction.Connection Is Nothing OrElse Not Object.ReferenceEquals(transaction.Connection, connection)) Then
            Throw New InvalidOperationException("The supplied SQL transaction must belong to the supplied connection.")
        End If

        Dim source As New List(Of SilaItemCategoryRecord)()
        ' Only rows with Del=0 are read, so a category whose parent is marked deleted fails in
        ' Create with the orphan error.
        Using command As New SqlCommand("SELECT CategoryID,CategoryCode,CategoryName,ParentCategoryID,IsActive,IsSystem,SortOrder FROM dbo.TblItemCategory WHERE Del=0 ORDER BY SortOrder,CategoryID", connection, transaction)
            Using reader = command.ExecuteReader()
                While reader.Read()
                    ' A DBNull ParentCategoryID becomes Nothing, which marks a root category.
                    source.Add(New SilaItemCategoryRecord(
                               Convert.ToInt64(reader("CategoryID"), CultureInfo.InvariantCulture),
                               Convert.ToString(reader("CategoryCode"), CultureInfo.InvariantCulture),
                               Convert.ToString(reader("CategoryName"), CultureInfo.InvariantCulture),
                               If(reader("ParentCategoryID") Is DBNull.Value, CType(Nothing, Long?), CType(Convert.ToInt64(reader("ParentCategoryID"), CultureInfo.InvariantCulture), Long?)),
                               Convert.ToBoolean(reader("IsActive"), CultureInfo.InvariantCulture),
                               Convert.ToBoolean(reader("IsSystem"), CultureInfo.InvariantCulture),
                               Convert.ToInt32(reader("SortOrder"), CultureInfo.InvariantCulture)))
                End While
            End Using
        End Using

        Return VelratoItemCategoryHierarchySnapshot.Create(source)
    End Function
End Class

Public NotInheritable Class VelratoItemCategorySheetService
    Private Sub New()
    End Sub

    Public Shared Function UsesFilterGroups(connectionString As String) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Returns True when the sheet does not exist or does not have AllowFatoraItemGroupSheet set to
    ''' 1. Otherwise it returns True only when the item is not deleted (a null Del counts as not
    ''' deleted) and ViewItemEffectiveSheetScope pairs it with the sheet. For example, sheet 5 with
    ''' the flag set to 1 and item 12 missing from the view for sheet 5 gives 0, so False.
    ''' </summary>
    Public Shared Function IsItemAllowed(connection As SqlConnection, transaction As SqlTransaction, sheetId As Long, itemId As Long) As Boolean
        If connection Is Nothing Then
            Throw New ArgumentNullException(NameOf(connection))
        ElseIf sheetId <= 0 Then
            Throw New ArgumentOutOfRangeException(NameOf(sheetId))
        ElseIf itemId <= 0 Then
            Throw New ArgumentOutOfRangeException(NameOf(itemId))
        End If
        Using command As New SqlCommand("SELECT CASE " &
                                        "WHEN NOT EXISTS(SELECT 1 FROM dbo.TblSheet WHERE SheetID=@SheetID AND ISNULL(AllowFatoraItemGroupSheet,0)=1) THEN 1 " &
                                        "WHEN EXISTS( " &
                                        "SELECT 1 FROM dbo.TblItem i " &
                                        " INNER JOIN dbo.ViewItemEffectiveSheetScope cs ON cs.ItemID=i.ItemID AND cs.SheetID=@SheetID " &
                                        " WHERE i.ItemID=@ItemID AND ISNULL(i.Del,0)<>1) THEN 1 " &
                                        "ELSE 0 END", connection, transaction)
            command.Parameters.Add("@SheetID", SqlDbType.BigInt).Value = sheetId
            command.Parameters.Add("@ItemID", SqlDbType.BigInt).Value = itemId
            ' The CASE expression always yields 1 or 0, so the scalar is compared as an integer.
            Return Convert.ToInt32(command.ExecuteScalar()) = 1
        End Using
    End Function
End Class
