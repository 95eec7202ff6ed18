' Reads and writes fields on the grid's DataRows, reads back the stored lines of one Qaid from
' TblQaid, and checks that a saved line really reached the database. After a save,
' QaidGridVerifyLegacySave re-reads the stored lines for the form's QaidID. It matches the edited
' row either by its IDNumber or, for a new row, by the single newly stored line with equal values.
' On success it records the verified ID and a pending refresh keyed by that ID and the row's draft
' key. Row tokens and QaidGridApplySingleRowToTable use the same ID-or-draft-key rule to find that
' row again in a rebuilt table, and QaidGridValidatePersistedRowSet checks a whole stored set for
' consistency and balance.
Imports DevExpress.Xpo
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrinting.BarCode
Imports DevExpress.XtraScheduler.Drawing
Imports System.Net.Http
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Messaging
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Writes only when the field exists and the row is writable, and Nothing is stored as DBNull.
    ''' A read-only column is unlocked just for this write. A row that has left its table is caught,
    ''' and the write is dropped without an error.
    ''' </summary>
    Private Sub QaidGridSetField(ByVal row As DataRow, ByVal fieldName As String, ByVal value As Object)
        If Not QaidGridHasField(row, fieldName) OrElse Not QaidGridRowCanWrite(row) Then Exit Sub
        Dim fieldColumn As DataColumn = row.Table.Columns(fieldName)
        Dim fieldWasReadOnly As Boolean = fieldColumn.ReadOnly
        ' A computed column cannot be unlocked or assigned, so the write is abandoned rather than
        ' throwing.
        If fieldWasReadOnly AndAlso fieldColumn.Expression.Trim <> "" Then
            Exit Sub
        End If
        If fieldWasReadOnly Then fieldColumn.ReadOnly = False
        Try
            If IsNothing(value) Then
                row(fieldName) = DBNull.Value
            Else
                row(fieldName) = value
            End If
        Catch ex As RowNotInTableException

        Finally
            ' Runs even when the assignment throws, so the column's read-only flag always ends as
            ' it started.
            If fieldWasReadOnly Then fieldColumn.ReadOnly = True
        End Try

    End Sub

    ''' <summary>
    ''' A missing field and DBNull both read as "", and other values are trimmed.
    ''' </summary>
    Private Function QaidGridText(ByVal row As DataRow, ByVal fieldName As String) As String
        Dim value As Object = QaidGridGetField(row, fieldName)
        If IsNothing(value) OrElse IsDBNull(value) Then Return ""
        Return value.ToString.Trim
    End Function

    Private Function QaidGridDec(ByVal row As DataRow, ByVal fieldName As String) As Decimal
        Return OBJ.ToDec(QaidGridGetField(row, fieldName), Nothing)
    End Function

    ''' <summary>
    ''' Goes through the same OBJ.ToDec call as QaidGridDec, with the Decimal result narrowed to
    ''' Long on return.
    ''' </summary>
    Private Function QaidGridLong(ByVal row As DataRow, ByVal fieldName As String) As Long
        Return OBJ.ToDec(QaidGridGetField(row, fieldName), Nothing)
    End Function

    ''' <summary>
    ''' These are the stored fields of a line. The snapshot copies all of them, while the SELECT in
    ''' QaidGridReadPersistedRows reads all but ProjectItemID.
    ''' </summary>
    Private Function QaidGridPersistenceFieldNames() As String()
        Return {
            "IDNumber", "QaidID", "TreeID", "TreeCostID", "ProjectID", "ProjectItemID", "GarmetraAmalID",
            "GarmetraAmalHarakaType", "Currma", "Currda", "ma", "da", "CurrID", "CurrSarf", "Note",
            "DocumentWait", "Del"
        }
    End Function

    ''' <summary>
    ''' Copies the listed fields into a standalone one-row table so the values outlive later edits
    ''' or rebuilds of the grid table. Columns keep the source data types, and fields the source
    ''' lacks are left out. An unreadable row gives Nothing.
    ''' </summary>
    Private Function QaidGridCreatePersistenceSnapshot(ByVal row As DataRow) As DataRow
        If Not QaidGridRowCanRead(row) Then Return Nothing

        Dim snapshotTable As New DataTable
        For Each fieldName As String In QaidGridPersistenceFieldNames()
            If QaidGridHasField(row, fieldName) Then
                snapshotTable.Columns.Add(fieldName, row.Table.Columns(fieldName).DataType)
            End If
        Next

        Dim snapshotRow As DataRow = snapshotTable.NewRow
        snapshotTable.Rows.Add(snapshotRow)

        For Each fieldName As String In QaidGridPersistenceFieldNames()
            If snapshotTable.Columns.Contains(fieldName) Then
                Dim value As Object = QaidGridGetField(row, fieldName)
                snapshotRow(fieldName) = If(IsNothing(value), DBNull.Value, value)
            End If
        Next

        Return snapshotRow
    End Function

    ''' <summary>
    ''' Reads every stored line of one Qaid in IDNumber order. ISNULL makes nullable columns arrive
    ''' as 0, '' or -1 instead of DBNull, so comparisons with local rows never meet a null. A
    ''' non-positive ID returns Nothing without querying.
    ''' </summary>
    Private Function QaidGridReadPersistedRows(ByVal qaidIDValue As Long) As DataTable
        If qaidIDValue <= 0 Then Return Nothing
        Dim sql As String = "SELECT IDNumber, QaidID, TreeID, ISNULL(TreeCostID,0) AS TreeCostID, ISNULL(ProjectID,0) AS ProjectID, " &
                            "ISNULL(GarmetraAmalID,0) AS GarmetraAmalID, ISNULL(GarmetraAmalHarakaType,-1) AS GarmetraAmalHarakaType, " &
                            "ISNULL(Currma,0) AS Currma, ISNULL(Currda,0) AS Currda, ISNULL(ma,0) AS ma, ISNULL(da,0) AS da, " &
                            "ISNULL(CurrID,0) AS CurrID, ISNULL(CurrSarf,0) AS CurrSarf, ISNULL(Note,'') AS Note, " &
                            "ISNULL(DocumentWait,0) AS DocumentWait, ISNULL(Del,0) AS Del FROM TblQaid WHERE QaidID=" & qaidIDValue & " ORDER BY IDNumber"
        Return OBJ.GetDataTable(sql)
    End Function

    ''' <summary>
    ''' Collects the positive IDNumbers stored before a save, and any ID outside this set counts as
    ''' possibly inserted by the save. A missing table gives an empty set, so every stored line
    ''' would then count as new.
    ''' </summary>
    Private Shared Function QaidGridBuildPersistedIDSet(ByVal persistedRows As DataTable) As HashSet(Of Long)
        Dim idSet As New HashSet(Of Long)
        If IsNothing(persistedRows) Then Return idSet
        For Each row As DataRow In persistedRows.Rows
            Dim idValue As Long = QaidGridSharedLong(row, "IDNumber")
            If idValue > 0 Then idSet.Add(idValue)
        Next
        Return idSet
    End Function

    ''' <summary>
    ''' Resets all three pending-refresh fields together so no stale ID or draft key survives a
    ''' failed verification.
    ''' </summary>
    Private Sub QaidGridClearPendingSavedRowRefresh()
        QaidGridSavedRowRefreshPending = False
        QaidGridSavedRowRefreshPendingIDNumber = 0
        QaidGridSavedRowRefreshPendingDraftKey = ""
    End Sub

    ''' <summary>
    ''' The refresh is pending only for a positive ID. The draft key is trimmed, and Nothing becomes
    ''' "".
    ''' </summary>
    Private Sub QaidGridSetVerifiedSavedRowRefresh(ByVal savedIDNumber As Long, ByVal draftKey As String)
        QaidGridSavedRowRefreshPending = savedIDNumber > 0
        QaidGridSavedRowRefreshPendingIDNumber = savedIDNumber
        QaidGridSavedRowRefreshPendingDraftKey = If(draftKey, "").Trim
    End Sub

    Private Function QaidGridVerifyLegacySave(ByVal isExistingRow As Boolean, ByVal rowToken As QaidGridRowToken, ByVal expectedRow As DataRow, ByVal beforeIDs As HashSet(Of Long), ByRef verifiedIDNumber As Long, ByRef errorText As String) As Boolean
        verifiedIDNumber = 0
        Dim saveSucceeded As Boolean = QaidGridLastSaveSucceeded AndAlso QaidGridLastSavedIDNumber > 0
        QaidGridClearPendingSavedRowRefresh()
        QaidGridLastSaveSucceeded = False
        QaidGridLastSavedIDNumber = 0

        If Not saveSucceeded OrElse Not QaidGridRowCanRead(expectedRow) Then Return False

        ' The Qaid ID comes from the form's QaidID box, not from the row.
        Dim qaidIDValue As Long = OBJ.ToDec(QaidID.Text, Nothing)
        If qaidIDValue <= 0 Then
            If errorText.Trim = "" Then errorText = "لم يتم حفظ بند القيد، الرجاء التأكد من بيانات الصف"
            Return False
        End If

        ' Stamping the form's QaidID onto the row first makes the QaidID comparison in
        ' QaidGridPersistenceRowsMatch test against the Qaid actually queried.
        QaidGridSetField(expectedRow, "QaidID", qaidIDValue)
        Dim persistedRows As DataTable = QaidGridReadPersistedRows(qaidIDValue)
        If IsNothing(persistedRows) Then
            If errorText.Trim = "" Then errorText = "تعذر التأكد من حفظ بند القيد في قاعدة البيانات"
            Return False
        End If

        ' An existing row must match the stored line with its own token ID. A new row must be
        ' identified among the lines that did not exist before the save.
        If isExistingRow Then
            Dim persistedRow As DataRow = QaidGridFindPersistedRowByID(persistedRows, rowToken.IDNumber)
            If Not IsNothing(persistedRow) AndAlso QaidGridPersistenceRowsMatch(expectedRow, persistedRow) Then
                verifiedIDNumber = rowToken.IDNumber
            End If
        Else
            verifiedIDNumber = QaidGridFindVerifiedInsertedID(beforeIDs, persistedRows, expectedRow)
        End If

        If verifiedIDNumber <= 0 Then
            If errorText.Trim = "" Then errorText = "لم يتم تثبيت بند القيد في قاعدة البيانات، لن يتم اعتماد الرقم الظاهر"
            Return False
        End If

        ' This is the only path that reports success, and the verified ID replaces whatever ID the
        ' save itself reported.
        QaidGridLastSaveSucceeded = True
        QaidGridLastSavedIDNumber = verifiedIDNumber
        QaidGridSetVerifiedSavedRowRefresh(verifiedIDNumber, rowToken.DraftKey)
        Return True
    End Function

    ''' <summary>
    ''' A saved row is tokened by its positive IDNumber. An unsaved row gets a draft key, created if
    ''' needed, and IDNumber stays 0. An unreadable row yields the default, empty token.
    ''' </summary>
    Private Function QaidGridCreateRowToken(ByVal row As DataRow) As QaidGridRowToken
        Dim token As QaidGridRowToken
        If Not QaidGridRowCanRead(row) Then Return token
        token.IDNumber = QaidGridLong(row, "IDNumber")
        If token.IDNumber <= 0 Then
            QaidGridEnsureDraftKey(row)
            token.DraftKey = QaidGridDraftKey(row)
        End If
        Return token
    End Function

    ''' <summary>
    ''' Finds the token's row again, searching the grid's DataSource table when no table is given. A
    ''' positive token ID matches on IDNumber, otherwise the draft key must match exactly, and the
    ''' first hit is returned.
    ''' </summary>
    Private Function QaidGridResolveRowToken(ByVal token As QaidGridRowToken, Optional ByVal table As DataTable = Nothing) As DataRow
        If token.IsEmpty Then Return Nothing
        If IsNothing(table) Then
            table = TryCast(GridControl1.DataSource, DataTable)
        End If
        If IsNothing(table) Then Return Nothing

        For Each row As DataRow In table.Rows
            If Not QaidGridRowCanRead(row) Then Continue For
            If token.IDNumber > 0 AndAlso QaidGridLong(row, "IDNumber") = token.IDNumber Then Return row
            If token.IDNumber <= 0 AndAlso token.DraftKey <> "" AndAlso QaidGridDraftKey(row) = token.DraftKey Then Return row
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Prefers the Proposed version, so a value still being edited, before EndEdit, is what gets
    ''' compared or copied. Otherwise the Current value is used. An unreadable row or a missing
    ''' column gives Nothing.
    ''' </summary>
    Private Shared Function QaidGridSharedValue(ByVal row As DataRow, ByVal columnName As String) As Object
        If Not QaidGridRowCanRead(row) OrElse IsNothing(row.Table) OrElse Not row.Table.Columns.Contains(columnName) Then Return Nothing
        Return If(QaidGridRowHasVersion(row, DataRowVersion.Proposed), row(columnName, DataRowVersion.Proposed), row(columnName, DataRowVersion.Current))
    End Function

    ''' <summary>
    ''' Parses the value's text, so DBNull, a missing column or text that is not a whole number
    ''' gives 0. For example, "12.5" fails Long.TryParse and returns 0.
    ''' </summary>
    Private Shared Function QaidGridSharedLong(ByVal row As DataRow, ByVal columnName As String) As Long
        Dim value As Object = QaidGridSharedValue(row, columnName)
        If IsNothing(value) OrElse IsDBNull(value) Then Return 0
        Dim result As Long = 0
        Long.TryParse(value.ToString(), result)
        Return result
    End Function

    ''' <summary>
    ''' Any value Convert.ToDecimal rejects becomes 0 rather than throwing.
    ''' </summary>
    Private Shared Function QaidGridSharedDecimal(ByVal row As DataRow, ByVal columnName As String) As Decimal
        Dim value As Object = QaidGridSharedValue(row, columnName)
        If IsNothing(value) OrElse IsDBNull(value) Then Return 0D
        Try
            Return Convert.ToDecimal(value)
        Catch
            Return 0D
        End Try
    End Function

    Private Shared Function QaidGridSharedText(ByVal row As DataRow, ByVal columnName As String) As String
        Dim value As Object = QaidGridSharedValue(row, columnName)
        If IsNothing(value) OrElse IsDBNull(value) Then Return ""
        Return value.ToString.Trim
    End Function

    ''' <summary>
    ''' Compares a local row with a stored line: six ID fields as Long, five amounts as Decimal, and
    ''' Note trimmed with a case-sensitive match. Nulls read as 0 or "" on both sides, in line with
    ''' the ISNULL defaults of the SELECT. IDNumber, ProjectItemID, DocumentWait and Del are not
    ''' compared.
    ''' </summary>
    Private Shared Function QaidGridPersistenceRowsMatch(ByVal expectedRow As DataRow, ByVal persistedRow As DataRow) As Boolean
        If Not QaidGridRowCanRead(expectedRow) OrElse Not QaidGridRowCanRead(persistedRow) Then Return False

        For Each fieldName As String In {"QaidID", "TreeID", "TreeCostID", "ProjectID", "GarmetraAmalID", "CurrID"}
            If QaidGridSharedLong(expectedRow, fieldName) <> QaidGridSharedLong(persistedRow, fieldName) Then Return False
        Next

        ' GarmetraAmalHarakaType counts only when GarmetraAmalID is set, so its -1 stored default cannot
        ' fail a line with no GarmetraAmal.
        If QaidGridSharedLong(expectedRow, "GarmetraAmalID") <> 0 AndAlso QaidGridSharedLong(expectedRow, "GarmetraAmalHarakaType") <> QaidGridSharedLong(persistedRow, "GarmetraAmalHarakaType") Then
            Return False
        End If

        ' Amounts compare as Decimal values, so 100.50 equals 100.5 whatever their scale.
        For Each fieldName As String In {"Currma", "Currda", "ma", "da", "CurrSarf"}
            If QaidGridSharedDecimal(expectedRow, fieldName) <> QaidGridSharedDecimal(persistedRow, fieldName) Then Return False
        Next

        Return String.Equals(QaidGridSharedText(expectedRow, "Note"), QaidGridSharedText(persistedRow, "Note"), StringComparison.Ordinal)
    End Function

    Private Shared Function QaidGridFindVerifiedInsertedID(ByVal beforeIDs As HashSet(Of Long), ByVal persistedRows As DataTable, ByVal expectedRow As DataRow) As Long
        If IsNothing(beforeIDs) OrElse IsNothing(persistedRows) OrElse Not QaidGridRowCanRead(expectedRow) Then Return 0

        Dim foundIDNumber As Long = 0
        For Each persistedRow As DataRow In persistedRows.Rows
            If Not QaidGridRowCanRead(persistedRow) Then Continue For
            Dim idValue As Long = QaidGridSharedLong(persistedRow, "IDNumber")
            If idValue <= 0 OrElse beforeIDs.Contains(idValue) Then Continue For
            If QaidGridPersistenceRowsMatch(expectedRow, persistedRow) Then
                If foundIDNumber <> 0 Then Return 0
                foundIDNumber = idValue
            End If
        Next

        Return foundIDNumber
    End Function

    ''' <summary>
    ''' A row counts as a real line once it has an IDNumber, a TreeID, any amount or a Note. Fully
    ''' blank rows are skipped by QaidGridValidatePersistedRowSet.
    ''' </summary>
    Private Shared Function QaidGridPersistenceRowStarted(ByVal row As DataRow) As Boolean
        If Not QaidGridRowCanRead(row) Then Return False
        If QaidGridSharedLong(row, "IDNumber") <> 0 OrElse QaidGridSharedLong(row, "TreeID") <> 0 Then Return True
        If QaidGridSharedDecimal(row, "Currma") <> 0D OrElse QaidGridSharedDecimal(row, "Currda") <> 0D Then Return True
        If QaidGridSharedDecimal(row, "ma") <> 0D OrElse QaidGridSharedDecimal(row, "da") <> 0D Then Return True
        Return QaidGridSharedText(row, "Note") <> ""
    End Function

    Private Shared Function QaidGridFindPersistedRowByID(ByVal persistedRows As DataTable, ByVal idNumber As Long) As DataRow
        If IsNothing(persistedRows) OrElse idNumber <= 0 Then Return Nothing
        For Each row As DataRow In persistedRows.Rows
            If QaidGridRowCanRead(row) AndAlso QaidGridSharedLong(row, "IDNumber") = idNumber Then Return row
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Passes only when every started local row has a unique positive ID matching a stored line and
    ''' the counts agree. Each stored line also needs a TreeID and exactly one side set, and the ma
    ''' and da totals must be equal. issueIDNumber names the offending line, or is 0 when the
    ''' problem is the count or the totals.
    ''' </summary>
    Private Shared Function QaidGridValidatePersistedRowSet(ByVal localRows As DataTable, ByVal persistedRows As DataTable, ByRef issueIDNumber As Long) As Boolean
        issueIDNumber = 0
        If IsNothing(localRows) OrElse IsNothing(persistedRows) Then Return False

        Dim seenIDs As New HashSet(Of Long)
        Dim persistedCount As Integer = 0
        For Each row As DataRow In localRows.Rows
            If Not QaidGridPersistenceRowStarted(row) Then Continue For
            persistedCount += 1

            Dim idValue As Long = QaidGridSharedLong(row, "IDNumber")
            ' Set before the checks so a failure on this row reports its ID. An unsaved row
            ' reports 0.
            issueIDNumber = idValue
            If idValue <= 0 OrElse Not seenIDs.Add(idValue) Then Return False

            Dim persistedRow As DataRow = QaidGridFindPersistedRowByID(persistedRows, idValue)
            If IsNothing(persistedRow) OrElse Not QaidGridPersistenceRowsMatch(row, persistedRow) Then Return False
        Next

        If persistedCount = 0 OrElse persistedCount <> persistedRows.Rows.Count Then
            issueIDNumber = 0
            Return False
        End If

        Dim totalMa As Decimal = 0D
        Dim totalDa As Decimal = 0D
        For Each persistedRow As DataRow In persistedRows.Rows
            If Not QaidGridRowCanRead(persistedRow) Then Return False
            Dim hasMa As Boolean = QaidGridSharedDecimal(persistedRow, "ma") <> 0D OrElse QaidGridSharedDecimal(persistedRow, "Currma") <> 0D
            Dim hasDa As Boolean = QaidGridSharedDecimal(persistedRow, "da") <> 0D OrElse QaidGridSharedDecimal(persistedRow, "Currda") <> 0D
            ' hasMa = hasDa rejects a line with both sides set and a line with neither side set. A
            ' side counts as set through either its base or its Curr amount.
            If QaidGridSharedLong(persistedRow, "TreeID") = 0 OrElse hasMa = hasDa Then
                issueIDNumber = QaidGridSharedLong(persistedRow, "IDNumber")
                Return False
            End If
            ' Totals use only ma and da, not the Curr columns. For example, one line with ma 150
            ' balances two lines with da 100 and da 50.
            totalMa += QaidGridSharedDecimal(persistedRow, "ma")
            totalDa += QaidGridSharedDecimal(persistedRow, "da")
        Next

        issueIDNumber = 0
        Return totalMa = totalDa
    End Function

    ''' <summary>
    ''' Copies every column present in both tables except GridIndex, the draft key and computed
    ''' columns. A read-only target column is unlocked only for its own write. Values come through
    ''' QaidGridSharedValue, so an unfinished Proposed value is copied.
    ''' </summary>
    Private Shared Sub QaidGridCopySingleRowValues(ByVal targetRow As DataRow, ByVal sourceRow As DataRow)
        If Not QaidGridRowCanWrite(targetRow) OrElse Not QaidGridRowCanRead(sourceRow) Then Exit Sub

        For Each sourceColumn As DataColumn In sourceRow.Table.Columns
            If String.Equals(sourceColumn.ColumnName, "GridIndex", StringComparison.OrdinalIgnoreCase) OrElse
                String.Equals(sourceColumn.ColumnName, QaidGridDraftKeyFieldName, StringComparison.OrdinalIgnoreCase) OrElse
                Not targetRow.Table.Columns.Contains(sourceColumn.ColumnName) Then
                Continue For
            End If
            Dim targetColumn As DataColumn = targetRow.Table.Columns(sourceColumn.ColumnName)
            If targetColumn.Expression.Trim <> "" Then Continue For
            Dim columnWasReadOnly As Boolean = targetColumn.ReadOnly
            Try
                If columnWasReadOnly Then targetColumn.ReadOnly = False
                targetRow(targetColumn) = QaidGridSharedValue(sourceRow, sourceColumn.ColumnName)
            Finally
                If columnWasReadOnly Then targetColumn.ReadOnly = True
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Merges a verified row into the current table. It looks for the saved ID first, then for the
    ''' draft key (trimmed, case-insensitive), and otherwise appends a new row carrying the draft
    ''' key. The draft-key column is added when missing. The result is Nothing without IDNumber, a
    ''' positive saved ID or a readable source.
    ''' </summary>
    Private Shared Function QaidGridApplySingleRowToTable(ByVal currentTable As DataTable, ByVal sourceRow As DataRow, ByVal savedIDNumber As Long, ByVal draftKey As String) As DataRow
        If IsNothing(currentTable) OrElse Not QaidGridRowCanRead(sourceRow) OrElse savedIDNumber <= 0 Then Return Nothing
        If Not currentTable.Columns.Contains("IDNumber") Then Return Nothing
        If Not currentTable.Columns.Contains(QaidGridDraftKeyFieldName) Then
            currentTable.Columns.Add(QaidGridDraftKeyFieldName, GetType(String))
        End If

        Dim targetRow As DataRow = Nothing
        For Each row As DataRow In currentTable.Rows
            If QaidGridRowCanRead(row) AndAlso QaidGridSharedLong(row, "IDNumber") = savedIDNumber Then
                targetRow = row
                Exit For
            End If
        Next

        If IsNothing(targetRow) AndAlso Not String.IsNullOrWhiteSpace(draftKey) Then
            For Each row As DataRow In currentTable.Rows
                If Not QaidGridRowCanRead(row) Then Continue For
                Dim draftValue As Object = QaidGridSharedValue(row, QaidGridDraftKeyFieldName)
                If Not IsNothing(draftValue) AndAlso Not IsDBNull(draftValue) AndAlso
                    String.Equals(draftValue.ToString.Trim, draftKey.Trim, StringComparison.OrdinalIgnoreCase) Then
                    targetRow = row
                    Exit For
                End If
            Next
        End If

        If IsNothing(targetRow) Then
            targetRow = currentTable.NewRow()
            If Not String.IsNullOrWhiteSpace(draftKey) Then
                targetRow(QaidGridDraftKeyFieldName) = draftKey.Trim
            End If
            currentTable.Rows.Add(targetRow)
        End If

        ' The target's own draft key is read before the copy and written back after it, so the
        ' merged row still resolves from its token.
        Dim expectedDraftKey As String = ""
        Dim currentDraftValue As Object = QaidGridSharedValue(targetRow, QaidGridDraftKeyFieldName)
        If Not IsNothing(currentDraftValue) AndAlso Not IsDBNull(currentDraftValue) Then
            expectedDraftKey = currentDraftValue.ToString.Trim
        End If

        QaidGridCopySingleRowValues(targetRow, sourceRow)

        Dim idColumn As DataColumn = currentTable.Columns("IDNumber")
        Dim idColumnWasReadOnly As Boolean = idColumn.ReadOnly
        Try
            If idColumnWasReadOnly Then idColumn.ReadOnly = False
            ' IDNumber is written after the copy, so the verified ID wins over whatever IDNumber
            ' the source row held.
            targetRow(idColumn) = savedIDNumber
        Finally
            If idColumnWasReadOnly Then idColumn.ReadOnly = True
        End Try

        If expectedDraftKey <> "" Then
            targetRow(QaidGridDraftKeyFieldName) = expectedDraftKey
        End If

        Return targetRow
    End Function

    ''' <summary>
    ''' The new-item row counts as an edit target alongside data rows. Group rows do not.
    ''' </summary>
    Private Function QaidGridIsEditTargetRow(ByVal rowHandle As Integer) As Boolean
        If rowHandle = DevExpress.XtraGrid.GridControl.NewItemRowHandle Then Return True
        Return GridView1.IsDataRow(rowHandle)
    End Function

    ''' <summary>
    ''' Rows are editable only when BarQaidTaswya is off and GroupQaidRow exists and is enabled.
    ''' DocumentWait must also read 1 and Del must not read 1. Example: a DocumentWait of 0 blocks
    ''' editing.
    ''' </summary>
    Private Function QaidGridCanEditRows() As Boolean
        If BarQaidTaswya Then Return False
        If IsNothing(GroupQaidRow) Then Return False
        If Not GroupQaidRow.Enabled Then Return False
        If OBJ.ToDec(DocumentWait.Text, Nothing) <> 1 Then Return False
        If OBJ.ToDec(Del.Text, Nothing) = 1 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' A group that is invisible, or collapsed to a height of 5 or less, counts as hidden. A
    ''' missing group counts as not hidden.
    ''' </summary>
    Private Function QaidGridGroupQaidRowIsHiddenForQuickEntry() As Boolean
        If IsNothing(GroupQaidRow) Then Return False
        If Not GroupQaidRow.Visible Then Return True
        If GroupQaidRow.Height <= 5 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Entry can start from QaidNote only when the note box is enabled and writable, rows are
    ''' editable and GroupQaidRow is hidden.
    ''' </summary>
    Private Function QaidGridCanStartEntryFromQaidNote() As Boolean
        If IsNothing(QaidNote) Then Return False
        If QaidNote.ReadOnly Then Return False
        If Not QaidNote.Enabled Then Return False
        If Not QaidGridCanEditRows() Then Return False
        If Not QaidGridGroupQaidRowIsHiddenForQuickEntry() Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Quick-grid mode hands off to its own layout. Otherwise the view is fully locked, with no
    ''' editing, adding or deleting and no new-item row, and any error while setting these options
    ''' is ignored.
    ''' </summary>
    Private Sub QaidGridRefreshEditState()
        If QaidQuickGridEnabled Then
            QaidQuickApplyModeLayout()
            Exit Sub
        End If
        Try
            GridView1.OptionsBehavior.Editable = False
            GridView1.OptionsBehavior.ReadOnly = True
            GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.False
            GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.False
            GridView1.OptionsView.NewItemRowPosition = NewItemRowPosition.None
        Catch
        End Try
    End Sub


End Class
