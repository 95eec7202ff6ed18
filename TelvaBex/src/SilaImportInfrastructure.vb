''' <summary>
''' Resolves an import row's category code and/or category path against a category hierarchy
''' snapshot. The result is an existing category ID, a list of trailing path segments to create
''' under an anchor category, or an error message. The resolver builds a parent-to-children index
''' once in its constructor. Resolve then lets a non-empty code decide the category and uses the
''' path only as a cross-check. ResolvePath walks the segments down from the root (parent 0).
''' </summary>
Public NotInheritable Class SilaCategoryPathResolution

    Public Property CategoryID As Long
    ''' <summary>
    ''' The existing category under which MissingSegments would be created; 0 means the root.
    ''' </summary>
    Public Property AnchorCategoryID As Long
    Public ReadOnly Property Segments As New List(Of String)()
    Public ReadOnly Property MissingSegments As New List(Of String)()
    Public Property ErrorMessage As String = ""
    Public Property SimilarHint As String = ""

    ''' <summary>
    ''' True only when neither a code nor a path was supplied, because a code-resolved result has a
    ''' non-zero CategoryID even though Segments stays empty.
    ''' </summary>
    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return Segments.Count = 0 AndAlso CategoryID = 0 AndAlso ErrorMessage = ""
        End Get
    End Property

    Public ReadOnly Property NeedsCreation As Boolean
        Get
            Return ErrorMessage = "" AndAlso MissingSegments.Count > 0
        End Get
    End Property

End Class

