Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' Single authority that turns the per-user branch permission into SQL
''' predicates applied to book and document loads. Resolved permissions are
''' cached in a short-lived snapshot keyed by company, user and branch.
''' </summary>
Public NotInheritable Class VelratoBranchScope

#Region " Fields & Properties "

    ''' <summary>
    ''' Allowed stays Nothing for see-all users. Work Nothing means no work-branch restriction.
    ''' </summary>
    Private NotInheritable Class ScopeSnapshot
        Public Key As String = ""
        Public Enabled As Boolean
        Public SeeAll As Boolean
        Public MainId As Long
        Public Allowed As List(Of Long)
        Public Work As List(Of Long)
        Public Expires As DateTime
    End Class

    Private Shared _snapshot As ScopeSnapshot
    Private Shared ReadOnly SnapshotSync As New Object()

#End Region

#Region " Methods "

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Condition for document/report sheets keyed by the sheet's own BranchID.
    ''' Fail-closed: any resolution failure collapses to matching no rows.
    ''' </summary>
    Public Shared Function SheetCondition(Optional qualifiedColumn As String = "BranchID") As String
        Dim currentBranch As Long = CurrentBranchID
        If String.IsNullOrWhiteSpace(qualifiedColumn) Then
            ' An empty column name yields a clause that matches no rows instead of malformed
            ' SQL.
            Return " AND 1=0 "
        End If

        Try
            Dim snap As ScopeSnapshot = CurrentSnapshot()
            If Not snap.Enabled Then
                ' Feature off: no branch filter at all.
                Return ""
            End If

            ' A restricted user whose current branch is not in Allowed sees nothing, not even
            ' shared books.
            If currentBranch <= 0 OrElse (Not snap.SeeAll AndAlso (snap.Allowed Is Nothing OrElse Not snap.Allowed.Contains(currentBranch))) Then
                Return " AND 1=0 "
            End If

            ' Shared books (0) and the current branch's own books.
            Return " AND ISNULL(" & qualifiedColumn & ",0) IN (0," & currentBranch.ToString(CultureInfo.InvariantCulture) & ") "
        Catch
            Return " AND 1=0 "
        End Try
    End Function

    ''' <summary>
    ''' Sheet filter for the book pickers. Outside a branch database the shared
    ''' book, the current branch's books and the user's work branches' books are
    ''' listed; a branch database keeps only the current branch's own books.
    ''' </summary>
    Public Shared Function BookCondition(Optional qualifiedColumn As String = "BranchID") As String
        Dim currentBranch As Long = CurrentBranchID
        If String.IsNullOrWhiteSpace(qualifiedColumn) Then
            Return " AND 1=0 "
        End If

        Dim branchDb As Boolean
        Try
            ' A failure reading the mode is treated as not being a branch database.
            branchDb = SilaBranchMode.IsBranchDatabase
        Catch
            branchDb = False
        End Try

        If branchDb Then
            ' In a branch database, work branches are ignored and only shared and own books
            ' are listed.
            Return SheetCondition(qualifiedColumn)
        End If

        Try
            Dim snap As ScopeSnapshot = CurrentSnapshot()
            If Not snap.Enabled Then
                Return ""
            End If

            If currentBranch <= 0 OrElse (Not snap.SeeAll AndAlso (snap.Allowed Is Nothing OrElse Not snap.Allowed.Contains(currentBranch))) Then
                Return " AND 1=0 "
            End If

            Return BuildBookCondition(qualifiedColumn, snap.Work, currentBranch)
        Catch
            Return " AND 1=0 "
        End Try
    End Function

    ''' <summary>
    ''' Pure predicate builder: null work = no restriction; a set keeps the shared
    ''' book (BranchID 0), the current branch and each work branch.
    ''' Fail-closed: empty column or no current branch matches no rows.
    ''' </summary>
    Public Shared Function BuildBookCondition(qualifiedColumn As String, work As IEnumerable(Of Long), currentBranch As Long) As String
        If String.IsNullOrWhiteSpace(qualifiedColumn) OrElse currentBranch <= 0 Then
            Return " AND 1=0 "
        End If

        ' Nothing means unrestricted. An empty, non-null set still yields IN (0,current).
        If work Is Nothing Then
            Return ""
        End If

        ' Example: current 3, work {5,0,3,-1} gives " AND ISNULL(col,0) IN (0,3,5) ". Distinct
        ' removes the repeated current branch.
        Dim ids As New List(Of Long) From {0, currentBranch}
        ids.AddRange(work.Where(Function(id) id > 0))
        Return " AND ISNULL(" & qualifiedColumn & ",0) IN (" &
               String.Join(",", ids.Distinct().Select(Function(id) id.ToString(CultureInfo.InvariantCulture))) & ") "
    End Function

    ''' <summary>
    ''' ORDER BY expression listing the current branch's own books and the shared
    ''' book (BranchID 0) first, any other branch's books below. Without a current
    ''' branch it falls back to a constant.
    ''' </summary>
    Public Shared Function BookOrderKey(Optional qualifiedColumn As String = "BranchID") As String
        Dim currentBranch As Long = CurrentBranchID
        If currentBranch <= 0 OrElse String.IsNullOrWhiteSpace(qualifiedColumn) Then
            ' The constant keeps the ORDER BY valid while leaving row order untouched.
            Return "0"
        End If

        Return "CASE WHEN ISNULL(" & qualifiedColumn & ",0) IN (0," &
               currentBranch.ToString(CultureInfo.InvariantCulture) & ") THEN 0 ELSE 1 END"
    End Function

    ''' <summary>
    ''' True when the branch session is active and the sheet belongs to a branch
    ''' other than the current one.
    ''' </summary>
    Public Shared Function IsOtherBranchBook(sheetBranchId As Long) As Boolean
        ' The shared book (0 or negative) and the current branch's own book never count as
        ' another branch.
        Return SilaBranchSession.Active() AndAlso sheetBranchId > 0 AndAlso sheetBranchId <> CurrentBranchID
    End Function

    ''' <summary>
    ''' The single picker row whose branch column carries the current branch, so the
    ''' picker can auto-select it. Returns Nothing when the session is inactive, the
    ''' column is missing, no row matches, or several rows match.
    ''' </summary>
    Public Shared Function SingleSessionBranchBook(books As DataTable, Optional column As String = "BranchID") As DataRow
        If books Is Nothing OrElse Not SilaBranchSession.Active() OrElse Not books.Columns.Contains(column) Then
            Return Nothing
        End If

        Dim sessionRow As DataRow = Nothing
        For Each row As DataRow In books.Rows
            ' Rows with a NULL branch are skipped, so a shared book is never auto-selected.
            If Not IsDBNull(row(column)) AndAlso CLng(OBJ.ToDec(row(column), Nothing)) = CurrentBranchID Then
                If sessionRow IsNot Nothing Then
                    ' Several rows carry the current branch; hand the choice back to the user.
                    Return Nothing
                End If
                sessionRow = row
            End If
        Next
        Return sessionRow
    End Function

    ''' <summary>
    ''' Memoized branch label for a sheet's BranchID shown in the pickers: the
    ''' shared book (0) reads "مشترك لكل الفروع", the current branch its own name,
    ''' every other branch its looked-up name. <paramref name="memo"/> is owned by
    ''' the caller and reused across rows.
    ''' </summary>
    Public Shared Function BookBranchLabel(sheetBranchId As Long, memo As Dictionary(Of Long, String)) As String
        ' Zero and negative ids both read as shared and are not memoized.
        If sheetBranchId <= 0 Then
            Return "مشترك لكل الفروع"
        End If

        Dim label As String = Nothing
        If memo IsNot Nothing AndAlso memo.TryGetValue(sheetBranchId, label) Then
            Return label
        End If

        ' The looked-up name is memoized even when empty, so it is not looked up again for
        ' later rows.
        label = If(sheetBranchId = CurrentBranchID,
                   CurrentBranchName,
                   SilaDimensionUi.BranchName(sheetBranchId))
        If memo IsNot Nothing Then
            memo(sheetBranchId) = label
        End If
        Return label
    End Function

    ''' <summary>
    ''' Branch-name column for a picker SELECT, aliased Col6, with an empty branch
    ''' reading "مشترك لكل الفروع". It is not a row filter. Empty string when the
    ''' branch session is inactive. Carries its own leading comma.
    ''' </summary>
    ''' <param name="qualifiedColumn">Sheet branch column to label.</param>
    Public Shared Function BookBranchPickerColumn(Optional qualifiedColumn As String = "TblSheet.BranchID") As String
        If Not SilaBranchSession.Active() Then
            Return ""
        End If

        ' TOP(1) keeps the subquery scalar. A NULL or unmatched branch id shows the shared
        ' label.
        Return ", ISNULL((SELECT TOP(1) b.BranchName FROM TblBranch b WHERE b.BranchID=" &
               qualifiedColumn & "), N'مشترك لكل الفروع') AS Col6 "
    End Function

    ''' <summary>
    ''' Reveal the branch column next to the name column on a book picker while
    ''' the branch session is active.
    ''' </summary>
    Public Shared Sub ShowBookBranchColumn(picker As FrmSearch)
        If picker Is Nothing OrElse Not SilaBranchSession.Active() Then
            Return
        End If

        Dim branchCol = picker.GridView1.Columns.ColumnByName("colCol6")
        If branchCol Is Nothing Then
            Return
        End If

        branchCol.Caption = "الفرع"
        branchCol.Visible = True
        ' Placed directly after the name column.
        branchCol.VisibleIndex = picker.GridView1.Columns.ColumnByName("colName").VisibleIndex + 1
        branchCol.MinWidth = 130
        branchCol.Width = 130
    End Sub

    ''' <summary>
    ''' Guard for other-sheet actions and save: a sheet on a foreign branch is
    ''' allowed only when it is one of the work branches; branch-database mode
    ''' keeps the branch's own books only. Fail-closed: any resolution failure
    ''' reads as not allowed.
    ''' </summary>
    Public Shared Function BookAllowed(sheetBranchId As Long) As Boolean
        Try
            Dim snap As ScopeSnapshot = CurrentSnapshot()
            If Not snap.Enabled Then
                Return True
            End If

            Dim currentBranch As Long = CurrentBranchID
            If currentBranch <= 0 Then
                Return False
            End If

            ' Shared and own-branch sheets are allowed in every mode once the current branch
            ' is known.
            If sheetBranchId <= 0 OrElse sheetBranchId = currentBranch Then
                Return True
            End If

            ' A failure here reaches the Catch and reads as not allowed.
            If SilaBranchMode.IsBranchDatabase Then
                Return False
            End If

            ' Nothing for Work means every foreign branch is allowed.
            Return snap.Work Is Nothing OrElse snap.Work.Contains(sheetBranchId)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Condition for document-level loads: no filter for users who see every
    ''' branch, otherwise the documents on the user's visible branches.
    ''' Fail-closed: any resolution failure collapses to matching no rows.
    ''' </summary>
    Public Shared Function DocumentCondition(qualifiedColumn As String) As String
        If String.IsNullOrWhiteSpace(qualifiedColumn) Then
            Return " AND 1=0 "
        End If

        Try
            Dim snap As ScopeSnapshot = CurrentSnapshot()
            If Not snap.Enabled Then
                Return ""
            End If

            ' Checked before SeeAll, so without a current branch even a see-all user gets no
            ' rows.
            If CurrentBranchID <= 0 Then
                Return " AND 1=0 "
            End If

            If snap.SeeAll Then
                Return ""
            End If

            Return BuildDocumentCondition(qualifiedColumn, snap.MainId, snap.Allowed, CurrentBranchID)
        Catch
            Return " AND 1=0 "
        End Try
    End Function

    ''' <summary>
    ''' Book filter for viewing: the shared book (0) plus the books of every
    ''' visible branch. Fail-closed: no visible branch or any failure matches no rows.
    ''' </summary>
    Public Shared Function ViewBookCondition(Optional qualifiedColumn As String = "BranchID") As String
        If String.IsNullOrWhiteSpace(qualifiedColumn) Then
            Return " AND 1=0 "
        End If

        Try
            Dim snap As ScopeSnapshot = CurrentSnapshot()
            If Not snap.Enabled OrElse snap.SeeAll Then
                Return ""
            End If

            Dim ids As New List(Of Long) From {0}
            If snap.Allowed IsNot Nothing Then
                ids.AddRange(snap.Allowed.Where(Function(id) id > 0))
            End If

            ' Only the shared 0 remains, meaning no visible branch. This matches nothing
            ' rather than only the shared book.
            If ids.Count <= 1 Then
                Return " AND 1=0 "
            End If

            Return " AND ISNULL(" & qualifiedColumn & ",0) IN (" &
                   String.Join(",", ids.Distinct().Select(Function(id) id.ToString(CultureInfo.InvariantCulture))) & ") "
        Catch
            Return " AND 1=0 "
        End Try
    End Function

    ''' <summary>
    ''' Drop the cached snapshot so the next load re-resolves the permissions.
    ''' </summary>
    Public Shared Sub Invalidate()
        SyncLock SnapshotSync
            _snapshot = Nothing
        End SyncLock
    End Sub

    Private Shared Function CurrentSnapshot() As ScopeSnapshot
        ' An empty connection key throws instead of caching under an anonymous company.
        Dim connKey As String = VelratoFinancialStatementsSchemaService.ResolveConnectionString("")
        If String.IsNullOrWhiteSpace(connKey) Then
            Throw New InvalidOperationException("تعذر تحديد شركة نطاق الفروع.")
        End If

        ' Company, permission identity, invalidation stamp, user and branch all feed the key.
        ' A change in any of them misses the cache even before the two minutes run out.
        Dim key As String = connKey & "|" &
                            VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity() & "|" &
                            SilaPermissionEvaluator.InvalidationStamp.ToString(CultureInfo.InvariantCulture) & "|" &
                            Convert.ToString(TelvaBexModule.User, CultureInfo.InvariantCulture) & "|" &
                            CurrentBranchID.ToString(CultureInfo.InvariantCulture)

        ' The lock covers only the read and the store. Resolution runs outside it, so
        ' concurrent callers may each resolve, and the later store replaces the earlier.
        SyncLock SnapshotSync
            If _snapshot IsNot Nothing AndAlso _snapshot.Key = key AndAlso _snapshot.Expires > DateTime.UtcNow Then
                Return _snapshot
            End If
        End SyncLock

        ' Lifetime is two minutes, measured in UTC.
        Dim snap As New ScopeSnapshot With {.Key = key, .Expires = DateTime.UtcNow.AddMinutes(2)}
        snap.Enabled = SilaBranchSession.FeatureEnabledStrict()
        ' With the feature off the snapshot reads as see-all, and Allowed and Work stay
        ' Nothing.
        snap.SeeAll = Not snap.Enabled OrElse SilaBranchSession.CanSeeAllBranches()
        If snap.Enabled Then
            snap.MainId = SilaBranchSession.MainBranchId(connKey)
        End If

        ' When enabled, an unresolvable main branch throws. Every public caller catches this
        ' and fails closed.
        If snap.Enabled AndAlso snap.MainId <= 0 Then
            Throw New InvalidOperationException("تعذر تحديد الفرع الرئيسي.")
        End If

        If snap.Enabled AndAlso Not snap.SeeAll Then
            Dim allowed = SilaBranchSession.AllowedBranchIds(connKey)
            ' ToList copies the ids, so the cached list does not follow later changes to the
            ' returned sequence.
            snap.Allowed = If(allowed Is Nothing, Nothing, allowed.ToList())
        End If

        If snap.Enabled Then
            Dim work = SilaBranchSession.WorkBranchIds(connKey)
            snap.Work = If(work Is Nothing, Nothing, work.ToList())
        End If

        SyncLock SnapshotSync
            _snapshot = snap
        End SyncLock

        Return snap
    End Function

    ''' <summary>
    ''' Pure condition builder for document-level reports: documents on the visible
    ''' branches, an empty branch counting as the main branch.
    ''' Fail-closed: no visible branch matches no rows.
    ''' </summary>
    Public Shared Function BuildDocumentCondition(qualifiedColumn As String, mainId As Long, allowed As IEnumerable(Of Long), currentBranch As Long) As String
        Dim ids As New List(Of Long)
        If allowed IsNot Nothing Then
            ids.AddRange(allowed.Where(Function(id) id > 0L))
        End If

        If ids.Count = 0 Then
            Return " AND 1=0 "
        End If

        ' The branch column and mainId are matched only against ids, so an empty branch is
        ' visible only when the main branch is. Example: mainId 1, allowed {1,4,4,-2} gives "
        ' AND ISNULL(col,1) IN (1,4) ". A negative mainId maps empty rows to 0.
        Return " AND ISNULL(" & qualifiedColumn & "," & Math.Max(0L, mainId).ToString(CultureInfo.InvariantCulture) & ") IN (" &
               String.Join(",", ids.Distinct().Select(Function(id) id.ToString(CultureInfo.InvariantCulture))) & ") "
    End Function

    ''' <summary>
    ''' Condition for document-level reports filtered by a dimension bar;
    ''' <paramref name="branchId"/> accepts the dimension-bar value as well as a
    ''' numeric branch id.
    ''' </summary>
    Public Shared Function ReportFilter(qualifiedColumn As String, branchId As Object) As String
        Return SelectedDocumentCondition(qualifiedColumn, branchId)
    End Function

    ''' <summary>
    ''' Turns a dimension-bar selected branch into a document-visibility SQL
    ''' condition: 0 is the aggregate of every visible branch, a visible branch id
    ''' filters exactly. A branch the user cannot see, a negative id, an invalid
    ''' column name or an unresolvable scope collapse fail-closed to <c>1=0</c>.
    ''' </summary>
    Public Shared Function SelectedDocumentCondition(qualifiedColumn As String, selectedBranch As Object) As String
        Try
            ' Accepts one identifier or one dotted pair, for example "d.BranchID". Brackets,
            ' spaces or a three-part name match nothing.
            If Not Regex.IsMatch(If(qualifiedColumn, ""), "^[A-Za-z_][A-Za-z0-9_]*(\.[A-Za-z_][A-Za-z0-9_]*)?$") Then
                Return " AND 1=0 "
            End If

            ' Re-resolve the permissions fresh before building the snapshot.
            Invalidate()
            ' Each call re-resolves the permissions instead of using the two-minute cache.
            SilaPermissionEvaluator.RevalidateLive()
            Dim snap As ScopeSnapshot = CurrentSnapshot()
            If Not snap.Enabled Then
                Return ""
            End If

            If CurrentBranchID <= 0 Then
                Return " AND 1=0 "
            End If

            ' Negative = unusable value; 0 = aggregate of the visible branches; positive = exact branch.
            Dim selectedId As Long = SilaDimensionTags.ToId(selectedBranch)
            If selectedId < 0L Then
                Return " AND 1=0 "
            ElseIf selectedId > 0L Then
                ' An explicit branch outside Allowed matches nothing rather than falling back
                ' to the aggregate.
                If Not snap.SeeAll AndAlso (snap.Allowed Is Nothing OrElse Not snap.Allowed.Contains(selectedId)) Then
                    Return " AND 1=0 "
                End If

                Return ReportCondition(qualifiedColumn, selectedId, snap.MainId)
            End If

            ' Aggregate: a user who sees every branch needs no filter.
            If snap.SeeAll Then
                Return ""
            End If

            ' Otherwise the documents on every visible branch.
            Return BuildDocumentCondition(qualifiedColumn, snap.MainId, snap.Allowed, 0)
        Catch
            Return " AND 1=0 "
        End Try
    End Function

    ''' <summary>
    ''' Branches a picker may list: Nothing means the user can see every branch and
    ''' no filter applies. Returns a fresh set the caller owns; any resolution
    ''' failure fails closed to an empty set.
    ''' </summary>
    Public Shared Function AllowedForPicker() As HashSet(Of Long)
        Try
            Dim snap As ScopeSnapshot = CurrentSnapshot()
            If Not snap.Enabled OrElse snap.SeeAll Then
                Return Nothing
            End If

            ' A restricted user with no resolved branches gets an empty set, so the picker
            ' lists nothing.
            If snap.Allowed Is Nothing Then
                Return New HashSet(Of Long)()
            End If

            ' A copy, so the caller's changes never reach the cached snapshot.
            Return New HashSet(Of Long)(snap.Allowed)
        Catch
            Return New HashSet(Of Long)()
        End Try
    End Function

    ''' <summary>
    ''' Condition for a single dimension-bar branch: the main branch also matches
    ''' rows with an empty branch, any other branch matches exactly; 0/empty adds
    ''' no restriction.
    ''' </summary>
    Public Shared Function ReportCondition(qualifiedColumn As String, branchId As Object, mainBranchId As Long) As String
        Dim selected As Long = SilaDimensionTags.ToId(branchId)
        ' Unlike the other builders, 0 or an empty column adds no restriction.
        ' SelectedDocumentCondition only calls this with a positive, visible id.
        If selected <= 0 OrElse String.IsNullOrWhiteSpace(qualifiedColumn) Then
            Return ""
        End If

        ' Only the main branch claims empty rows. Example: main 1, selected 1 gives " AND
        ' ISNULL(col,1)=1 ", while selected 4 gives " AND col=4 " and excludes NULL rows.
        If selected = mainBranchId Then
            Return " AND ISNULL(" & qualifiedColumn & "," & selected.ToString(CultureInfo.InvariantCulture) &
                   ")=" & selected.ToString(CultureInfo.InvariantCulture) & " "
        End If

        Return " AND " & qualifiedColumn & "=" & selected.ToString(CultureInfo.InvariantCulture) & " "
    End Function

#End Region

End Class
