' Replaces the rows stored under a key in one table or in two tables, inside one transaction on a
' private connection built from SQLconn's connection string. For each table it reads the rows
' matching the key to load the table's columns, deletes every row with that key, and then inserts
' new rows. The new rows come from controls under Container whose Name equals a column name or,
' for the last table when the grid flag is set, one row per grid row. There is no duplicate check:
' existing rows are replaced, and a key with no rows simply gets its first insert. An empty string
' means success, and any exception is rolled back and returned as its message text.
Imports System.Data.SqlClient
Partial Public Class EvnolorLibalary
#Region "DeleteRowFunctionsDataBase"

    'RowFunctionsDataBase
    ''' <returns>
    ''' string ErrorMsg 
    ''' </returns>
    Public Function AddRowDeleteMultiTable(ByVal Tbl1Name As String, ByVal Field1 As String, ByVal Value1 As String, ByVal Container As Control,
Optional Field1_IS_String As Boolean = False, Optional Table_IS_DGV As Boolean = False, Optional GridView As Object = Nothing) As String
        Dim SQLstr As String = ""
        Dim DataAD As New SqlDataAdapter
        Dim DataDT As New DataTable
        ' SQLconn must be set before the call, since only its connection string is used here. This
        ' connection is disposed in Finally on every exit.
        Dim CONN As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        Dim Comm As New SqlClient.SqlCommand
        Dim trans As SqlTransaction = Nothing
        Dim dbc As New SqlCommandBuilder
        Try
            If CONN.State = ConnectionState.Closed Then
                CONN.Open()
            End If
            ' The delete and the inserts share this transaction, so an insert that fails undoes
            ' the delete too and the old rows survive.
            trans = CONN.BeginTransaction
            ' Both branches build the same text, so the flag does not change the query. The key
            ' always travels as parameter @Value1, and a Nothing value is sent as an empty string.
            If Field1_IS_String Then
                SQLstr = "SELECT * FROM " + Tbl1Name + " WHERE " + Field1 + " = @Value1"
            Else
                SQLstr = "SELECT * FROM " + Tbl1Name + " WHERE " + Field1 + " = @Value1"
            End If
            If Not Table_IS_DGV Then
                '*******CHECK 
                Comm = New SqlClient.SqlCommand(SQLstr, CONN)
                Comm.Parameters.AddWithValue("@Value1", If(Value1, ""))
                Comm.Transaction = trans
                DataAD = New SqlDataAdapter(Comm)
                DataDT = New DataTable
                ' Fill must run before the delete. It gives DataDT the table's real columns for
                ' NewRow and for the command builder. The old rows it loads are marked Unchanged,
                ' so the later Update does not send them again.
                DataAD.Fill(DataDT)
                'DELETE 
                If Field1_IS_String Then
                    SQLstr = "DELETE FROM " + Tbl1Name + " WHERE " + Field1 + " = @Value1"
                Else
                    SQLstr = "DELETE FROM " + Tbl1Name + " WHERE " + Field1 + " = @Value1"
                End If
                Comm = New SqlClient.SqlCommand(SQLstr, CONN)
                Comm.Parameters.AddWithValue("@Value1", If(Value1, ""))
                Comm.Transaction = trans
                ' Removes every row with the key, whether there are zero, one or many. Deleting
                ' zero rows is not an error, so a brand-new key passes straight to the insert.
                Comm.ExecuteNonQuery()
                'INSERT
                Dr = DataDT.NewRow
                ' Dr already holds a new row from DataDT, and GetValueFromControls is passed only
                ' the column and the control. Columns with no control of exactly the same name
                ' keep their default or DBNull.
                Dim ControlList = GetAllControls(Container)
                For Each dataColumn As DataColumn In DataDT.Columns
                    For Each rowControl As Control In ControlList
                        If rowControl.Name = dataColumn.ColumnName Then
                            GetValueFromControls(dataColumn, rowControl)
                        End If
                    Next
                Next
                DataDT.Rows.Add(Dr)
                ' The builder derives the INSERT from the adapter's single-table SELECT. Update
                ' sends only rows in the Added state, which here is the one row just added.
                dbc = New SqlCommandBuilder(DataAD)
                DataAD.Update(DataDT)
            Else
                If Table_IS_DGV Then
                    '*******CHECK 
                    Comm = New SqlClient.SqlCommand(SQLstr, CONN)
                    Comm.Parameters.AddWithValue("@Value1", If(Value1, ""))
                    Comm.Transaction = trans
                    DataAD = New SqlDataAdapter(Comm)
                    DataDT = New DataTable
                    DataAD.Fill(DataDT)
                    'DELETE 
                    If Field1_IS_String Then
                        SQLstr = "DELETE FROM " + Tbl1Name + " WHERE " + Field1 + " = @Value1"
                    Else
                        SQLstr = "DELETE FROM " + Tbl1Name + " WHERE " + Field1 + " = @Value1"
                    End If
                    Comm = New SqlClient.SqlCommand(SQLstr, CONN)
                    Comm.Parameters.AddWithValue("@Value1", If(Value1, ""))
                    Comm.Transaction = trans
                    Comm.ExecuteNonQuery()
                    'INSERT
                    If TypeOf GridView Is DataGridView Then
                        For kk As Integer = 0 To GridView.Rows.Count - 1
                            ' Skips the grid's empty placeholder row used for typing new entries.
                            If GridView.Rows(kk).IsNewRow Then Continue For
                            Dr = DataDT.NewRow
                            For j As Integer = 0 To GridView.Columns.Count - 1
                                For Each dataColumn As DataColumn In DataDT.Columns
                                    ' A grid column is matched to a table column by its
                                    ' DataPropertyName, but its cell is read through the column's
                                    ' Name.
                                    If GridView.Columns(j).DataPropertyName = dataColumn.ColumnName Then
                                        Dr.SetField(dataColumn.ColumnName, GridView.Rows(kk).Cells(GridView.Columns(j).Name).Value)
                                    End If
                                Next
                            Next
                            DataDT.Rows.Add(Dr)
                            dbc = New SqlCommandBuilder(DataAD)
                            ' Update runs once per grid row. Rows saved earlier are no longer
                            ' Added, so for example 3 grid rows give 3 Updates of one INSERT each.
                            DataAD.Update(DataDT)
                        Next
                    ElseIf TypeOf GridView Is DevExpress.XtraGrid.Views.Grid.GridView Then
                        ' No placeholder row is skipped here. GetRowCellValue returns each cell's
                        ' underlying value, not its formatted display text.
                        For kk As Integer = 0 To GridView.RowCount - 1
                            Dr = DataDT.NewRow
                            For j As Integer = 0 To GridView.Columns.Count - 1
                                For Each dataColumn As DataColumn In DataDT.Columns
                                    If GridView.Columns(j).FieldName = dataColumn.ColumnName Then
                                        Dr.SetField(dataColumn.ColumnName, GridView.GetRowCellValue(kk, GridView.Columns(j)))
                                    End If
                                Next
                            Next
                            DataDT.Rows.Add(Dr)
                            dbc = New SqlCommandBuilder(DataAD)
                            DataAD.Update(DataDT)
                        Next
                    End If
                End If
            End If
            ' The commit comes only after the delete and all the inserts, so the caller sees
            ' either the full replacement or no change at all.
            trans.Commit()
            Return ""
        Catch ex As Exception
            If CONN.State = ConnectionState.Open Then
                CONN.Close()
            End If
            Try
                ' Rollback errors are ignored so the original exception message is what comes
                ' back. Callers must treat any non-empty result as failure.
                trans.Rollback()
            Catch
            End Try
            Return ex.Message
        Finally
            ' Runs on both the success return and the error return.
            CONN.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' A two-table form of the replacement. Table 1 always gets one row from the controls. Table 2
    ''' gets one row from the controls, or one row per grid row when LastTable_IS_DGV is set.
    ''' </summary>
    Public Function AddRowDeleteMultiTable(ByVal Tbl1Name As String, ByVal Tbl2Name As String, ByVal Field1 As String, ByVal Field2 As String, ByVal Value1 As String, ByVal Value2 As String, ByVal Container As Control, Optional Field1_IS_String As Boolean = False, Optional Field2_IS_String As Boolean = False, Optional LastTable_IS_DGV As Boolean = False, Optional GridView As Object = Nothing) As String
        Dim SQLstr As String = ""
        Dim DataAD As New SqlDataAdapter
        Dim DataDT As New DataTable
        Dim CONN As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        Dim Comm As New SqlClient.SqlCommand
        Dim trans As SqlTransaction = Nothing
        Dim dbc As New SqlCommandBuilder
        Try
            If CONN.State = ConnectionState.Closed Then
                CONN.Open()
            End If
            trans = CONN.BeginTransaction
            If Field1_IS_String Then
                SQLstr = "SELECT * FROM " + Tbl1Name + " WHERE " + Field1 + " = @Value1"
            Else
                SQLstr = "SELECT * FROM " + Tbl1Name + " WHERE " + Field1 + " = @Value1"
            End If
            '*******CHECK  
            Comm = New SqlClient.SqlCommand(SQLstr, CONN)
            Comm.Parameters.AddWithValue("@Value1", If(Value1, ""))
            Comm.Transaction = trans
            DataAD = New SqlDataAdapter(Comm)
            DataDT = New DataTable
            ' As in the single-table form, the read before the delete supplies table 1's schema
            ' for the new row and for the command builder.
            DataAD.Fill(DataDT)
            'DELETE1 
            If Field1_IS_String Then
                SQLstr = "DELETE FROM " + Tbl1Name + " WHERE " + Field1 + " = @Value1"
            Else
                SQLstr = "DELETE FROM " + Tbl1Name + " WHERE " + Field1 + " = @Value1"
            End If
            Comm = New SqlClient.SqlCommand(SQLstr, CONN)
            Comm.Parameters.AddWithValue("@Value1", If(Value1, ""))
            Comm.Transaction = trans
            ' Clears every table 1 row under Value1 before the new row is built.
            Comm.ExecuteNonQuery()
            'INSERT1
            Dr = DataDT.NewRow
            Dim ControlList = GetAllControls(Container)
            For Each dataColumn As DataColumn In DataDT.Columns
                For Each rowControl As Control In ControlList
                    If rowControl.Name = dataColumn.ColumnName Then
                        GetValueFromControls(dataColumn, rowControl)
                    End If
                Next
            Next
            DataDT.Rows.Add(Dr)
            dbc = New SqlCommandBuilder(DataAD)
            ' Table 1 is fully rewritten before table 2 is touched. A failure in table 2 rolls
            ' back table 1's delete and insert as well.
            DataAD.Update(DataDT)
            '*******CHECK2 
            If Field2_IS_String Then
                SQLstr = "SELECT * FROM " + Tbl2Name + " WHERE " + Field2 + " = @Value2"
            Else
                SQLstr = "SELECT * FROM " + Tbl2Name + " WHERE " + Field2 + " = @Value2"
            End If
            ' The flag chooses the source only for table 2. Table 1 above always comes from the
            ' controls.
            If Not LastTable_IS_DGV Then

                Comm = New SqlClient.SqlCommand(SQLstr, CONN)
                Comm.Parameters.AddWithValue("@Value2", If(Value2, ""))
                Comm.Transaction = trans
                DataAD = New SqlDataAdapter(Comm)
                DataDT = New DataTable
                DataAD.Fill(DataDT)
                'DELETE2
                If Field2_IS_String Then
                    SQLstr = "DELETE FROM " + Tbl2Name + " WHERE " + Field2 + " = @Value2"
                Else
                    SQLstr = "DELETE FROM " + Tbl2Name + " WHERE " + Field2 + " = @Value2"
                End If
                Comm = New SqlClient.SqlCommand(SQLstr, CONN)
                Comm.Parameters.AddWithValue("@Value2", If(Value2, ""))
                Comm.Transaction = trans
                ' Every table 2 row under Value2 is removed whatever their number. For example, 4
                ' old rows and 2 grid rows end as 2 rows.
                Comm.ExecuteNonQuery()
                'INSERT2
                Dr = DataDT.NewRow
                Dim ControlList1 = GetAllControls(Container)
                For Each dataColumn As DataColumn In DataDT.Columns
                    For Each rowControl As Control In ControlList1
                        If rowControl.Name = dataColumn.ColumnName Then
                            GetValueFromControls(dataColumn, rowControl)
                        End If
                    Next
                Next
                DataDT.Rows.Add(Dr)
                dbc = New SqlCommandBuilder(DataAD)
                DataAD.Update(DataDT)
            Else
                If LastTable_IS_DGV Then
                    '*******CHECK 
                    Comm = New SqlClient.SqlCommand(SQLstr, CONN)
                    Comm.Parameters.AddWithValue("@Value2", If(Value2, ""))
                    Comm.Transaction = trans
                    DataAD = New SqlDataAdapter(Comm)
                    DataDT = New DataTable
                    DataAD.Fill(DataDT)
                    'DELETE 
                    If Field2_IS_String Then
                        SQLstr = "DELETE FROM " + Tbl2Name + " WHERE " + Field2 + " = @Value2"
                    Else
                        SQLstr = "DELETE FROM " + Tbl2Name + " WHERE " + Field2 + " = @Value2"
                    End If
                    Comm = New SqlClient.SqlCommand(SQLstr, CONN)
                    Comm.Parameters.AddWithValue("@Value2", If(Value2, ""))
                    Comm.Transaction = trans
                    Comm.ExecuteNonQuery()
                    'INSERT
                    If TypeOf GridView Is DataGridView Then
                        For kk As Integer = 0 To GridView.Rows.Count - 1
                            If GridView.Rows(kk).IsNewRow Then Continue For
                            Dr = DataDT.NewRow
                            For j As Integer = 0 To GridView.Columns.Count - 1
                                For Each dataColumn As DataColumn In DataDT.Columns
                                    If GridView.Columns(j).DataPropertyName = dataColumn.ColumnName Then
                                        Dr.SetField(dataColumn.ColumnName, GridView.Rows(kk).Cells(GridView.Columns(j).Name).Value)
                                    End If
                                Next
                            Next
                            DataDT.Rows.Add(Dr)
                            dbc = New SqlCommandBuilder(DataAD)
                            ' Each pass inserts only the row it just added, because the rows saved
                            ' by earlier passes are no longer in the Added state.
                            DataAD.Update(DataDT)
                        Next
                    ElseIf TypeOf GridView Is DevExpress.XtraGrid.Views.Grid.GridView Then
                        For kk As Integer = 0 To GridView.RowCount - 1
                            Dr = DataDT.NewRow
                            For j As Integer = 0 To GridView.Columns.Count - 1
                                For Each dataColumn As DataColumn In DataDT.Columns
                                    If GridView.Columns(j).FieldName = dataColumn.ColumnName Then
                                        ' Stores the cell's underlying value, not the text shown
                                        ' on screen.
                                        Dr.SetField(dataColumn.ColumnName, GridView.GetRowCellValue(kk, GridView.Columns(j)))
                                    End If
                                Next
                            Next
                            DataDT.Rows.Add(Dr)
                            dbc = New SqlCommandBuilder(DataAD)
                            DataAD.Update(DataDT)
                        Next
                    End If
                End If
            End If
            ' Reached only after both tables are rewritten, so both changes are saved together.
            trans.Commit()
            Return ""
        Catch ex As Exception
            If CONN.State = ConnectionState.Open Then
                CONN.Close()
            End If
            Try
                ' Errors from the rollback are swallowed so that ex.Message is returned unchanged.
                trans.Rollback()
            Catch
            End Try
            Return ex.Message
        Finally
            ' Disposes the private connection on every exit, whether the call succeeded or failed.
            CONN.Dispose()
        End Try
    End Function
#End Region

End Class