Public NotInheritable Class SilaItemCategoryPathResolver

    Public Const MaximumDepth As Integer = 10

    Private ReadOnly _snapshot As VelratoItemCategoryHierarchySnapshot
    ''' <summary>
    ''' Direct children keyed by parent ID; records without a parent are grouped under key 0, which
    ''' ResolvePath treats as the root.
    ''' </summary>
    Private ReadOnly _children As New Dictionary(Of Long, List(Of SilaItemCategoryRecord))()

    Public Sub New(snapshot As VelratoItemCategoryHierarchySnapshot)
        _snapshot = snapshot
        For Each record In snapshot.AllRecords
            Dim parentID As Long = If(record.ParentCategoryID.HasValue, record.ParentCategoryID.Value, 0)
            Dim children As List(Of SilaItemCategoryRecord) = Nothing
            If Not _children.TryGetValue(parentID, children) Then
                children = New List(Of SilaItemCategoryRecord)()
                _children.Add(parentID, children)
            End If
            children.Add(record)
        Next
    End Sub

    ''' <summary>
    ''' A code always wins over a path; for example, code matching category 7 with a path resolving
    ''' to category 9 is rejected as a mismatch.
    ''' </summary>
    Public Function Resolve(categoryCode As String, categoryPath As String) As SilaCategoryPathResolution
        Dim result As New SilaCategoryPathResolution()
        Dim code As String = SilaImportTextNormalizer.Clean(categoryCode)
        Dim path As String = SilaImportTextNormalizer.Clean(categoryPath)

        If code <> "" Then
            Dim matches = _snapshot.AllRecords.Where(
                Function(r) String.Equals(r.CategoryCode, code, StringComparison.OrdinalIgnoreCase)).ToList()
            If matches.Count = 0 Then
                result.ErrorMessage = "كود الفئة غير موجود."
                Return result
            End If
            ' Codes are compared case-insensitively, and if several records share a code the first
            ' one in snapshot order is used.
            Dim record As SilaItemCategoryRecord = matches(0)
            If path <> "" Then
                Dim pathResult = ResolvePath(path)
                ' The consistency check is skipped when the path itself failed, so a malformed
                ' path never blocks an otherwise valid code.
                If pathResult.ErrorMessage = "" AndAlso (pathResult.MissingSegments.Count > 0 OrElse
                                                         pathResult.CategoryID <> record.CategoryID) Then
                    result.ErrorMessage = "كود الفئة لا يطابق مسار الفئة."
                    Return result
                End If
            End If
            ' The active check comes after the path cross-check, so a mismatch is reported ahead
            ' of an inactive category.
            If Not record.IsActive Then
                result.ErrorMessage = "فئة الصنف موقوفة."
                Return result
            End If
            result.CategoryID = record.CategoryID
            Return result
        End If

        If path = "" Then Return result
        Return ResolvePath(path)
    End Function

    Private Function ResolvePath(path As String) As SilaCategoryPathResolution
        Dim result As New SilaCategoryPathResolution()
        result.Segments.AddRange(SilaImportTextNormalizer.SplitCategoryPath(path))
        If result.Segments.Count = 0 Then Return result
        ' Depth and length limits are checked before any lookup, so oversized paths never touch
        ' the index.
        If result.Segments.Count > MaximumDepth Then
            result.ErrorMessage = "مسار الفئة أعمق من " & MaximumDepth & " مستويات."
            Return result
        End If
        For Each segment In result.Segments
            If segment.Length > 200 Then
                result.ErrorMessage = "اسم الفئة لا يتجاوز 200 حرف."
                Return result
            End If
        Next

        Dim parentID As Long = 0
        For index As Integer = 0 To result.Segments.Count - 1
            Dim segment As String = result.Segments(index)
            ' Names are matched after cleaning, ignoring case under the current culture, and only
            ' among the children of the previously matched category.
            Dim matches = ChildrenOf(parentID).Where(
                Function(c) String.Equals(SilaImportTextNormalizer.Clean(c.CategoryName), segment,
                                          StringComparison.CurrentCultureIgnoreCase)).ToList()
            ' Two siblings with the same cleaned name make the path ambiguous; the code must be
            ' used instead.
            If matches.Count > 1 Then
                result.ErrorMessage = "اسم فئة غير محدد؛ استخدم الكود."
                Return result
            End If
            ' Once one segment is not found, it and every later segment become missing; e.g. for
            ' three segments where only the first two exist, the third is missing and the anchor
            ' is the second's ID.
            If matches.Count = 0 Then
                For missingIndex As Integer = index To result.Segments.Count - 1
                    result.MissingSegments.Add(result.Segments(missingIndex))
                Next
                Exit For
            End If
            Dim existing As SilaItemCategoryRecord = matches(0)
            If Not existing.IsActive Then
                result.ErrorMessage = "فئة الصنف موقوفة: " & existing.CategoryName
                Return result
            End If
            parentID = existing.CategoryID
        Next

        If result.MissingSegments.Count = 0 Then
            result.CategoryID = parentID
            Return result
        End If
        ' The guard on 0 keeps the root from being looked up; a system category, or one coded "1",
        ' cannot receive new children.
        If parentID > 0 AndAlso IsProtected(_snapshot.GetCategory(parentID)) Then
            result.ErrorMessage = "لا يمكن إنشاء فئة تحت «غير مصنف»."
            Return result
        End If
        For Each segment In result.MissingSegments
            If String.Equals(segment, "غير مصنف", StringComparison.CurrentCultureIgnoreCase) Then
                result.ErrorMessage = "لا يمكن إنشاء فئة باسم «غير مصنف»."
                Return result
            End If
        Next
        result.AnchorCategoryID = parentID
        ' The hint compares only the first missing segment with the anchor's existing children and
        ' is advisory, leaving ErrorMessage empty.
        Dim firstMissingKey As String = SilaImportTextNormalizer.SimilarityKey(result.MissingSegments(0))
        For Each sibling In ChildrenOf(parentID)
            If SilaImportTextNormalizer.SimilarityKey(sibling.CategoryName) = firstMissingKey Then
                result.SimilarHint = "قيمة مشابهة موجودة: " & sibling.CategoryName
                Exit For
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Leaves and unknown IDs yield an empty sequence rather than failing.
    ''' </summary>
    Private Function ChildrenOf(parentID As Long) As IEnumerable(Of SilaItemCategoryRecord)
        Dim children As List(Of SilaItemCategoryRecord) = Nothing
        If _children.TryGetValue(parentID, children) Then Return children
        Return Enumerable.Empty(Of SilaItemCategoryRecord)()
    End Function

    Private Shared Function IsProtected(record As SilaItemCategoryRecord) As Boolean
        Return record.IsSystem OrElse String.Equals(record.CategoryCode, "1", StringComparison.Ordinal)
    End Function

End Class
