' Moves values between WinForms and DevExpress controls or grids and DataRows, and writes typed
' column values to SQL Server tables. On the form side, GetControlLookup walks a container's
' control tree and groups the controls by Name. ApplyControlValuesToRow and
' ApplyFieldValuesToControls then pair each column with its same-named controls and hand each pair
' to the per-control copy routines, which share the Dr field. On the database side, the public
' AddNewRow, UpdateRow and AddNewRowByDelete overloads validate names and values and pass them to
' SaveTypedFieldValues, which runs one serializable transaction on its own connection and returns
' "" on success or a message text. Failures go through FieldFailure, which raises
' DatabaseOperationFailed.
Imports System
Imports System.IO
Imports System.Data
Imports System.Text.RegularExpressions
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports System.Collections.Generic
Imports System.Management
Imports System.ComponentModel
Imports PrivaFen.SecurityLibalary
Imports ICSharpCode.SharpZipLib.Zip


Partial Public Class EvnolorLibalary

    ''' <summary>
    ''' Only its ConnectionString is read here: each write opens a fresh connection from it, so the
    ''' string must be set before any write, but this connection's own open state does not matter.
    ''' </summary>
    Public SQLconn As New SqlConnection

    ''' <summary>
    ''' The row that GetValueFromControls writes into and that TryGetFieldValue reads when no
    ''' sourceRow is given. While it is Nothing, loading skips every control, because
    ''' TryGetFieldValue returns False.
    ''' </summary>
    Dim Dr As DataRow

    ''' <summary>
    ''' Raised when parameterized database operation fails.
    ''' </summary>
    Public Shared Event DatabaseOperationFailed As DatabaseOperationFailedEventHandler
    Private ActiveOBJ As New PrivaFen.SecurityLibalary.FingerPrint
    Private trl As New PrivaFen.TrailLibalary.TrailRegister
    Dim Str As String = ""

    ''' <summary>
    ''' Each thread has its own copy of these three fields, starting as Nothing or 0 on every
    ''' thread.
    ''' </summary>
    <ThreadStatic()>
    Private Shared _ambientConnection As SqlConnection
    <ThreadStatic()>
    Private Shared _ambientKey As String
    <ThreadStatic()>
    Private Shared _ambientDepth As Integer

    ''' <summary>
    ''' Collects every control of the subtree recursively.
    ''' </summary>
    ''' <param name="CtrLis">Control subtree to inspect.</param>
    ''' <param name="ReturnList">Destination list for discovered controls.</param>
    Private Sub CollectAllControls(ByVal CtrLis As Control, ByVal ReturnList As List(Of Control))
        ' Depth-first and parent before children: a panel holding a text box yields [panel, text
        ' box].
        For Each child As Control In CtrLis.Controls
            ReturnList.Add(child)
            If child.HasChildren Then CollectAllControls(child, ReturnList)
        Next
    End Sub

    Private Function GetAllControls(ByVal CtrLis As Control) As List(Of Control)
        Dim Result As New List(Of Control)
        CollectAllControls(CtrLis, Result)
        Return Result
    End Function
    ''' <summary>
    ''' Names are compared ordinally, so "Name" and "name" are separate keys. Controls sharing one
    ''' Name, including unnamed ones under "", land in one list, so one column can feed or fill
    ''' several controls.
    ''' </summary>
    Private Function BuildControlLookup(ByVal ControlList As IEnumerable(Of Control)) As Dictionary(Of String, List(Of Control))
        Dim Lookup As New Dictionary(Of String, List(Of Control))(StringComparer.Ordinal)
        For Each item As Control In ControlList
            Dim Controls As List(Of Control) = Nothing
            If Not Lookup.TryGetValue(item.Name, Controls) Then
                Controls = New List(Of Control)
                Lookup.Add(item.Name, Controls)
            End If
            Controls.Add(item)
        Next
        Return Lookup
    End Function

    ''' <summary>
    ''' Walks the whole tree on every call, so a caller that saves and loads the same container can
    ''' build the lookup once and pass it to both apply routines.
    ''' </summary>
    Private Function GetControlLookup(ByVal Container As Control) As Dictionary(Of String, List(Of Control))
        Return BuildControlLookup(GetAllControls(Container))
    End Function

    ''' <summary>
    ''' Columns with no same-named control keep their value in Dr. When several controls share a
    ''' name, each writes the same column, so the last one in tree order that is not tagged
    ''' SKIP_Save decides the stored value.
    ''' </summary>
    Private Sub ApplyControlValuesToRow(ByVal Columns As DataColumnCollection, ByVal ControlLookup As Dictionary(Of String, List(Of Control)))
        For Each column As DataColumn In Columns
            Dim MatchedControls As List(Of Control) = Nothing
            If ControlLookup.TryGetValue(column.ColumnName, MatchedControls) Then
                For Each item As Control In MatchedControls
                    GetValueFromControls(column, item)
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Passes Nothing as sourceRow, so every control is filled from Dr. Only a failure on the
    ''' column named ErrorFeildName is shown to the user; the others are absorbed inside
    ''' GetValueFromfield.
    ''' </summary>
    Private Sub ApplyFieldValuesToControls(ByVal Columns As DataColumnCollection, ByVal ControlLookup As Dictionary(Of String, List(Of Control)), Optional ByVal ErrorFeildName As String = "")
        For Each column As DataColumn In Columns
            Dim MatchedControls As List(Of Control) = Nothing
            If ControlLookup.TryGetValue(column.ColumnName, MatchedControls) Then
                For Each item As Control In MatchedControls
                    GetValueFromfield(column, item, ErrorFeildName, Nothing)
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reports an unexpected UI/data-layer failure through the failure event and a message box.
    ''' </summary>
    ''' <param name="message">User-facing Arabic message.</param>
    ''' <param name="failure">Original failure.</param>
    ''' <param name="operation">Operation name passed to the failure event.</param>
    ''' <param name="severity">MessageBoxIcon to use.</param>
    Protected Overridable Sub ReportUiFailure(ByVal message As String, ByVal failure As Exception, ByVal operation As String, ByVal severity As MessageBoxIcon)
        ' The event is raised first. FieldFailure swallows handler exceptions, so the message box
        ' still appears even if a handler throws.
        FieldFailure(failure, operation)
        DevExpress.XtraEditors.XtraMessageBox.Show(message, "رسـالة", MessageBoxButtons.OK, severity)
    End Sub


    ''' <summary>
    ''' Parses legacy comma-separated field updates into typed column/value pairs.
    ''' </summary>
    ''' <remarks>Each segment is FieldName = Value. Neither values nor field names may contain commas.</remarks>
    Public Shared Function ParseLegacyFieldValues(ByVal value As String) As List(Of KeyValuePair(Of String, Object))
        ' Example: "Name = Ali, Age = 5," loses its trailing comma, splits into two segments, and
        ' gives ("Name","Ali") and ("Age","5"). The values stay strings.
        If value Is Nothing Then Throw New ArgumentNullException(NameOf(value))
        Dim Result As New List(Of KeyValuePair(Of String, Object))
        If value.Trim = "" Then Return Result
        ' An empty middle segment, as in "a=1,,b=2", has no '=' and so throws below.
        Dim Segments As String() = value.Trim().TrimEnd(","c).Split(","c)
        For Each Segment As String In Segments
            Dim EqualPosition As Integer = Segment.IndexOf("="c)
            ' A result of -1 means there is no '=', and 0 means the name is empty. Only the first
            ' '=' splits, so "A=b=c" gives ("A","b=c").
            If EqualPosition <= 0 Then Throw New FormatException("FIELD_VALUES_AMBIGUOUS_USE_TYPED_VALUES")
            Dim FieldName As String = Segment.Substring(0, EqualPosition).Trim()
            If Not Regex.IsMatch(FieldName, "\A[A-Za-z_][A-Za-z0-9_]*\z") Then Throw New FormatException("FIELD_NAME_INVALID")
            Result.Add(New KeyValuePair(Of String, Object)(FieldName, Segment.Substring(EqualPosition + 1).Trim()))
        Next
        ' Running the pairs through SnapshotFieldValues also rejects repeated names, ignoring
        ' case.
        Return SnapshotFieldValues(Result)
    End Function

    ''' <summary>
    ''' Validates caller-supplied typed values and returns immutable-enough snapshots for async callers.
    ''' </summary>
    ''' <remarks>Byte arrays are cloned so callers cannot race with UI buffers.</remarks>
    Public Shared Function SnapshotFieldValues(ByVal values As IEnumerable(Of KeyValuePair(Of String, Object))) As List(Of KeyValuePair(Of String, Object))
        If values Is Nothing Then Throw New ArgumentNullException(NameOf(values))
        Dim Result As New List(Of KeyValuePair(Of String, Object))
        Dim Seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each item As KeyValuePair(Of String, Object) In values
            ' \A and \z anchor the whole key, so brackets, dots, spaces and a leading digit are
            ' refused. A Nothing key is tested as "" and fails.
            If Not Regex.IsMatch(If(item.Key, ""), "\A[A-Za-z_][A-Za-z0-9_]*\z") Then Throw New ArgumentException("FIELD_NAME_INVALID")
            ' The set ignores case, so "Name" and "NAME" in one call throw.
            If Not Seen.Add(item.Key) Then Throw New ArgumentException("FIELD_NAME_DUPLICATE")
            ' Nothing becomes DBNull so that the DataRow assignment in ApplyFieldValues accepts
            ' it.
            Dim Value As Object = If(item.Value, DBNull.Value)
            ' Cloning a byte array copies every byte, so later changes to the caller's buffer do
            ' not reach the snapshot.
            If TypeOf Value Is Byte() Then Value = CType(Value, Byte()).Clone()
            Result.Add(New KeyValuePair(Of String, Object)(item.Key, Value))
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Applies validated field values to a row by column name.
    ''' </summary>
    ''' <param name="row">Destination row; must belong to the column collection being updated.</param>
    ''' <param name="values">Validated typed value pairs.</param>
    Public Shared Sub ApplyFieldValues(ByVal row As DataRow, ByVal values As IEnumerable(Of KeyValuePair(Of String, Object)))
        If row Is Nothing Then Throw New ArgumentNullException(NameOf(row))
        ' All column checks finish before the first assignment, so a missing or read-only column
        ' throws with the row still unchanged.
        Dim Snapshot As List(Of KeyValuePair(Of String, Object)) = SnapshotFieldValues(values)
        For Each item As KeyValuePair(Of String, Object) In Snapshot
            If Not row.Table.Columns.Contains(item.Key) Then Throw New ArgumentException("FIELD_COLUMN_MISSING")
            If row.Table.Columns(item.Key).ReadOnly Then Throw New ArgumentException("FIELD_COLUMN_READ_ONLY")
        Next
        For Each item As KeyValuePair(Of String, Object) In Snapshot
            row(item.Key) = item.Value
        Next
    End Sub

    ''' <summary>
    ''' Accepts "Table" or "schema.Table". Example: " dbo . [Items] " becomes "[dbo].[Items]".
    ''' Brackets at each part's ends are stripped and then put back, and a name with a space or dot
    ''' inside still fails the pattern.
    ''' </summary>
    Private Shared Function FieldTableIdentifier(ByVal value As String) As String
        If value Is Nothing Then Throw New ArgumentNullException(NameOf(value))
        Dim Parts As String() = value.Split("."c)
        If Parts.Length > 2 Then Throw New ArgumentException("FIELD_TABLE_INVALID")
        Dim Escaped As New List(Of String)
        For Each Part As String In Parts
            Dim Name As String = Part.Trim().Trim("["c, "]"c)
            If Not Regex.IsMatch(Name, "\A[A-Za-z_][A-Za-z0-9_]*\z") Then Throw New ArgumentException("FIELD_TABLE_INVALID")
            Escaped.Add("[" & Name & "]")
        Next
        Return String.Join(".", Escaped)
    End Function

    Private Shared Function FieldCriteriaValue(ByVal value As String, ByVal isString As Boolean) As Object
        If isString Then Return value
        ' Parsed with the current culture's number rules, so under en-US "1,000" gives 1000. Text
        ' that does not parse throws a FormatException, which the public callers catch and report.
        Return Decimal.Parse(value, Globalization.CultureInfo.CurrentCulture)
    End Function

    ''' <summary>
    ''' Raising a Shared event with no handlers does nothing. The message is returned so callers can
    ''' hand it back as their result string.
    ''' </summary>
    Private Shared Function FieldFailure(ByVal ex As Exception, ByVal operation As String) As String
        Try
            RaiseEvent DatabaseOperationFailed(ex, operation)
        Catch
        End Try
        Return ex.Message
    End Function


    Public Function AddNewRow(ByVal TableName As String, ByVal values As IEnumerable(Of KeyValuePair(Of String, Object))) As String
        ' An Insert needs no predicate or criterion; only the table's column layout is fetched.
        Return SaveTypedFieldValues(TableName, "", Nothing, values, "Insert", 0)
    End Function

    Public Function AddNewRow(ByVal TableName As String, ByVal CriteriaName As String, ByVal CriteriaValue As String, ByVal values As IEnumerable(Of KeyValuePair(Of String, Object)), Optional ByVal Criteria_IS_String As Boolean = False) As String
        Try
            Return SaveTypedFieldValues(TableName, FieldTableIdentifier(CriteriaName) & "=@criterion", FieldCriteriaValue(CriteriaValue, Criteria_IS_String), values, "InsertIfMissing", 0)
        Catch ex As Exception
            Return FieldFailure(ex, "InsertIfMissing")
        End Try
    End Function

    ''' <summary>
    ''' RowsIndex picks which matched row is changed, counted in the order the SELECT returns them.
    ''' An index outside the matches returns the "not found" text.
    ''' </summary>
    Public Function UpdateRow(ByVal TableName As String, ByVal CriteriaName As String, ByVal CriteriaValue As String, ByVal values As IEnumerable(Of KeyValuePair(Of String, Object)), Optional ByVal Criteria_IS_String As Boolean = False, Optional ByVal RowsIndex As Integer = 0) As String
        Try
            Return SaveTypedFieldValues(TableName, FieldTableIdentifier(CriteriaName) & "=@criterion", FieldCriteriaValue(CriteriaValue, Criteria_IS_String), values, "Update", RowsIndex)
        Catch ex As Exception
            Return FieldFailure(ex, "Update")
        End Try
    End Function

    ''' <summary>
    ''' Deletes every matching row and inserts the new one, both inside the same transaction.
    ''' </summary>
    Public Function AddNewRowByDelete(ByVal TableName As String, ByVal CriteriaName As String, ByVal CriteriaValue As String, ByVal values As IEnumerable(Of KeyValuePair(Of String, Object)), Optional ByVal Criteria_IS_String As Boolean = False) As String
        Try
            Return SaveTypedFieldValues(TableName, FieldTableIdentifier(CriteriaName) & "=@criterion", FieldCriteriaValue(CriteriaValue, Criteria_IS_String), values, "Replace", 0)
        Catch ex As Exception
            Return FieldFailure(ex, "Replace")
        End Try
    End Function

    Public Function AddNewRowByDelete(ByVal TableName As String, ByVal CriteriaQuery As String, ByVal values As IEnumerable(Of KeyValuePair(Of String, Object))) As String
        Return SaveTypedFieldValues(TableName, CriteriaQuery, Nothing, values, "Replace", 0)
    End Function

    Private Function SaveTypedFieldValues(ByVal tableName As String, ByVal predicate As String, ByVal criterion As Object, ByVal values As IEnumerable(Of KeyValuePair(Of String, Object)), ByVal operation As String, ByVal rowIndex As Integer) As String
        Try
            Dim FieldValues As List(Of KeyValuePair(Of String, Object)) = SnapshotFieldValues(values)
            Dim Table As String = FieldTableIdentifier(tableName)
            ' Every mode except Insert needs a predicate, because the SELECT and DELETE below are
            ' built from it.
            If operation <> "Insert" AndAlso String.IsNullOrWhiteSpace(predicate) Then Throw New ArgumentException("FIELD_CRITERIA_REQUIRED")
            Using Connection As New SqlConnection(SQLconn.ConnectionString)
                Connection.Open()
                ' Serializable isolation, together with UPDLOCK and HOLDLOCK, keeps the matched
                ' key range locked until commit. Another session therefore cannot add a matching
                ' row between the existence check and the insert.
                Using Transaction As SqlTransaction = Connection.BeginTransaction(IsolationLevel.Serializable)
                    Try
                        ' TOP(0) returns no rows, only the column layout that the adapter and
                        ' command builder need.
                        Dim SelectSql As String = If(operation = "Insert", "SELECT TOP(0) * FROM " & Table, "SELECT * FROM " & Table & " WITH (UPDLOCK,HOLDLOCK) WHERE " & predicate)
                        Using SelectCmd As New SqlCommand(SelectSql, Connection, Transaction)
                            Using DataAdapter As New SqlDataAdapter(SelectCmd)
                                Using Data As New DataTable
                                    If criterion IsNot Nothing Then SelectCmd.Parameters.AddWithValue("@criterion", criterion)
                                    DataAdapter.Fill(Data)
                                    ' Returning inside the Using disposes the uncommitted
                                    ' transaction, and SqlTransaction rolls back on dispose.
                                    If operation = "InsertIfMissing" AndAlso Data.Rows.Count > 0 Then Return "عذراً... هذا السجل موجود مسبقا"
                                    If operation = "Update" AndAlso (rowIndex < 0 OrElse rowIndex >= Data.Rows.Count) Then Return "عذراً... هذا السجل غير موجود"
                                    Dim Target As DataRow
                                    If operation = "Update" Then
                                        Target = Data.Rows(rowIndex)
                                    Else
                                        ' Clear drops the fetched rows from the table without
                                        ' marking them deleted, so Update sends only the new row.
                                        Data.Clear()
                                        Target = Data.NewRow()
                                    End If
                                    ApplyFieldValues(Target, FieldValues)
                                    ' The row is added after its values are set, so it goes to the
                                    ' database as an Added row carrying those values.
                                    If operation <> "Update" Then Data.Rows.Add(Target)
                                    If operation = "Replace" Then
                                        ' The delete runs before the adapter's insert, so Replace
                                        ' never has old and new rows together in the table.
                                        Using DeleteCmd As New SqlCommand("DELETE FROM " & Table & " WHERE " & predicate, Connection, Transaction)
                                            If criterion IsNot Nothing Then DeleteCmd.Parameters.AddWithValue("@criterion", criterion)
                                            DeleteCmd.ExecuteNonQuery()
                                        End Using
                                    End If
                                    ' The builder derives INSERT and UPDATE statements from
                                    ' SelectCmd's column layout; updating an existing row needs a
                                    ' primary key or unique column in the result.
                                    Using builder As New SqlCommandBuilder(DataAdapter)
                                        DataAdapter.Update(Data)
                                    End Using
                                End Using
                            End Using
                        End Using
                        Transaction.Commit()
                        ' An empty string is the success result that every public write method
                        ' passes back.
                        Return ""
                    Catch
                        ' A failing rollback is ignored so that the original exception is the one
                        ' rethrown.
                        Try : Transaction.Rollback() : Catch : End Try
                        Throw
                    End Try
                End Using
            End Using
        Catch ex As Exception
            Return FieldFailure(ex, operation)
        End Try
    End Function

    Private Sub UpdatePendingRows(ByVal Adp As SqlDataAdapter, ByVal PendingRows As List(Of DataRow), ByRef CmdBuild As SqlCommandBuilder)

        ' With no pending rows, CmdBuild keeps its previous value and nothing is sent. Otherwise
        ' only the listed rows are updated. CmdBuild is ByRef so the caller holds the builder.
        If PendingRows.Count > 0 Then
            CmdBuild = New SqlCommandBuilder(Adp)
            Adp.Update(PendingRows.ToArray)
        End If

    End Sub

    ''' <summary>
    ''' Pairs each grid column whose DataPropertyName equals a DataColumn name and keeps the grid
    ''' column's Name, because cells are looked up by that Name below.
    ''' </summary>
    Private Function BuildDataGridViewColumnMap(ByVal GridView As DataGridView, ByVal Columns As DataColumnCollection) As List(Of DataGridViewColumnMapItem)
        Dim Result As New List(Of DataGridViewColumnMapItem)
        For i As Integer = 0 To GridView.Columns.Count - 1
            Dim Datapropertyname As String = GridView.Columns(i).DataPropertyName
            For Each column As DataColumn In Columns
                Dim CeldText As String = column.ColumnName
                If Datapropertyname = CeldText Then
                    Result.Add(New DataGridViewColumnMapItem(column, GridView.Columns(i).Name))
                End If
            Next
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Same pairing for a DevExpress view, keyed on FieldName. It keeps the GridColumn object
    ''' because GetRowCellValue takes it directly.
    ''' </summary>
    Private Function BuildDxGridViewColumnMap(ByVal GridView As GridView, ByVal Columns As DataColumnCollection) As List(Of DxGridViewColumnMapItem)
        Dim Result As New List(Of DxGridViewColumnMapItem)
        For i As Integer = 0 To GridView.Columns.Count - 1
            Dim Col As DevExpress.XtraGrid.Columns.GridColumn = GridView.Columns(i)
            Dim Fieldname As String = Col.FieldName
            For Each column As DataColumn In Columns
                Dim CeldText As String = column.ColumnName
                If Fieldname = CeldText Then
                    Result.Add(New DxGridViewColumnMapItem(column, Col))
                End If
            Next
        Next
        Return Result
    End Function

    Private Sub ApplyDataGridViewRowValues(ByVal Dr As DataRow, ByVal GridView As DataGridView, ByVal GridRow As Integer, ByVal ColumnMap As List(Of DataGridViewColumnMapItem))
        For Each item As DataGridViewColumnMapItem In ColumnMap
            Dim ValueObject As Object = GridView.Rows(GridRow).Cells(item.CellName).Value
            ' The Dr parameter hides the field of that name. SetField stores DBNull when the cell
            ' value is Nothing.
            Dr.SetField(Of Object)(item.Column.ColumnName, ValueObject)
        Next
    End Sub

    Private Sub ApplyDxGridViewRowValues(ByVal Dr As DataRow, ByVal GridView As GridView, ByVal GridRow As Integer, ByVal ColumnMap As List(Of DxGridViewColumnMapItem), Optional ByVal SkipNothingDisplayText As Boolean = False)
        For Each item As DxGridViewColumnMapItem In ColumnMap
            Dim ValueObject As Object = GridView.GetRowCellValue(GridRow, item.GridColumn)
            ' When set, an empty cell (Nothing, DBNull or "" text) leaves the row's existing value
            ' in place instead of overwriting it.
            If SkipNothingDisplayText Then
                If Not IsNothing(ValueObject) AndAlso Not IsDBNull(ValueObject) AndAlso ValueObject.ToString() <> "" Then Dr.SetField(item.Column.ColumnName, ValueObject)
            Else
                Dr.SetField(item.Column.ColumnName, ValueObject)
            End If
        Next
    End Sub


    Private Function TryGetFieldValue(ByVal Column As DataColumn, ByRef FieldValue As Object, Optional ByVal sourceRow As DataRow = Nothing) As Boolean
        Try
            ' sourceRow wins over Dr. A missing column or a Nothing row throws, the method returns
            ' False, and the caller skips that control.
            FieldValue = (If(sourceRow, Dr))(Column.ColumnName)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    Private Function TryGetControlTagText(ByVal item As Control, ByRef TagText As String) As Boolean
        Dim TagValue As Object = Nothing
        Try
            TagValue = item.Tag
        Catch ex As Exception
            Return False
        End Try
        ' A Nothing or DBNull Tag is replaced by "" on the control itself, so later tag
        ' comparisons see "". Any other Tag is read through ToString.
        If IsDBNull(TagValue) OrElse IsNothing(TagValue) Then
            Try
                item.Tag = ""
            Catch ex As Exception
                Return False
            End Try
            TagValue = ""
        End If
        Try
            TagText = TagValue.ToString()
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Stores image encoding failures as a safe null value instead of crashing long-lived DevExpress panels.
    ''' </summary>
    ''' <remarks>Callers must check the returned array before inserting SQL parameters.</remarks>
    Public Function EncyrptImge(ByVal image_ As Object) As Byte()
        ' image_ is late-bound, so .Image works for both PictureBox and PictureEdit. The result is
        ' always JPEG whatever the source format. Nothing comes back for other control types or an
        ' empty picture, and GetValueFromControls then stores DBNull.
        Try
            If TypeOf image_ Is PictureBox Or TypeOf image_ Is PictureEdit Then
                If IsNothing(image_.Image) Then
                    Return Nothing
                Else
                    Dim Decryption_Bytes() As Byte = Nothing
                    Dim MS As New MemoryStream
                    image_.Image.Save(MS, System.Drawing.Imaging.ImageFormat.Jpeg)
                    Decryption_Bytes = MS.ToArray
                    MS.Close()
                    Return Decryption_Bytes
                End If
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ReportUiFailure("تعذر تجهيز الصورة. اختر صورة أخرى أو تواصل مع الدعم.", ex, "Image.Encode", MessageBoxIcon.Exclamation)
            Return Nothing
        End Try
    End Function

    Public Function DecyrptImge(ByVal image_() As Byte) As Drawing.Image

        ' Nothing yields no image, which the load side uses to clear a picture for a DBNull
        ' column.
        If IsDBNull(image_) OrElse image_ Is Nothing Then
            Return Nothing
        Else
            Dim Decryption_Bytes() As Byte = Nothing
            Decryption_Bytes = image_
            Dim MS As New MemoryStream(Decryption_Bytes)
            Dim mimg As Image
            ' Copying into a new Bitmap lets the returned image outlive the stream. Bytes that are
            ' not an image throw here, and GetValueFromfield catches that.
            Using Src As Image = Image.FromStream(MS)
                mimg = New Bitmap(Src)
            End Using
            MS.Close()
            Return mimg
        End If

    End Function

    Public Sub ClearGridView(ByVal DataGridView As System.Windows.Forms.DataGridView, Optional ByVal Index As Integer = 1)
        Try
            If Index < 0 Then Exit Sub
            ' Keeps the first Index rows; the default of 1 keeps row 0. Example: 5 rows including
            ' the new-row placeholder and Index 1 removes rows 1 to 3, then stops at 2 rows,
            ' because the placeholder cannot be removed. A negative Index leaves the grid
            ' untouched.
            While DataGridView.Rows.Count > Index
                If DataGridView.AllowUserToAddRows AndAlso DataGridView.Rows.Count = Index + 1 AndAlso DataGridView.Rows(Index).IsNewRow Then Exit While
                DataGridView.Rows.RemoveAt(Index)
            End While
        Catch ex As Exception
            ReportUiFailure("تعذر مسح صفوف الجدول.", ex, "Grid.Clear", MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Public Sub ClearGridView(ByVal GridView As DevExpress.XtraGrid.Views.Grid.GridView, Optional ByVal Index As Integer = 1)
        Try
            If Index < 0 Then Exit Sub
            ' Deletes the row at handle Index repeatedly until at most Index rows remain, so the
            ' first Index rows are kept.
            While GridView.RowCount > Index
                GridView.DeleteRow(Index)
            End While
        Catch ex As Exception
            ReportUiFailure("تعذر مسح صفوف الجدول.", ex, "Grid.Clear", MessageBoxIcon.Exclamation)
        End Try
    End Sub


End Class
