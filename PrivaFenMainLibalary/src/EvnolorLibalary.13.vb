' Writes form edits back to SQL Server rows. Each public function opens its own connection,
' selects the target rows with a parameter bound by AddCriteriaValue, and loads the first fetched
' row into Dr. It then hands each column and its same-named control in the container to
' GetValueFromControls, and saves through a SqlDataAdapter with a SqlCommandBuilder. For
' grid-backed tables, the matching rows are instead deleted and re-inserted from the grid's rows.
' The table-name functions run inside one transaction that is committed only at the end, and each
' public function returns an empty string on success or a message on failure.
Imports System.Management
Imports System.Data.SqlClient
Imports System.Data
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Runtime.InteropServices

Partial Public Class EvnolorLibalary

    ''' <summary>
    ''' Works on one table filtered by CriteriaName = CriteriaValue. With Table_IS_DGV False, the
    ''' first matching row gets values from Container's controls. With it True, every matching row
    ''' is deleted and rebuilt from GridView, which is an Object so that a WinForms DataGridView or
    ''' a DevExpress GridView can be passed and its members are late-bound.
    ''' </summary>
    Public Function UpdateRowByTableName(ByVal TableName As String, ByVal CriteriaName As String, ByVal CriteriaValue As String, ByVal Container As Control,
                                         Optional ByVal Criteria_IS_String As Boolean = False, Optional ByVal Table_IS_DGV As Boolean = False, Optional ByVal GridView As Object = Nothing) As String
        Dim MyCommand As String = ""
        Dim AdabterCommand As New SqlClient.SqlDataAdapter
        Dim MydataTable As New DataTable
        Dim MyPendingRows As New List(Of DataRow)
        Dim ColumnMap As List(Of DataGridViewColumnMapItem) = Nothing
        Dim Dx_ColumnMap As List(Of DxGridViewColumnMapItem) = Nothing
        ' The connection is opened and the transaction begun before the Try, so an exception here
        ' reaches the caller instead of being returned as a message.
        Dim MyConnection As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        If MyConnection.State = ConnectionState.Closed Then MyConnection.Open()
        Dim MyAdabterCommand As New SqlClient.SqlCommand
        Dim Mytransaction As SqlClient.SqlTransaction = MyConnection.BeginTransaction()
        Dim ComandBuilder As New SqlClient.SqlCommandBuilder
        Try
            ' Only the value is a parameter; TableName and CriteriaName are placed into the SQL
            ' text as given. SELECT * gives the command builder every column, and it needs a key
            ' or unique column among them to generate its commands.
            MyCommand = "SELECT * FROM " & TableName & " WHERE " & CriteriaName & " = @CriteriaValue"
            If Table_IS_DGV = False Then
                MyAdabterCommand = New SqlClient.SqlCommand(MyCommand, MyConnection)
                AddCriteriaValue(MyAdabterCommand, CriteriaValue, Criteria_IS_String)
                ' A command on a connection with a pending local transaction must be enlisted in
                ' it, or SqlClient throws when it executes.
                MyAdabterCommand.Transaction = Mytransaction
                AdabterCommand = New SqlClient.SqlDataAdapter(MyAdabterCommand)
                MydataTable = New DataTable
                AdabterCommand.Fill(MydataTable)
                ' Nothing has been written yet, so rolling back and returning the not-found
                ' message leaves the database unchanged. The rollback is wrapped so that a failure
                ' there cannot replace the message.
                If MydataTable.Rows.Count = 0 Then
                    Try
                        Mytransaction.Rollback()
                    Catch
                    End Try
                    Return "عذراً... هذا السجل غير موجود"
                End If
                Dr = MydataTable.Rows(0)
                Dim ContainerControls As List(Of Control) = GetAllControls(Container)
                ' Every column is compared with every control by exact name. A column with no
                ' same-named control is never passed to GetValueFromControls, and a control with
                ' no matching column is ignored.
                For Each Column As DataColumn In MydataTable.Columns
                    For Each ControlEL As Control In ContainerControls
                        If ControlEL.Name = Column.ColumnName Then
                            GetValueFromControls(Column, ControlEL)
                        End If
                    Next
                Next
                ' The builder attaches to the adapter and derives the UPDATE from its SELECT, and
                ' Update then writes the changed row back inside the transaction.
                ComandBuilder = New SqlClient.SqlCommandBuilder(AdabterCommand)
                AdabterCommand.Update(MydataTable)
            ElseIf Table_IS_DGV Then
                MyAdabterCommand = New SqlClient.SqlCommand(MyCommand, MyConnection)
                AddCriteriaValue(MyAdabterCommand, CriteriaValue, Criteria_IS_String)
                MyAdabterCommand.Transaction = Mytransaction
                AdabterCommand = New SqlClient.SqlDataAdapter(MyAdabterCommand)
                MydataTable = New DataTable
                ' Besides checking existence, Fill gives MydataTable its schema, which NewRow and
                ' the column maps below depend on.
                AdabterCommand.Fill(MydataTable)
                If MydataTable.Rows.Count = 0 Then
                    Try
                        Mytransaction.Rollback()
                    Catch
                    End Try
                    Return "عذراً... هذا السجل غير موجود"
                End If
                Dim sqlQuery As String = ""
                ' The DELETE runs in the same transaction before the re-insert. The fetched rows
                ' stay in MydataTable as Unchanged, so only rows added below are new.
                sqlQuery = "DELETE FROM " & TableName & " WHERE " & CriteriaName & " = @CriteriaValue"
                Dim TableCommand As New SqlClient.SqlCommand(sqlQuery, MyConnection)
                AddCriteriaValue(TableCommand, CriteriaValue, Criteria_IS_String)
                TableCommand.Transaction = Mytransaction
                TableCommand.ExecuteNonQuery()
                If TypeOf GridView Is DataGridView Then
                    ' The grid-to-table column map is built once and reused for every row.
                    ColumnMap = BuildDataGridViewColumnMap(GridView, MydataTable.Columns)
                    For row_Index As Integer = 0 To GridView.Rows.Count - 1
                        ' The DataGridView's placeholder row for new entries holds no data and is
                        ' skipped.
                        If GridView.Rows(row_Index).IsNewRow Then Continue For
                        Dr = MydataTable.NewRow()
                        ApplyDataGridViewRowValues(Dr, GridView, row_Index, ColumnMap)
                        MydataTable.Rows.Add(Dr)
                        MyPendingRows.Add(Dr)
                    Next
                    ' All built rows are handed over together after the loop, so UpdatePendingRows
                    ' is called once per grid rather than once per row.
                    UpdatePendingRows(AdabterCommand, MyPendingRows, ComandBuilder)
                ElseIf TypeOf GridView Is DevExpress.XtraGrid.Views.Grid.GridView Then
                    Dx_ColumnMap = BuildDxGridViewColumnMap(GridView, MydataTable.Columns)
                    ' Unlike the DataGridView loop, there is no new-row skip here; every index
                    ' from 0 to RowCount - 1 becomes a row.
                    For row_Index As Integer = 0 To GridView.RowCount - 1
                        Dr = MydataTable.NewRow()
                        ApplyDxGridViewRowValues(Dr, GridView, row_Index, Dx_ColumnMap, False)
                        MydataTable.Rows.Add(Dr)
                        MyPendingRows.Add(Dr)
                    Next
                    UpdatePendingRows(AdabterCommand, MyPendingRows, ComandBuilder)
                End If
            End If
            ' If GridView is neither grid type, the DELETE still stands and is committed with no
            ' rows re-inserted.
            Mytransaction.Commit()
            Return ""
        Catch ex As Exception
            ' Every exception in the Try ends here, and its message becomes the return value. The
            ' Finally disposes the connection on every path, including the early returns.
            If MyConnection.State = ConnectionState.Open Then MyConnection.Close()
            Try
                Mytransaction.Rollback()
            Catch
            End Try
            Return ex.Message
        Finally
            MyConnection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The caller supplies the whole SELECT, so the builder can only derive an UPDATE if that query
    ''' reads a single table and returns a key column. There is no transaction and no parameter, and
    ''' an exception from Open is not caught.
    ''' </summary>
    Public Function UpdateRowByQuery(ByVal QueryString As String, ByVal Container As Control) As String
        Dim MyConnection As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        If MyConnection.State = ConnectionState.Closed Then MyConnection.Open()
        Try
            Dim AdabterCommand As New SqlClient.SqlDataAdapter(QueryString, MyConnection)
            Dim MydataTable As New DataTable
            AdabterCommand.Fill(MydataTable)
            If MydataTable.Rows.Count = 0 Then
                Return "عذراً... هذا السجل غير موجود"
            End If
            ' Only the first row is edited even when the query returns several.
            Dr = MydataTable.Rows(0)
            Dim ContainerControls As List(Of Control) = GetAllControls(Container)
            For Each Column As DataColumn In MydataTable.Columns
                For Each ControlEL As Control In ContainerControls
                    If ControlEL.Name = Column.ColumnName Then
                        GetValueFromControls(Column, ControlEL)
                    End If
                Next
            Next
            Dim ComandBuilder As New SqlClient.SqlCommandBuilder(AdabterCommand)
            AdabterCommand.Update(MydataTable)
            Return ""
        Catch ex As Exception
            If MyConnection.State = ConnectionState.Open Then MyConnection.Close()
            Return ex.Message
        Finally
            MyConnection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Updates the row in Tbl1 where Field1 = Value1 from the controls, then handles Tbl2 either
    ''' the same way or by replacing its rows from GridView. Both tables share one transaction, so a
    ''' missing or failing Tbl2 step rolls back the Tbl1 change.
    ''' </summary>
    Public Function UpdateRowMultiTable(ByVal Tbl1Name As String, ByVal Tbl2Name As String, ByVal Field1 As String, ByVal Field2 As String,
                                        ByVal Value1 As String, ByVal Value2 As String, ByVal Container As Control,
                                        Optional ByVal Field1_IS_String As Boolean = False, Optional ByVal Field2_IS_String As Boolean = False,
                                        Optional ByVal LastTable_IS_DGV As Boolean = False, Optional ByVal GridView As Object = Nothing) As String
        Dim MyCommand As String = ""
        Dim AdabterCommand As New SqlClient.SqlDataAdapter
        Dim MydataTable As New DataTable

        Dim MyConnection As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        Dim MyAdabterCommand As New SqlClient.SqlCommand
        Dim Mytransaction As SqlClient.SqlTransaction = Nothing
        Dim ComandBuilder As New SqlClient.SqlCommandBuilder
        Try
            ' Opening happens inside the Try here, so a connection failure comes back as a
            ' message. If that happens, Mytransaction is still Nothing, and the wrapped rollback
            ' in the Catch absorbs the resulting exception.
            If MyConnection.State = ConnectionState.Closed Then MyConnection.Open()
            Mytransaction = MyConnection.BeginTransaction()
            MyCommand = "SELECT * FROM " & Tbl1Name & " WHERE " & Field1 & " = @CriteriaValue"
            MyAdabterCommand = New SqlClient.SqlCommand(MyCommand, MyConnection)
            AddCriteriaValue(MyAdabterCommand, Value1, Field1_IS_String)
            MyAdabterCommand.Transaction = Mytransaction
            AdabterCommand = New SqlClient.SqlDataAdapter(MyAdabterCommand)
            MydataTable = New DataTable
            AdabterCommand.Fill(MydataTable)
            If MydataTable.Rows.Count = 0 Then
                Try
                    Mytransaction.Rollback()
                Catch
                End Try
                Return "عذراً... هذا السجل غير موجود"
            End If
            Dr = MydataTable.Rows(0)
            Dim ContainerControls As List(Of Control) = GetAllControls(Container)
            For Each Column As DataColumn In MydataTable.Columns
                For Each ControlEL As Control In ContainerControls
                    If ControlEL.Name = Column.ColumnName Then
                        GetValueFromControls(Column, ControlEL)
                    End If
                Next
            Next
            ComandBuilder = New SqlClient.SqlCommandBuilder(AdabterCommand)
            ' Tbl1 is written at this point but stays uncommitted until the final Commit.
            AdabterCommand.Update(MydataTable)
            ' Both branches below use this same SELECT text for Tbl2.
            MyCommand = "SELECT * FROM " & Tbl2Name & " WHERE " & Field2 & " = @CriteriaValue"
            If LastTable_IS_DGV = False Then
                MyAdabterCommand = New SqlClient.SqlCommand(MyCommand, MyConnection)
                AddCriteriaValue(MyAdabterCommand, Value2, Field2_IS_String)
                MyAdabterCommand.Transaction = Mytransaction
                AdabterCommand = New SqlClient.SqlDataAdapter(MyAdabterCommand)
                MydataTable = New DataTable
                AdabterCommand.Fill(MydataTable)
                If MydataTable.Rows.Count = 0 Then
                    Try
                        Mytransaction.Rollback()
                    Catch
                    End Try
                    Return "عذراً... هذا السجل غير موجود"
                End If
                Dr = MydataTable.Rows(0)
                ' The same Container is scanned again, so a control whose Name matches a column in
                ' both tables feeds both rows.
                Dim LastContainerControls As List(Of Control) = GetAllControls(Container)
                For Each Column As DataColumn In MydataTable.Columns
                    For Each ControlEL As Control In LastContainerControls
                        If ControlEL.Name = Column.ColumnName Then
                            GetValueFromControls(Column, ControlEL)
                        End If
                    Next
                Next
                ComandBuilder = New SqlClient.SqlCommandBuilder(AdabterCommand)
                AdabterCommand.Update(MydataTable)
            ElseIf LastTable_IS_DGV Then
                MyAdabterCommand = New SqlClient.SqlCommand(MyCommand, MyConnection)
                AddCriteriaValue(MyAdabterCommand, Value2, Field2_IS_String)
                MyAdabterCommand.Transaction = Mytransaction
                AdabterCommand = New SqlClient.SqlDataAdapter(MyAdabterCommand)
                MydataTable = New DataTable
                AdabterCommand.Fill(MydataTable)
                If MydataTable.Rows.Count = 0 Then
                    Try
                        Mytransaction.Rollback()
                    Catch
                    End Try
                    Return "عذراً... هذا السجل غير موجود"
                End If
                Dim sqlQuery As String = ""
                sqlQuery = "DELETE FROM " & Tbl2Name & " WHERE " & Field2 & " = @CriteriaValue"
                ' Reassigning this variable to the DELETE does not affect the adapter, which keeps
                ' the SELECT command it was built with.
                MyAdabterCommand = New SqlClient.SqlCommand(sqlQuery, MyConnection)
                AddCriteriaValue(MyAdabterCommand, Value2, Field2_IS_String)
                MyAdabterCommand.Transaction = Mytransaction
                MyAdabterCommand.ExecuteNonQuery()
                If TypeOf GridView Is DataGridView Then
                    For row_Index As Integer = 0 To GridView.Rows.Count - 1
                        If GridView.Rows(row_Index).IsNewRow Then Continue For
                        Dr = MydataTable.NewRow()
                        ' For example, a grid column named colQty with DataPropertyName Qty sets
                        ' field Qty from Cells("colQty").Value. Table columns that no grid column
                        ' names stay at their defaults in the new row.
                        For column_Index As Integer = 0 To GridView.Columns.Count - 1
                            For Each column As DataColumn In MydataTable.Columns
                                If GridView.Columns(column_Index).DataPropertyName = column.ColumnName Then
                                    Dr.SetField(column.ColumnName, GridView.Rows(row_Index).Cells(GridView.Columns(column_Index).Name).Value)
                                End If
                            Next
                        Next
                        MydataTable.Rows.Add(Dr)
                        ' The builder is recreated and Update is called after each row. Each call
                        ' inserts the rows in Added state and accepts them, so the next call
                        ' inserts only the newest one. Three grid rows therefore make three calls,
                        ' each inserting one row, while the fetched rows stay Unchanged and
                        ' untouched.
                        ComandBuilder = New SqlClient.SqlCommandBuilder(AdabterCommand)
                        AdabterCommand.Update(MydataTable)
                    Next
                ElseIf TypeOf GridView Is DevExpress.XtraGrid.Views.Grid.GridView Then
                    For row_Index As Integer = 0 To GridView.RowCount - 1
                        Dr = MydataTable.NewRow()
                        For column_Index As Integer = 0 To GridView.Columns.Count - 1
                            For Each column As DataColumn In MydataTable.Columns
                                ' DevExpress columns are matched by FieldName, the bound field,
                                ' rather than by their display names.
                                If GridView.Columns(column_Index).FieldName = column.ColumnName Then
                                    ' GetRowCellValue returns the underlying cell value, not the
                                    ' formatted text shown in the cell, so the real value is
                                    ' what gets stored.
                                    Dr.SetField(column.ColumnName, GridView.GetRowCellValue(row_Index, GridView.Columns(column_Index)))
                                End If
                            Next
                        Next
                        MydataTable.Rows.Add(Dr)
                        ComandBuilder = New SqlClient.SqlCommandBuilder(AdabterCommand)
                        AdabterCommand.Update(MydataTable)
                    Next
                End If
            End If
            ' Both tables' changes become permanent together only here.
            Mytransaction.Commit()
            Return ""
        Catch ex As Exception
            If MyConnection.State = ConnectionState.Open Then MyConnection.Close()
            Try
                Mytransaction.Rollback()
            Catch
            End Try
            Return ex.Message
        Finally
            MyConnection.Dispose()
        End Try
    End Function

    Private Shared Sub AddCriteriaValue(ByVal Command As SqlClient.SqlCommand, ByVal Value As String, ByVal Value_IS_String As Boolean)
        If Not Value_IS_String Then
            Dim Number As Decimal
            ' Float with the invariant culture allows a leading sign, a point decimal and an
            ' exponent but no thousands separator. So "12.5" becomes 12.5 and "1e3" becomes 1000,
            ' while "1,000" fails and falls through to text, whatever the machine's culture.
            If Decimal.TryParse(Value, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Number) Then
                Command.Parameters.AddWithValue("@CriteriaValue", Number)
                Return
            End If
        End If
        ' The type is set explicitly as NVarChar, so text criteria keep Unicode characters.
        Command.Parameters.Add("@CriteriaValue", SqlDbType.NVarChar).Value = Value
    End Sub
End Class
