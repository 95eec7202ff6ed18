' Opens the shared SQL Server connection and inserts rows built from form controls, dictionary
' entries or grid rows. NetWorkConnection sets up SQLconn. The methods that write rows open their
' own connection from SQLconn's connection string, so that string must already be set. Each write
' method reads the target table's columns with a SELECT, fills new rows in a DataTable, and sends
' them through the adapter using an INSERT derived by SqlCommandBuilder. The AddNewRowByDelete
' methods first delete the matching rows in the same transaction, so the delete and the inserts
' commit together or not at all. Write methods return an empty string on success and a message
' otherwise.
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class EvnolorLibalary

    ''' <summary>
    ''' The connection string is built by plain concatenation as Server,port with the TCP network
    ''' library, a 30-second connect timeout and pooling, and then SQLconn is opened. On failure, if
    ''' SQLconn is still closed, LocalConnection is tried against the local server "." with the same
    ''' database and credentials, but the first error's message is still returned.
    ''' </summary>
    Public Function NetWorkConnection(ByVal Server As String, ByVal AccessPort As Integer, ByVal DatabaseName As String, ByVal UserID As String, ByVal UserPassword As String, Optional ByVal SkipActive As Boolean = False) As String
        Try
            SQLconn.ConnectionString = "server=" & Server & "," & AccessPort & ";Network Library=DBMSSOCN;Initial Catalog=" & DatabaseName & ";User ID=" & UserID & ";Password=" & UserPassword & ";  Connect Timeout=30;Pooling=true;Persist Security Info=True;ApplicationIntent=ReadWrite;"
            SQLconn.Open()
            ' Exit Function leaves the return value at its default, Nothing, so callers read
            ' Nothing as success and any text as a failure.
            Exit Function
        Catch ex As Exception
            If SQLconn.State = ConnectionState.Closed Then
                LocalConnection(".", DatabaseName, UserID, UserPassword, False)
            End If
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Parses the legacy Field_and_Value text with ParseLegacyFieldValues and forwards it to the
    ''' overload that takes parsed values. Any exception is turned into a returned string by
    ''' FieldFailure, tagged with the operation name.
    ''' </summary>
    Public Function AddNewRow(ByVal TableName As String, ByVal Field_and_Value As String) As String
        Try
            Return AddNewRow(TableName, ParseLegacyFieldValues(Field_and_Value))
        Catch ex As Exception
            Return FieldFailure(ex, "AddNewRow")
        End Try
    End Function

    ''' <summary>
    ''' Same forwarding for the criteria-based form; Criteria_IS_String is passed through unchanged.
    ''' </summary>
    Public Function AddNewRow(ByVal TableName As String, ByVal CriteriaName As String, ByVal CriteriaValue As String, ByVal Field_and_Value As String, Optional ByVal Criteria_IS_String As Boolean = False) As String
        Try
            Return AddNewRow(TableName, CriteriaName, CriteriaValue, ParseLegacyFieldValues(Field_and_Value), Criteria_IS_String)
        Catch ex As Exception
            Return FieldFailure(ex, "AddNewRow")
        End Try
    End Function

    ''' <summary>
    ''' Replaces the rows where CriteriaName equals CriteriaValue, further narrowed by SQLCondition.
    ''' The replacement is either one row built from Container's controls or one row per entry of
    ''' GridView.
    ''' </summary>
    Public Function AddNewRowByDelete(ByVal TableName As String, ByVal CriteriaName As String, ByVal CriteriaValue As String, ByVal SQLCondition As String, ByVal Container As Control, Optional ByVal Criteria_IS_String As Boolean = False, Optional ByVal Table_IS_DGV As Boolean = False, Optional ByVal GridView As Object = Nothing) As String

        Dim SQLstr As String = ""
        Dim DA As New SqlDataAdapter
        Dim DT As New DataTable
        Dim ControlLookup As Dictionary(Of String, List(Of Control)) = Nothing
        Dim PendingRows As New List(Of DataRow)
        Dim WinGridMap As List(Of DataGridViewColumnMapItem) = Nothing
        Dim DevGridMap As List(Of DxGridViewColumnMapItem) = Nothing
        ' The transaction runs on a separate connection, and SQLconn supplies only its connection
        ' string. Open and BeginTransaction sit outside the Try, so a failure there reaches the
        ' caller as an exception rather than as a returned message.
        Dim IscNlocal As New SqlConnection(SQLconn.ConnectionString)
        If IscNlocal.State = ConnectionState.Closed Then IscNlocal.Open()
        Dim Cmdlocal As New SqlCommand
        Dim Trs As SqlTransaction = IscNlocal.BeginTransaction()
        Dim Cmdb As New SqlCommandBuilder
        Try
            If IscNlocal.State = ConnectionState.Closed Then IscNlocal.Open()

            ' SQLCondition is appended as raw SQL after the parameter, so it must begin with its
            ' own operator. CriteriaName InvoiceID and SQLCondition AND LineNo > 0 give SELECT *
            ' FROM Lines WHERE InvoiceID = @CriteriaValue AND LineNo > 0. The filled rows stay
            ' Unchanged, so the later Update sends only the rows added afterwards.
            SQLstr = "SELECT * FROM " & TableName & " WHERE " & CriteriaName & " = @CriteriaValue " & SQLCondition
            Cmdlocal = New SqlCommand(SQLstr, IscNlocal)
            Cmdlocal.Transaction = Trs
            ' CriteriaParameterValue sends a Decimal unless Criteria_IS_String is set, so numeric
            ' key columns are compared as numbers.
            Cmdlocal.Parameters.AddWithValue("@CriteriaValue", CriteriaParameterValue(CriteriaValue, Criteria_IS_String))
            DA = New SqlDataAdapter(Cmdlocal)
            DT = New DataTable
            DA.Fill(DT)
            ' The DELETE repeats the SELECT's filter in the same transaction, before any insert.
            ' The parameter is added afresh because this is a new command with its own parameter
            ' collection.
            SQLstr = "DELETE FROM " & TableName & " WHERE " & CriteriaName & " = @CriteriaValue " & SQLCondition
            Cmdlocal = New SqlCommand(SQLstr, IscNlocal)
            Cmdlocal.Transaction = Trs
            Cmdlocal.Parameters.AddWithValue("@CriteriaValue", CriteriaParameterValue(CriteriaValue, Criteria_IS_String))
            Cmdlocal.ExecuteNonQuery()
            ' Form mode builds one new row. Dr, a class-level field, points at it while
            ' ApplyControlValuesToRow is given the columns and the name lookup for Container.
            If Table_IS_DGV = False Then
                Dr = DT.NewRow
                If ControlLookup Is Nothing Then ControlLookup = GetControlLookup(Container)
                ApplyControlValuesToRow(DT.Columns, ControlLookup)
                DT.Rows.Add(Dr)
                ' The builder attaches to the adapter and derives the INSERT from the single-table
                ' SELECT, so it must exist before Update runs.
                Cmdb = New SqlCommandBuilder(DA)
                DA.Update(DT)
            Else
                If Table_IS_DGV = True Then
                    ' The column map is built once and reused for every row. The trailing
                    ' placeholder row of an editable DataGridView is skipped.
                    If TypeOf GridView Is DataGridView Then
                        WinGridMap = BuildDataGridViewColumnMap(CType(GridView, DataGridView), DT.Columns)
                        For i As Integer = 0 To GridView.Rows.Count - 1
                            If GridView.Rows(i).IsNewRow Then Continue For
                            Dr = DT.NewRow
                            ApplyDataGridViewRowValues(Dr, CType(GridView, DataGridView), i, WinGridMap)
                            ' If any column is still DBNull after the grid cells are copied,
                            ' control values from Container are applied while Dr points at this
                            ' row. The control lookup is built on first need and reused for later
                            ' rows.
                            Dim HasNullValue As Boolean = False
                            For j As Integer = 0 To Dr.ItemArray.Length - 1
                                If Dr.IsNull(j) Then
                                    HasNullValue = True
                                    Exit For
                                End If
                            Next
                            If HasNullValue Then
                                If ControlLookup Is Nothing Then ControlLookup = GetControlLookup(Container)
                                ApplyControlValuesToRow(DT.Columns, ControlLookup)
                            End If
                            DT.Rows.Add(Dr)
                            PendingRows.Add(Dr)
                        Next
                        ' All grid rows are collected first and then handed to UpdatePendingRows
                        ' together with the adapter.
                        UpdatePendingRows(DA, PendingRows, Cmdb)
                    ElseIf TypeOf GridView Is DevExpress.XtraGrid.Views.Grid.GridView Then
                        ' The DevExpress path mirrors the DataGridView one, but it walks RowCount
                        ' with no IsNewRow check.
                        DevGridMap = BuildDxGridViewColumnMap(CType(GridView, DevExpress.XtraGrid.Views.Grid.GridView), DT.Columns)
                        For i As Integer = 0 To GridView.RowCount - 1
                            Dr = DT.NewRow
                            ApplyDxGridViewRowValues(Dr, CType(GridView, DevExpress.XtraGrid.Views.Grid.GridView), i, DevGridMap, True)
                            Dim HasNullValue As Boolean = False
                            For j As Integer = 0 To Dr.ItemArray.Length - 1
                                If Dr.IsNull(j) Then
                                    HasNullValue = True
                                    Exit For
                                End If
                            Next
                            If HasNullValue Then
                                If ControlLookup Is Nothing Then ControlLookup = GetControlLookup(Container)
                                ApplyControlValuesToRow(DT.Columns, ControlLookup)
                            End If
                            DT.Rows.Add(Dr)
                            PendingRows.Add(Dr)
                        Next
                        UpdatePendingRows(DA, PendingRows, Cmdb)
                    End If
                End If
            End If
            ' Reached only when every step succeeded. If Table_IS_DGV is True but GridView is
            ' neither grid type, nothing is inserted, yet the delete is still committed. After any
            ' exception, no commit happens, so the deleted rows stay in the table.
            Trs.Commit()
            Return ""
        Catch ex As Exception
            If IscNlocal.State = ConnectionState.Open Then IscNlocal.Close()
            Try : Trs.Rollback() : Catch : End Try
            Return ex.Message
        Finally
            IscNlocal.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' When Criteria_IS_String is set, the text is returned as is, with null becoming an empty
    ''' string. Otherwise the trimmed text is parsed as a Decimal under the invariant culture: " 42
    ''' " becomes 42D, "12.5" becomes 12.5D, and text that does not parse, such as abc, is sent as a
    ''' string.
    ''' </summary>
    Private Shared Function CriteriaParameterValue(ByVal CriteriaValue As String, ByVal Criteria_IS_String As Boolean) As Object
        If Criteria_IS_String Then Return If(CriteriaValue, "")
        Dim Number As Decimal
        If Decimal.TryParse(If(CriteriaValue, "").Trim(), System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, Number) Then
            Return Number
        End If
        Return If(CriteriaValue, "")
    End Function

    ''' <summary>
    ''' Parses Field_and_Value and forwards it to the overload that takes parsed values, mapping any
    ''' exception through FieldFailure.
    ''' </summary>
    Public Function AddNewRowByDelete(ByVal TableName As String, ByVal CriteriaName As String, ByVal CriteriaValue As String, ByVal Field_and_Value As String, Optional ByVal Criteria_IS_String As Boolean = False) As String
        Try
            Return AddNewRowByDelete(TableName, CriteriaName, CriteriaValue, ParseLegacyFieldValues(Field_and_Value), Criteria_IS_String)
        Catch ex As Exception
            Return FieldFailure(ex, "AddNewRowByDelete")
        End Try
    End Function

    ''' <summary>
    ''' Same replace-by-delete flow as the CriteriaName overload, but the whole WHERE clause is raw
    ''' text with no parameter. CriteriaQuery InvoiceID = 7 gives SELECT * FROM Lines WHERE
    ''' InvoiceID = 7 and a DELETE with the same filter.
    ''' </summary>
    Public Function AddNewRowByDelete(ByVal TableName As String, ByVal CriteriaQuery As String, ByVal Container As Control, Optional ByVal Table_IS_DGV As Boolean = False, Optional ByVal GridView As Object = Nothing) As String

        Dim SQLstr As String = ""
        Dim DA As New SqlDataAdapter
        Dim DT As New DataTable
        Dim ControlLookup As Dictionary(Of String, List(Of Control)) = Nothing
        Dim PendingRows As New List(Of DataRow)
        Dim WinGridMap As List(Of DataGridViewColumnMapItem) = Nothing
        Dim DevGridMap As List(Of DxGridViewColumnMapItem) = Nothing
        Dim IscNlocal As New SqlConnection(SQLconn.ConnectionString)
        If IscNlocal.State = ConnectionState.Closed Then IscNlocal.Open()
        Dim Cmdlocal As New SqlCommand
        Dim Trs As SqlTransaction = IscNlocal.BeginTransaction()
        Dim Cmdb As New SqlCommandBuilder
        Try
            If IscNlocal.State = ConnectionState.Closed Then IscNlocal.Open()

            SQLstr = "SELECT * FROM " & TableName & " WHERE " & CriteriaQuery

            Cmdlocal = New SqlCommand(SQLstr, IscNlocal)
            Cmdlocal.Transaction = Trs
            DA = New SqlDataAdapter(Cmdlocal)
            DT = New DataTable
            DA.Fill(DT)
            ' An empty CriteriaQuery leaves a bare WHERE, which fails in the SELECT before
            ' anything is deleted.
            SQLstr = "DELETE FROM " & TableName & " WHERE " & CriteriaQuery
            Cmdlocal = New SqlCommand(SQLstr, IscNlocal)
            Cmdlocal.Transaction = Trs
            Cmdlocal.ExecuteNonQuery()
            If Table_IS_DGV = False Then
                Dr = DT.NewRow
                If ControlLookup Is Nothing Then ControlLookup = GetControlLookup(Container)
                ApplyControlValuesToRow(DT.Columns, ControlLookup)
                DT.Rows.Add(Dr)
                Cmdb = New SqlCommandBuilder(DA)
                DA.Update(DT)
            Else
                If Table_IS_DGV = True Then
                    If TypeOf GridView Is DataGridView Then
                        WinGridMap = BuildDataGridViewColumnMap(CType(GridView, DataGridView), DT.Columns)
                        For i As Integer = 0 To GridView.Rows.Count - 1
                            If GridView.Rows(i).IsNewRow Then Continue For
                            Dr = DT.NewRow
                            ApplyDataGridViewRowValues(Dr, CType(GridView, DataGridView), i, WinGridMap)
                            Dim HasNullValue As Boolean = False
                            For j As Integer = 0 To Dr.ItemArray.Length - 1
                                If Dr.IsNull(j) Then
                                    HasNullValue = True
                                    Exit For
                                End If
                            Next
                            If HasNullValue Then
                                If ControlLookup Is Nothing Then ControlLookup = GetControlLookup(Container)
                                ApplyControlValuesToRow(DT.Columns, ControlLookup)
                            End If
                            DT.Rows.Add(Dr)
                            PendingRows.Add(Dr)
                        Next
                        UpdatePendingRows(DA, PendingRows, Cmdb)
                    ElseIf TypeOf GridView Is DevExpress.XtraGrid.Views.Grid.GridView Then
                        DevGridMap = BuildDxGridViewColumnMap(CType(GridView, DevExpress.XtraGrid.Views.Grid.GridView), DT.Columns)
                        For i As Integer = 0 To GridView.RowCount - 1
                            Dr = DT.NewRow
                            ApplyDxGridViewRowValues(Dr, CType(GridView, DevExpress.XtraGrid.Views.Grid.GridView), i, DevGridMap, True)
                            Dim HasNullValue As Boolean = False
                            For j As Integer = 0 To Dr.ItemArray.Length - 1
                                If Dr.IsNull(j) Then
                                    HasNullValue = True
                                    Exit For
                                End If
                            Next
                            If HasNullValue Then
                                If ControlLookup Is Nothing Then ControlLookup = GetControlLookup(Container)
                                ApplyControlValuesToRow(DT.Columns, ControlLookup)
                            End If
                            DT.Rows.Add(Dr)
                            PendingRows.Add(Dr)
                        Next
                        UpdatePendingRows(DA, PendingRows, Cmdb)
                    End If
                End If
            End If
            Trs.Commit()
            Return ""
        Catch ex As Exception
            If IscNlocal.State = ConnectionState.Open Then IscNlocal.Close()
            Try : Trs.Rollback() : Catch : End Try
            Return ex.Message
        Finally
            IscNlocal.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Forwards the parsed values to the three-argument overload together with the raw criteria
    ''' text.
    ''' </summary>
    Public Function AddNewRowByDelete(ByVal TableName As String, ByVal CriteriaQuery As String, ByVal Field_and_Value As String) As String
        Try
            Return AddNewRowByDelete(TableName, CriteriaQuery, ParseLegacyFieldValues(Field_and_Value))
        Catch ex As Exception
            Return FieldFailure(ex, "AddNewRowByDelete")
        End Try
    End Function

    ''' <summary>
    ''' Inserts into TableName without deleting anything, all inside one transaction. Values come
    ''' from Container, read either as a dictionary or as controls, or from every row of GridView.
    ''' </summary>
    Public Function AddNewRowByTableName(ByVal TableName As String, ByVal Container As Control, Optional ByVal Table_IS_DGV As Boolean = False, Optional ByVal GridView As Object = Nothing) As String
        ' TOP(0) returns only the column schema, so DT starts empty and every row added to it
        ' becomes an INSERT.
        Dim SQLstr As String = "SELECT TOP(0) * FROM " & TableName
        Dim DA As New SqlDataAdapter
        Dim DT As New DataTable
        Dim CMD As New SqlCommand
        Dim PendingRows As New List(Of DataRow)
        Dim WinGridMap As List(Of DataGridViewColumnMapItem) = Nothing
        Dim DevGridMap As List(Of DxGridViewColumnMapItem) = Nothing
        Dim IscNlocal As New SqlConnection(SQLconn.ConnectionString)
        If IscNlocal.State = ConnectionState.Closed Then IscNlocal.Open()

        If IscNlocal.State = ConnectionState.Closed Then IscNlocal.Open()
        Dim Trs As SqlTransaction = IscNlocal.BeginTransaction()
        Dim Cmdb As New SqlCommandBuilder
        Try
            If Table_IS_DGV = False Then
                CMD = New SqlCommand(SQLstr, IscNlocal)
                CMD.Transaction = Trs
                DA = New SqlDataAdapter(CMD)
                DT = New DataTable
                DA.Fill(DT)
                Dr = DT.NewRow
                ' When Container also implements IDictionary, each column whose name is a key
                ' takes that entry's Value property, read late-bound with CallByName. Nothing or
                ' DBNull becomes DBNull. An entry without a Value property throws and ends in the
                ' Catch with nothing committed. Columns without a key keep the DataTable default.
                Dim DictionaryContainer = TryCast(Container, IDictionary)
                If DictionaryContainer IsNot Nothing Then
                    For Each Column As DataColumn In DT.Columns
                        If DictionaryContainer.Contains(Column.ColumnName) Then
                            Try
                                Dim preEl As Object = DictionaryContainer.Item(Column.ColumnName)
                                Dim Value As Object = CallByName(preEl, "Value", CallType.Get)
                                Dr.Item(Column.ColumnName) = If(Value IsNot Nothing AndAlso Not IsDBNull(Value), Value, DBNull.Value)
                            Catch ex As Exception
                                Throw
                            End Try
                        End If
                    Next
                Else
                    ' Otherwise the values come from controls in Container through the name
                    ' lookup, with Dr pointing at the new row.
                    Dim ControlLookup As Dictionary(Of String, List(Of Control)) = GetControlLookup(Container)
                    ApplyControlValuesToRow(DT.Columns, ControlLookup)
                End If
                DT.Rows.Add(Dr)
                Cmdb = New SqlCommandBuilder(DA)
                DA.Update(DT)
            Else
                If Table_IS_DGV = True Then
                    ' Grid mode here copies only grid values: there is no fallback to Container
                    ' for null cells. The DevExpress call also passes False, where the
                    ' delete-based methods pass True.
                    CMD = New SqlCommand(SQLstr, IscNlocal)
                    DT = New DataTable
                    CMD.Transaction = Trs
                    DA = New SqlDataAdapter(CMD)
                    DA.Fill(DT)
                    If TypeOf GridView Is DataGridView Then
                        WinGridMap = BuildDataGridViewColumnMap(CType(GridView, DataGridView), DT.Columns)
                        For i As Integer = 0 To GridView.Rows.Count - 1
                            If GridView.Rows(i).IsNewRow Then Continue For
                            Dr = DT.NewRow
                            ApplyDataGridViewRowValues(Dr, CType(GridView, DataGridView), i, WinGridMap)
                            DT.Rows.Add(Dr)
                            PendingRows.Add(Dr)
                        Next
                        UpdatePendingRows(DA, PendingRows, Cmdb)
                    ElseIf TypeOf GridView Is DevExpress.XtraGrid.Views.Grid.GridView Then
                        DevGridMap = BuildDxGridViewColumnMap(CType(GridView, DevExpress.XtraGrid.Views.Grid.GridView), DT.Columns)
                        For i As Integer = 0 To GridView.RowCount - 1
                            Dr = DT.NewRow
                            ApplyDxGridViewRowValues(Dr, CType(GridView, DevExpress.XtraGrid.Views.Grid.GridView), i, DevGridMap, False)
                            DT.Rows.Add(Dr)
                            PendingRows.Add(Dr)
                        Next
                        UpdatePendingRows(DA, PendingRows, Cmdb)
                    End If
                End If
            End If

            ' If GridView is neither grid type, the transaction commits with no rows written and
            ' an empty string is returned.
            Trs.Commit()
            Return ""
        Catch ex As Exception
            If IscNlocal.State = ConnectionState.Open Then IscNlocal.Close()
            Try : Trs.Rollback() : Catch : End Try
            Return ex.Message
        Finally
            IscNlocal.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' QueryString serves both as a duplicate check and as the schema source. If it returns any
    ''' row, a fixed message is returned and nothing is written; otherwise the new row is built from
    ''' its columns. For example, SELECT * FROM Customers WHERE Code = 'C1' inserts only when no row
    ''' has code C1. No transaction is used here.
    ''' </summary>
    Public Function AddNewRowByQuery(ByVal QueryString As String, ByVal Container As Control, Optional ByVal Table_IS_DGV As Boolean = False, Optional ByVal GridView As Object = Nothing) As String
        Dim IscN As New SqlConnection(SQLconn.ConnectionString)

        ' Opening happens before the Try, so a connection failure is thrown to the caller instead
        ' of being returned as text.
        If IscN.State = ConnectionState.Closed Then IscN.Open()
        Try
            Dim DA As New SqlDataAdapter(QueryString, IscN)
            Dim DT As New DataTable
            DA.Fill(DT)
            If DT.Rows.Count > 0 Then
                Return "عذراً... هذا السجل موجود مسبقا"
            End If
            Dr = DT.NewRow
            ' Dr is set to the new row first. Then every control whose Name equals a column name
            ' is passed to GetValueFromControls in turn, so duplicate names are all processed.
            Dim AllControlList As List(Of Control) = GetAllControls(Container)
            For Each Column As DataColumn In DT.Columns

                For Each Ctrl As Control In AllControlList
                    If Ctrl.Name = Column.ColumnName Then
                        GetValueFromControls(Column, Ctrl)
                    End If
                Next

            Next
            DT.Rows.Add(Dr)
            ' The builder derives the INSERT from QueryString, which therefore has to read from a
            ' single table.
            Dim Cmdb As New SqlCommandBuilder(DA)
            DA.Update(DT)
            Return ""
        Catch ex As Exception
            If IscN.State = ConnectionState.Open Then IscN.Close()
            Return ex.Message
        Finally
            IscN.Dispose()
        End Try
    End Function

End Class
