''' <summary>
''' Builds and applies the book-scoped draft of a role's document books for a single movement.
''' </summary>
Public NotInheritable Class VelratoPermissionBookSelection
    ''' <summary>
    ''' Only shared members are exposed; the private constructor keeps the class from being
    ''' instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>The document types a single movement may register a book for.</summary>
    Public Shared Function DocumentTypes(resourceKey As String) As Integer()
        ' The key is trimmed and lower-cased, and Nothing is treated as empty, so " Sales.Order "
        ' yields {5, 17}. An unknown key yields an empty array, which CreateDraft turns into an
        ' empty draft and ApplyDraft rejects. Each call returns a new array, so callers cannot
        ' change the table.
        Select Case (If(resourceKey, String.Empty)).Trim().ToLowerInvariant()
            Case "sales.invoice" : Return New Integer() {1}
            Case "sales.return" : Return New Integer() {3}
            Case "sales.order" : Return New Integer() {5, 17}
            Case "purchases.invoice" : Return New Integer() {2}
            Case "purchases.return" : Return New Integer() {4}
            Case "purchases.order" : Return New Integer() {13, 18}
            Case "inventory.opening" : Return New Integer() {6}
            Case "inventory.count" : Return New Integer() {7}
            Case "inventory.memo" : Return New Integer() {10}
            Case "inventory.countmemo" : Return New Integer() {24}
            Case "inventory.issue" : Return New Integer() {15}
            Case "inventory.receipt" : Return New Integer() {16}
            Case "workorders.production" : Return New Integer() {14}
            ' Several resources share one document type here and on the hospital line below.
            ' LegacyFunctionResource relies on this sharing to treat those resources as one
            ' document set.
            Case "accounting.journal", "receipts.cashsettlement", "receipts.cardsettlement" : Return New Integer() {11}
            Case "receipts.collection" : Return New Integer() {8}
            Case "receipts.payment" : Return New Integer() {9}
            Case "receipts.transfer" : Return New Integer() {12}
            Case "accounting.financialtxn" : Return New Integer() {25}
            Case "receipts.currency.purchase" : Return New Integer() {19}
            Case "receipts.currency.sale" : Return New Integer() {20}
            Case "welvezo.bookingreceipt" : Return New Integer() {21}
            Case "hospital.service", "hospital.invoice" : Return New Integer() {22}
            Case "hospital.operations" : Return New Integer() {23}
            Case Else : Return New Integer() {}
        End Select
    End Function

    ''' <summary>Builds the scoped draft: only rows whose document type the selected resource registers.</summary>
    Public Shared Function CreateDraft(buffer As DataTable, resourceKey As String) As DataTable
        Dim allowed = New HashSet(Of Integer)(VelratoPermissionBookSelection.DocumentTypes(resourceKey))
        ' The schema is fixed even when no rows follow. OpeningAssigned keeps the load-time
        ' selection so that ApplyDraft can detect a buffer that changed meanwhile.
        Dim draft As New DataTable("FunctionBooks")
        draft.Columns.Add("SheetID", GetType(Long))
        draft.Columns.Add("DocumentType", GetType(Integer))
        draft.Columns.Add("SheetName", GetType(String))
        draft.Columns.Add("DocumentTypeName", GetType(String))
        draft.Columns.Add("BranchName", GetType(String))
        draft.Columns.Add("Assigned", GetType(Boolean))
        draft.Columns.Add("OpeningAssigned", GetType(Boolean))
        draft.Columns.Add("SheetBranchID", GetType(Long))
        ' A missing buffer or a resource without books gives an empty draft rather than an error,
        ' unlike ApplyDraft, which throws for both.
        If buffer Is Nothing OrElse allowed.Count = 0 Then
            Return draft
        End If
        RequireColumns(buffer, "SheetID", "DocumentType", "Assigned", "SheetName", "DocumentTypeName", "BranchName")
        ' SheetBranchID is optional in the buffer, while every other source column is required.
        Dim hasSheetBranch = buffer.Columns.Contains("SheetBranchID")
        Dim sheetIds As New HashSet(Of Long)()
        For Each row As DataRow In buffer.Rows
            Dim documentType = Convert.ToInt32(row("DocumentType"))
            Dim sheetId As Long
            ' Rows of other document types are skipped before any check, so their sheet IDs are
            ' never validated.
            If Not allowed.Contains(documentType) Then
                Continue For
            End If
            sheetId = Convert.ToInt64(row("SheetID"))
            ' Within the scoped types, sheet IDs must be positive and unique, because ApplyDraft
            ' matches draft rows back to buffer rows by ID alone.
            If sheetId <= 0 OrElse Not sheetIds.Add(sheetId) Then
                Throw New InvalidOperationException("بيانات الدفاتر غير متسقة؛ أعد تحميل الدور.")
            End If
            Dim assigned = Convert.ToBoolean(row("Assigned"))
            ' A missing column or a DBNull branch becomes 0.
            Dim branchId As Long = If(hasSheetBranch AndAlso Not row.IsNull("SheetBranchID"), _
                Convert.ToInt64(row("SheetBranchID")), 0)
            ' The selection is written twice. Assigned is the value the user edits, and
            ' OpeningAssigned is its snapshot.
            draft.Rows.Add(sheetId, documentType, Convert.ToString(row("SheetName")), _
                Convert.ToString(row("DocumentTypeName")), Convert.ToString(row("BranchName")), _
                assigned, assigned, branchId)
        Next

        ' Every column except Assigned becomes read-only, so a grid bound to the draft can only
        ' toggle the selection.
        For Each col As DataColumn In draft.Columns
            col.ReadOnly = col.ColumnName <> "Assigned"
        Next
        ' Accepting changes marks all rows Unchanged, so later edits show up as modifications.
        draft.AcceptChanges()
        Return draft
    End Function

    ''' <summary>Copies only selection changes back to the original rows of the role buffer.</summary>
    Public Shared Function ApplyDraft(buffer As DataTable, resourceKey As String, draft As DataTable) As Integer
        If buffer Is Nothing OrElse draft Is Nothing Then
            Throw New InvalidOperationException("لم تُحمّل الدفاتر؛ لن تتغير الروابط.")
        End If

        RequireColumns(buffer, "SheetID", "DocumentType", "Assigned", "SheetName", "DocumentTypeName", "BranchName")
        RequireColumns(draft, "SheetID", "DocumentType", "Assigned", "SheetName", _
            "DocumentTypeName", "BranchName", "OpeningAssigned")

        Dim allowed = New HashSet(Of Integer)(VelratoPermissionBookSelection.DocumentTypes(resourceKey))
        If allowed.Count = 0 Then
            Throw New InvalidOperationException("الوظيفة لا تستخدم دفتر مستندات.")
        End If

        ' This indexes the buffer's scoped rows by sheet ID, using the same positive and unique
        ' rules as CreateDraft.
        Dim originals As New Dictionary(Of Long, DataRow)()
        For Each row As DataRow In buffer.Rows
            If allowed.Contains(Convert.ToInt32(row("DocumentType"))) Then
                Dim sheetId = Convert.ToInt64(row("SheetID"))
                If sheetId <= 0 OrElse originals.ContainsKey(sheetId) Then
                    Throw New InvalidOperationException("بيانات الدفاتر غير متسقة؛ أعد تحميل الدور.")
                End If
                originals.Add(sheetId, row)
            End If
        Next

        Dim seen As New HashSet(Of Long)()
        ' Changes are only collected during validation and written after all checks pass. A throw
        ' at any point therefore leaves the buffer untouched.
        Dim changes As New List(Of KeyValuePair(Of DataRow, Boolean))()
        For Each draftRow As DataRow In draft.Rows
            Dim sheetId = Convert.ToInt64(draftRow("SheetID"))
            Dim target As DataRow = Nothing
            ' A draft row is accepted only if its ID is not repeated, exists among the scoped
            ' buffer rows, keeps its document type, and the buffer's current Assigned still equals
            ' OpeningAssigned. For example, if the draft loaded True and the buffer now holds
            ' False, the row throws.
            If seen.Add(sheetId) _
               AndAlso originals.TryGetValue(sheetId, target) _
               AndAlso Convert.ToInt32(target("DocumentType")) = Convert.ToInt32(draftRow("DocumentType")) _
               AndAlso Convert.ToBoolean(target("Assigned")) = Convert.ToBoolean(draftRow("OpeningAssigned")) Then
                Dim assigned = Convert.ToBoolean(draftRow("Assigned"))
                ' Only real differences are recorded, so a draft whose selection was not changed
                ' applies zero changes.
                If assigned <> Convert.ToBoolean(target("Assigned")) Then
                    changes.Add(New KeyValuePair(Of DataRow, Boolean)(target, assigned))
                End If
            Else
                Throw New InvalidOperationException("تغيرت دفاتر الدور أثناء الاختيار؛ افتح الاختيار من جديد.")
            End If
        Next
        ' Every seen ID was found in originals, so equal counts mean the draft covers exactly the
        ' buffer's scoped books. Any scoped book left out of the draft throws here.
        If seen.Count <> originals.Count Then
            Throw New InvalidOperationException("تغيرت قائمة الدفاتر؛ افتح الاختيار من جديد.")
        End If

        ' Only the Assigned cell of the buffer rows is written.
        For Each change In changes
            change.Key("Assigned") = change.Value
        Next
        Return changes.Count
    End Function

    ''' <summary>
    ''' Maps an older saved access field to the resource family that replaced it. Returns
    ''' an empty string when the field is not a legacy access field, a gap
    ''' in the map, and every ambiguous value.
    ''' </summary>
    Public Shared Function LegacyFunctionResource(fieldName As String) As String
        ' The first usable definition fixes fallback, its document-set key, and fallbackKey, its
        ' resource key.
        Dim fallback = String.Empty
        Dim fallbackKey = String.Empty
        Dim found = False
        For Each definition In SilaPermissionCatalog.FindByLegacyField(fieldName)
            ' Only visible, non-container definitions whose action is Access take part.
            If definition Is Nothing OrElse definition.IsContainer OrElse definition.Hidden _
               OrElse Not String.Equals(definition.ActionName, "Access", StringComparison.OrdinalIgnoreCase) Then
                Continue For
            End If
            ' Resources that register no book types are ignored.
            Dim key = DocumentSetKey(definition.ResourceKey)
            If key.Length = 0 Then
                Continue For
            End If
            If Not found Then
                found = True
                fallback = key
                fallbackKey = definition.ResourceKey
                Continue For
            End If
            ' Two definitions with different document sets make the field ambiguous, and the
            ' result is empty.
            If Not String.Equals(key, fallback, StringComparison.Ordinal) Then
                Return String.Empty
            End If
            ' Within one document set, the alphabetically smallest resource key wins, so the
            ' result does not depend on catalog order. For example, definitions for
            ' receipts.cashsettlement and accounting.journal both give key "11", and the result is
            ' accounting.journal.
            If String.Compare(definition.ResourceKey, fallbackKey, StringComparison.OrdinalIgnoreCase) < 0 Then
                fallbackKey = definition.ResourceKey
            End If
        Next
        Return If(found, fallbackKey, String.Empty)
    End Function

    Private Shared Function DocumentSetKey(resourceKey As String) As String
        Dim types = VelratoPermissionBookSelection.DocumentTypes(resourceKey)
        If types.Length = 0 Then
            Return String.Empty
        End If
        ' Distinct values in numeric order make the key canonical. For sales.order, {5, 17}
        ' becomes "5,17", so resources with the same types compare equal.
        Return String.Join(",", types.Distinct().OrderBy(Function(value) value))
    End Function

    ''' <summary>
    ''' Throws on the first missing column, so a caller never reads a column that is absent.
    ''' </summary>
    Private Shared Sub RequireColumns(table As DataTable, ParamArray names() As String)
        For Each name In names
            If Not table.Columns.Contains(name) Then
                Throw New InvalidOperationException("بيانات الدفاتر غير مكتملة؛ أعد تحميل الدور.")
            End If
        Next
    End Sub
End Class
