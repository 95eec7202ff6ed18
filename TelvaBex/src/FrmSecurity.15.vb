' Loads a security group's sheets into an editable grid, tracks which ones are assigned compared
' with what was loaded, and supplies the checks that run inside the save transaction. Loading
' builds a DataTable with an Assigned flag and an OriginalAssigned copy. The buttons and the
' checkbox editor change Assigned, and UpdateSheetStatus recounts selected and changed rows after
' each change. Saving calls PrepareGroupSheetSave first on a serializable transaction to snapshot
' the group's links. ExpectedGroupSheetLinks and VerifySavedGroupSheets then compare locked
' re-reads against the stored snapshots, and MarkCommittedGroupSheetsAssigned resets the change
' baseline afterwards.
Imports System.Globalization
Imports System.Text
Imports DevExpress.XtraEditors
Imports TelvaBex.TelvaBexModule

Partial Public Class FrmSecurity
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub LoadGroupSheetGrid(groupNoValue As Long)
        ' State is cleared before the connection check, so a skipped or failed load never leaves
        ' the previous group's sheets or a stale baseline behind.
        GroupSheetData = Nothing
        GroupSheetDraftBaseline = Nothing
        GridControl1.DataSource = Nothing
        UpdateLegacyFunctionBooksButton()
        If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing OrElse String.IsNullOrWhiteSpace(OBJ.SQLconn.ConnectionString) Then
            Return
        End If

        Try
            LoadGroupSheetGridCore(groupNoValue)
        Catch ex As Exception
            ' The table is dropped on failure so the save path sees no sheet data, matching the
            ' message that the group's sheets will stay unchanged.
            GroupSheetData = Nothing
            GridControl1.DataSource = Nothing
            SheetStatus.Text = TelvaBex.VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmSecurity.LoadGroupSheetGrid", "تعذر تحميل الدفاتر، ولن تتغير دفاتر المجموعة عند الحفظ: " & ex.Message)
        End Try
    End Sub
    Private Sub LoadGroupSheetGridCore(groupNoValue As Long)
        ' Branch columns are only queried when TblSheet has BranchID and TblBranch exists, so the
        ' same query works on databases without branches.
        Dim branchReady = OBJ.ToDec(OBJ.GetValue("SELECT CASE WHEN COL_LENGTH(N'dbo.TblSheet',N'BranchID') IS NOT NULL AND OBJECT_ID(N'dbo.TblBranch',N'U') IS NOT NULL THEN 1 ELSE 0 END AS Ready", "Ready"), Nothing) = 1
        Dim branchNameSql = If(branchReady, "ISNULL((SELECT TOP(1) b.BranchName FROM dbo.TblBranch b WHERE b.BranchID=s.BranchID),N'كل الفروع')", "N''")
        ' For an existing group (number above zero), Assigned reflects its stored links. For a new
        ' group it comes from a default-selection expression, chosen by whether branches exist.
        Dim assignmentSql = If(groupNoValue > 0,
                               "CASE WHEN EXISTS(SELECT 1 FROM dbo.TblGroupAndSheet g WHERE g.GroupNo=" & groupNoValue.ToString(CultureInfo.InvariantCulture) & " AND g.SheetID=s.SheetID) THEN 1 ELSE 0 END",
                               If(branchReady, NewGroupBranchBasicBooksSql, NewGroupBasicBooksSql))
        ' Deleted sheets are excluded. Rows are ordered by document-type display rank and then
        ' SheetID, which also fixes the order GroupSheetSignature uses.
        Dim sql = "SELECT s.SheetID, ISNULL(s.DocumentType,0) AS DocumentType, ISNULL(s.SheetName,N'') AS SheetName, ISNULL(d.DocumentTypeName,N'') AS DocumentTypeName, " & branchNameSql & " AS BranchName, " & If(branchReady, "CONVERT(bigint,ISNULL(s.BranchID,0))", "CONVERT(bigint,0)") & " AS SheetBranchID, CONVERT(bit," & assignmentSql & ") AS Assigned, " & SilaDocumentTypeNames.DisplayOrderSql("ISNULL(s.DocumentType,0)") & " AS DocumentTypeRank FROM dbo.TblSheet s LEFT JOIN dbo.TblDocumentType d ON d.DocumentType=s.DocumentType WHERE ISNULL(s.Del,0)<>1 ORDER BY " & SilaDocumentTypeNames.DisplayOrderSql("ISNULL(s.DocumentType,0)") & ", s.SheetID"
        Dim table = OBJ.GetDataTable(sql)
        If table Is Nothing Then table = New DataTable()
        ' Guarantees a writable Boolean Assigned column even when the query returns no table.
        If Not table.Columns.Contains("Assigned") Then
            table.Columns.Add("Assigned", GetType(Boolean))
        End If
        table.Columns("Assigned").ReadOnly = False
        table.Columns.Add("OriginalAssigned", GetType(Boolean))
        For Each row As DataRow In table.Rows
            If IsDBNull(row("Assigned")) Then row("Assigned") = False
            ' A new group starts with every OriginalAssigned False, so each preselected sheet
            ' counts as a pending change. For example, a new group with 4 preselected sheets shows
            ' 4 changes.
            row("OriginalAssigned") = (groupNoValue > 0 AndAlso CBool(row("Assigned")))
        Next
        table.AcceptChanges()
        GroupSheetData = table
        GridControl1.DataSource = table
        colSheetBranch.Visible = branchReady
        If branchReady Then
            colSheetBranch.VisibleIndex = 2
        End If
        ' The grant button only appears when at least one sheet belongs to a specific branch
        ' (SheetBranchID above zero).
        BtnGrantBranchSheets.Visible = branchReady AndAlso
            table.Rows.Cast(Of DataRow)().Any(Function(row) CLng(OBJ.ToDec(row("SheetBranchID"), Nothing)) > 0)
        UpdateSheetStatus()
        GroupSheetDraftBaseline = GroupSheetSignature()
    End Sub

    ''' <summary>
    ''' Joins the SheetIDs of assigned rows with commas, in table order. For example, sheets 3 and 7
    ''' assigned gives "3,7". With no table or nothing assigned it returns an empty string, so those
    ''' two cases compare equal.
    ''' </summary>
    Private Function GroupSheetSignature() As String
        If GroupSheetData Is Nothing Then Return String.Empty
        Return String.Join(",", GroupSheetData.Rows.Cast(Of DataRow)().Where(Function(row) CBool(row("Assigned"))).Select(Function(row) Convert.ToString(row("SheetID"))))
    End Function

    Private Sub UpdateSheetStatus()
        If GroupSheetData Is Nothing Then Return
        Dim selected = GroupSheetData.Rows.Cast(Of DataRow)().Count(Function(row) CBool(row("Assigned")))
        ' Counts rows whose Assigned differs from OriginalAssigned, so ticking a sheet and then
        ' unticking it brings the count back to zero.
        Dim changed = GroupSheetData.Rows.Cast(Of DataRow)().Count(Function(row) CBool(row("Assigned")) <> CBool(row("OriginalAssigned")))
        SheetStatus.Text = "الدفاتر المخصصة للمجموعة: " & selected & " من " & GroupSheetData.Rows.Count &
            If(changed > 0, "    |    " & changed & " تغيير يُحفظ مع «تخزين»", "    |    صفِّ بالبحث أو بالنوع ثم أضف أو أزل الظاهر دفعة واحدة")
        UpdateLegacyFunctionBooksButton()
        ' The workbench refresh is skipped while one is already in progress, which avoids
        ' re-entering it from its own updates.
        If PermissionWorkbenchReady AndAlso Not PermissionWorkbenchRefreshing Then RefreshPermissionWorkbench()
    End Sub

    Private Sub SetVisibleSheets(assigned As Boolean)
        If GroupSheetData Is Nothing Then Return
        ' Ends any open checkbox edit first, so its pending value cannot overwrite the bulk
        ' change.
        GridView1.CloseEditor()
        GridView1.BeginDataUpdate()
        Try
            ' Row handles 0 to DataRowCount-1 cover only the rows that pass the grid's current
            ' filter, so search or type filtering limits which sheets are added or removed.
            For rowHandle = 0 To GridView1.DataRowCount - 1
                Dim row = GridView1.GetDataRow(rowHandle)
                If row IsNot Nothing Then
                    row("Assigned") = assigned
                End If
            Next
        Finally
            GridView1.EndDataUpdate()
        End Try
        UpdateSheetStatus()
    End Sub
    Private Sub BtnAddSheet_Click(sender As Object, e As EventArgs) Handles BtnAddSheet.Click
        SetVisibleSheets(True)
    End Sub

    Private Sub BtnRemoveSheet_Click(sender As Object, e As EventArgs) Handles BtnRemoveSheet.Click
        SetVisibleSheets(False)
    End Sub

    Private Sub SheetAssignedEditor_EditValueChanged(sender As Object, e As EventArgs) Handles SheetAssignedEditor.EditValueChanged
        ' Pushes the checkbox value into the DataRow at once, so the counts reflect the click
        ' before the editor closes.
        GridView1.PostEditor()
        UpdateSheetStatus()
    End Sub

    Private Sub BtnCopyGroupSheets_Click(sender As Object, e As EventArgs) Handles BtnCopyGroupSheets.Click
        If GroupSheetData Is Nothing Then Return
        Using search As New FrmSearch()
            search.Query = "SELECT GroupNo AS i, GroupNo AS no, GroupName AS name FROM TblSecurity WHERE GroupNo<>" & CLng(OBJ.ToDec(GroupNo.Text, Nothing)).ToString(CultureInfo.InvariantCulture)
            search.Text = "نسخ دفاتر مجموعة"
            search.ShowDialog(Me)
            ' A ReturnedNo of zero is treated as no selection.
            If search.ReturnedNo = 0 Then Return
            Dim sourceGroupNo = CLng(OBJ.ToDec(search.ReturnedNo, Nothing))
            ' The default button is No. Only the grid selection changes here; nothing is written
            ' to the database.
            If XtraMessageBox.Show("ستصبح دفاتر هذه المجموعة مثل دفاتر «" & search.ReturnedName & "». لا يُحفظ شيء قبل «تخزين». متابعة؟", "نسخ دفاتر مجموعة", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return
            Dim sourceSheets = OBJ.GetDataTable("SELECT DISTINCT SheetID FROM TblGroupAndSheet WHERE GroupNo=" & sourceGroupNo.ToString(CultureInfo.InvariantCulture))
            Dim selectedSheetIDs = New HashSet(Of Long)()
            If sourceSheets IsNot Nothing Then
                For Each row As DataRow In sourceSheets.Rows
                    selectedSheetIDs.Add(CLng(OBJ.ToDec(row("SheetID"), Nothing)))
                Next
            End If
            ' Replaces the whole selection: sheets linked to the source group become assigned, and
            ' every other row is unassigned.
            ApplySheetSelection(selectedSheetIDs)
        End Using
    End Sub

    Private Sub BtnGrantBranchSheets_Click(sender As Object, e As EventArgs) Handles BtnGrantBranchSheets.Click
        If GroupSheetData Is Nothing OrElse Not GroupSheetData.Columns.Contains("SheetBranchID") Then Return
        GridView1.CloseEditor()
        ' Collects the document types of assigned sheets that apply to all branches (SheetBranchID
        ' zero).
        Dim basicBookTypes As New HashSet(Of Long)()
        For Each row As DataRow In GroupSheetData.Rows
            If CBool(row("Assigned")) AndAlso CLng(OBJ.ToDec(row("SheetBranchID"), Nothing)) = 0 Then
                basicBookTypes.Add(CLng(OBJ.ToDec(row("DocumentType"), Nothing)))
            End If
        Next

        Dim added = 0
        ' Assigns each unassigned branch sheet whose type is in that set. For example, an assigned
        ' all-branch type-5 sheet pulls in an unassigned type-5 sheet of branch 2, while a type-6
        ' branch sheet stays off. All rows are scanned, ignoring the grid filter.
        For Each row As DataRow In GroupSheetData.Rows
            If Not CBool(row("Assigned")) AndAlso CLng(OBJ.ToDec(row("SheetBranchID"), Nothing)) > 0 AndAlso
               basicBookTypes.Contains(CLng(OBJ.ToDec(row("DocumentType"), Nothing))) Then
                row("Assigned") = True
                added += 1
            End If
        Next

        UpdateSheetStatus()
        ' Overwrites the text set by UpdateSheetStatus, so the nothing-added notice is what the
        ' user sees.
        If added = 0 Then SheetStatus.Text = "لا توجد دفاتر فروع جديدة لأنواع مستندات هذه المجموعة."
    End Sub
    Private Sub ApplySheetSelection(sheetIDs As HashSet(Of Long))
        If GroupSheetData Is Nothing OrElse sheetIDs Is Nothing Then Return
        GridView1.CloseEditor()
        For Each row As DataRow In GroupSheetData.Rows
            ' IDs in the set that have no grid row are ignored.
            row("Assigned") = sheetIDs.Contains(CLng(OBJ.ToDec(row("SheetID"), Nothing)))
        Next
        UpdateSheetStatus()
    End Sub

    ''' <summary>
    ''' Runs after a commit: copying Assigned into OriginalAssigned and accepting changes brings the
    ''' pending change count to zero.
    ''' </summary>
    Private Sub MarkCommittedGroupSheetsAssigned()
        If GroupSheetData Is Nothing OrElse GroupSheetData.Rows.Count = 0 Then Return
        For Each row As DataRow In GroupSheetData.Rows
            If IsDBNull(row("Assigned")) Then row("Assigned") = False
            row("OriginalAssigned") = CBool(row("Assigned"))
        Next
        GroupSheetData.AcceptChanges()
    End Sub
    ''' <summary>
    ''' Resets the saved-state fields, then requires a Serializable transaction on the same
    ''' connection before reading anything. It snapshots the group's current links, or an empty set
    ''' for a new group.
    ''' </summary>
    Private Sub PrepareGroupSheetSave(conn As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, groupNoValue As Long)
        GroupSheetSavedLinks = Nothing
        GroupSheetSavedPhysical = Nothing
        GroupSheetSavedRoleNo = 0
        GroupSheetOwnerOpening = Nothing
        GroupSheetOwnerRoleNo = groupNoValue
        If transaction Is Nothing OrElse transaction.Connection IsNot conn OrElse transaction.IsolationLevel <> IsolationLevel.Serializable Then Throw New InvalidOperationException("يلزم مالك معاملة الدور المتسلسلة.")
        GroupSheetOwnerOpening = If(groupNoValue > 0, ReadGroupSheetLinks(conn, transaction, groupNoValue), New Dictionary(Of String, Long)(StringComparer.Ordinal))
    End Sub


    ''' <summary>
    ''' Compares a locked re-read of the links with the opening snapshot as multisets. Any
    ''' difference in sheets, duplicate counts or owner role throws DBConcurrencyException, so
    ''' nothing partial is saved. Returns a copy of the snapshot, or the live read when no snapshot
    ''' exists.
    ''' </summary>
    Private Function ExpectedGroupSheetLinks(conn As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, groupNoValue As Long) As Dictionary(Of String, Long)
        Dim current = ReadGroupSheetLinks(conn, transaction, groupNoValue)
        If GroupSheetOwnerOpening Is Nothing Then Return current
        ' The role check is skipped when the snapshot belongs to number zero or less, so a new
        ' group's number may differ, but its current links must still be empty to match.
        If (GroupSheetOwnerRoleNo > 0 AndAlso GroupSheetOwnerRoleNo <> groupNoValue) OrElse current.Count <> GroupSheetOwnerOpening.Count OrElse GroupSheetOwnerOpening.Any(Function(entry) Not current.ContainsKey(entry.Key) OrElse current(entry.Key) <> entry.Value) Then Throw New DBConcurrencyException("تغيرت دفاتر الدور أثناء حفظ الصلاحيات؛ لم يُحفظ أي تغيير جزئي.")
        Return New Dictionary(Of String, Long)(GroupSheetOwnerOpening, StringComparer.Ordinal)
    End Function

    Private Function ReadGroupSheetLinks(conn As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, groupNoValue As Long) As Dictionary(Of String, Long)
        Dim result = New Dictionary(Of String, Long)(StringComparer.Ordinal)
        ' UPDLOCK with HOLDLOCK keeps the rows and the key range locked until the transaction
        ' ends, so links cannot change between snapshot and verification.
        Using command = New SqlClient.SqlCommand("SELECT SheetID FROM dbo.TblGroupAndSheet WITH(UPDLOCK,HOLDLOCK) WHERE GroupNo=@group", conn, transaction)
            command.Parameters.Add("@group", SqlDbType.BigInt).Value = groupNoValue
            Using reader = command.ExecuteReader()
                While reader.Read()
                    ' Counts links per SheetID text. For example, sheet 12 linked twice maps to 2,
                    ' and all NULL IDs share the "<NULL>" key.
                    Dim key = If(reader.IsDBNull(0), "<NULL>", Convert.ToString(reader.GetValue(0), CultureInfo.InvariantCulture))
                    If Not result.ContainsKey(key) Then result(key) = 0
                    result(key) += 1
                End While
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Locks one non-deleted sheet and returns a text fingerprint of all its columns. It throws if
    ''' the sheet is gone, if its DocumentType is null or differs from expectedType, or if the ID
    ''' matches more than one row.
    ''' </summary>
    Private Function ReadGroupSheetPhysical(conn As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, sheetId As Long, expectedType As Integer) As String
        Using command = New SqlClient.SqlCommand("SELECT * FROM dbo.TblSheet WITH(UPDLOCK,HOLDLOCK) WHERE SheetID=@sheet AND ISNULL(Del,0)<>1", conn, transaction)
            command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheetId
            Using reader = command.ExecuteReader()
                If Not reader.Read() OrElse reader.IsDBNull(reader.GetOrdinal("DocumentType")) OrElse Convert.ToInt32(reader("DocumentType"), CultureInfo.InvariantCulture) <> expectedType Then Throw New DBConcurrencyException("تغير نوع دفتر مختار أو وجوده؛ أعد فتح الدور. لم يُحفظ شيء.")
                Dim signature = New StringBuilder()
                For index = 0 To reader.FieldCount - 1
                    Dim value As String
                    If reader.IsDBNull(index) Then
                        value = "<NULL>"
                    ElseIf TypeOf reader.GetValue(index) Is Byte() Then
                        value = Convert.ToBase64String(CType(reader.GetValue(index), Byte()))
                    ElseIf TypeOf reader.GetValue(index) Is Date Then
                        value = CDate(reader.GetValue(index)).ToString("o", CultureInfo.InvariantCulture)
                    Else
                        value = Convert.ToString(reader.GetValue(index), CultureInfo.InvariantCulture)
                    End If
                    ' Each field contributes its type, a null marker, the column name, the value
                    ' length and the value. The length prefix and marker keep separators inside
                    ' values, or literal "<NULL>" text, unambiguous. For example, SheetName
                    ' holding Cash gives System.String:VALUE:SheetName:4:Cash|.
                    signature.Append(reader.GetFieldType(index).FullName).Append(If(reader.IsDBNull(index), ":NULL:", ":VALUE:")).Append(reader.GetName(index)).Append(":"c).Append(value.Length).Append(":"c).Append(value).Append("|"c)
                Next
                If reader.Read() Then Throw New DBConcurrencyException("هوية دفتر مختار غير فريدة.")
                Return signature.ToString()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Runs only when saved links were recorded. It checks that the role number and the locked link
    ''' multiset still match them, then re-fingerprints each saved sheet against its recorded
    ''' signature.
    ''' </summary>
    Private Sub VerifySavedGroupSheets(conn As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, groupNoValue As Long)
        If GroupSheetSavedLinks Is Nothing Then Return
        If groupNoValue <> GroupSheetSavedRoleNo Then Throw New DBConcurrencyException("تغيرت هوية الدور أثناء حفظ دفاتره.")
        Dim actual As Dictionary(Of String, Long) = ReadGroupSheetLinks(conn, transaction, groupNoValue)
        If actual.Count <> GroupSheetSavedLinks.Count OrElse GroupSheetSavedLinks.Any(Function(entry) Not actual.ContainsKey(entry.Key) OrElse actual(entry.Key) <> entry.Value) Then Throw New DBConcurrencyException("تغيرت دفاتر الدور أثناء الحفظ؛ أعد فتحه. لم يُحفظ أي تغيير جزئي.")
        ' Sheets are checked in ascending SheetID order, so their locks are taken in a consistent
        ' order.
        For Each entry In GroupSheetSavedPhysical.OrderBy(Function(candidate) candidate.Key)
            If ReadGroupSheetPhysical(conn, transaction, entry.Key, entry.Value.Item1) <> entry.Value.Item2 Then Throw New DBConcurrencyException("تغيرت بيانات دفتر مختار أثناء الحفظ؛ أعد فتح الدور.")
        Next
    End Sub

End Class
