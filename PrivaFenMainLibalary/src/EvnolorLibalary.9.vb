' Replaces the rows matching a key in three tables inside one transaction, and returns an empty
' string on success or the exception message on failure. For each table it selects the matching
' rows, deletes them, then inserts one new row whose columns are filled from same-named controls
' found under Container. The third table can instead take one row per grid row from a DataGridView
' or a DevExpress GridView. The row being built is kept in the class field Dr, which
' GetValueFromControls fills, so calls on one instance must not overlap.
Imports System.Data.SqlClient

Partial Public Class EvnolorLibalary

#Region "Operation of delete and insert with transaction"

#Region "Delete & Insert And Update Three Tables option List Or Tree List"
    Function AddRowDeleteMultiTable(Tbl1Name As String, Tbl2Name As String, Tbl3Name As String, Field1 As String,
                                    Field2 As String, Field3 As String, Value1 As String, Value2 As String, Value3 As String, Container As Windows.Forms.Control,
                                    Optional Field1_IS_String As Boolean = False, Optional Field2_IS_String As Boolean = False, Optional Field3_IS_String As Boolean = False, Optional LastTable_IS_DGV As Boolean = False, Optional GridView As Object = Nothing) As String


        Dim SQL As String = ""
        Dim DataAdapter As New SqlDataAdapter
        Dim DataTable As New DataTable

        ' The work runs on its own connection built from SQLconn's connection string, so SQLconn
        ' must be set before the call, though its own open state is not used.
        Dim Sqlconn2 As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        Dim co As New SqlCommand
        Dim Tran As SqlClient.SqlTransaction = Nothing
        Dim cb As New SqlCommandBuilder

        Try
#Region "openning Sqlconnection"

            If Sqlconn2.State = ConnectionState.Closed Then Sqlconn2.Open()
#End Region
            ' Once the transaction exists, each command on Sqlconn2 has to carry Tran, which is
            ' why every command below sets it before running.
            Tran = Sqlconn2.BeginTransaction()

            If Field1_IS_String = True Then
                SQL = "SELECT * FROM " & Tbl1Name & " WHERE " & Field1 & " = " & "@Value1"
            Else
                SQL = "SELECT * FROM " & Tbl1Name & " WHERE " & Field1 & " = " & "@Value1"
            End If
            co = New SqlCommand(SQL, Sqlconn2)
            ' In string mode a Nothing value is sent as an empty string. Otherwise Value1 is
            ' passed as it stands.
            co.Parameters.AddWithValue("@Value1", If(Field1_IS_String, If(Value1, ""), Value1))
            co.Transaction = Tran
            DataAdapter = New SqlDataAdapter(co)
            DataTable = New DataTable
            ' Filling before the delete gives the DataTable the table's columns for the new row
            ' and gives the builder its SelectCommand. The loaded rows stay Unchanged, so Update
            ' writes nothing for them.
            DataAdapter.Fill(DataTable)

            If Field1_IS_String = True Then
                SQL = "DELETE FROM " & Tbl1Name & " WHERE " & Field1 & " = " & "@Value1"
            Else
                SQL = "DELETE FROM " & Tbl1Name & " WHERE " & Field1 & " = " & "@Value1"
            End If
            co = New SqlCommand(SQL, Sqlconn2)
            co.Parameters.AddWithValue("@Value1", If(Field1_IS_String, If(Value1, ""), Value1))
            co.Transaction = Tran
            co.ExecuteNonQuery()
            ' Dr is not passed to GetValueFromControls. That method works on the shared field, so
            ' Dr must point at this table's new row before the loop.
            Dr = DataTable.NewRow
            ' The same container is searched again for every table, so one control can feed a
            ' same-named column in all three, such as a shared key.
            Dim ListofControls As List(Of Control) = GetAllControls(Container)
            For Each CK As DataColumn In DataTable.Columns

                For Each C As Control In ListofControls

                    ' Only an exact name match fills a column. A column with no matching control
                    ' stays unset in the new row.
                    If C.Name = CK.ColumnName Then
                        GetValueFromControls(CK, C)
                    End If
                Next
            Next
            DataTable.Rows.Add(Dr)
            cb = New SqlCommandBuilder(DataAdapter)
            ' The builder derives the INSERT from the adapter's SelectCommand, whose connection
            ' and transaction it reuses. This keeps the insert inside Tran, and only the one added
            ' row is written.
            DataAdapter.Update(DataTable)

            If Field2_IS_String = True Then
                SQL = "SELECT * FROM " & Tbl2Name & " WHERE " & Field2 & " = " & "@Value2"
            Else
                SQL = "SELECT * FROM " & Tbl2Name & " WHERE " & Field2 & " = " & "@Value2"
            End If
            co = New SqlCommand(SQL, Sqlconn2)
            co.Parameters.AddWithValue("@Value2", If(Field2_IS_String, If(Value2, ""), Value2))
            co.Transaction = Tran
            DataAdapter = New SqlDataAdapter(co)
            DataTable = New DataTable
            DataAdapter.Fill(DataTable)

            If Field2_IS_String = True Then
                SQL = "DELETE FROM " & Tbl2Name & " WHERE " & Field2 & " = " & "@Value2"
            Else
                SQL = "DELETE FROM " & Tbl2Name & " WHERE " & Field2 & " = " & "@Value2"
            End If
            co = New SqlCommand(SQL, Sqlconn2)
            co.Parameters.AddWithValue("@Value2", If(Field2_IS_String, If(Value2, ""), Value2))
            co.Transaction = Tran
            co.ExecuteNonQuery()
            Dr = DataTable.NewRow
            Dim ListofControls2 As List(Of Control) = GetAllControls(Container)
            For Each CK As DataColumn In DataTable.Columns

                For Each C As Control In ListofControls2

                    If C.Name = CK.ColumnName Then
                        GetValueFromControls(CK, C)
                    End If
                Next
            Next
            DataTable.Rows.Add(Dr)
            cb = New SqlCommandBuilder(DataAdapter)
            DataAdapter.Update(DataTable)

            If Field3_IS_String = True Then
                SQL = "SELECT * FROM " & Tbl3Name & " WHERE " & Field3 & " = " & "@Value3"
            Else
                SQL = "SELECT * FROM " & Tbl3Name & " WHERE " & Field3 & " = " & "@Value3"
            End If
            ' With LastTable_IS_DGV False, the third table is handled like the first two. With
            ' True, its rows come from GridView instead of the controls.
            If LastTable_IS_DGV = False Then

                co = New SqlCommand(SQL, Sqlconn2)
                co.Parameters.AddWithValue("@Value3", If(Field3_IS_String, If(Value3, ""), Value3))
                co.Transaction = Tran
                DataAdapter = New SqlDataAdapter(co)
                DataTable = New DataTable
                DataAdapter.Fill(DataTable)

                If Field3_IS_String = True Then
                    SQL = "DELETE FROM " & Tbl3Name & " WHERE " & Field3 & " = " & "@Value3"
                Else
                    SQL = "DELETE FROM " & Tbl3Name & " WHERE " & Field3 & " = " & "@Value3"
                End If
                co = New SqlCommand(SQL, Sqlconn2)
                co.Parameters.AddWithValue("@Value3", If(Field3_IS_String, If(Value3, ""), Value3))
                co.Transaction = Tran
                co.ExecuteNonQuery()
                Dr = DataTable.NewRow
                Dim ListofControls3 As List(Of Control) = GetAllControls(Container)
                For Each CK As DataColumn In DataTable.Columns

                    For Each C As Control In ListofControls3

                        If C.Name = CK.ColumnName Then
                            GetValueFromControls(CK, C)
                        End If
                    Next
                Next
                DataTable.Rows.Add(Dr)
                cb = New SqlCommandBuilder(DataAdapter)
                DataAdapter.Update(DataTable)

            ElseIf LastTable_IS_DGV = True Then


                co = New SqlCommand(SQL, Sqlconn2)
                co.Parameters.AddWithValue("@Value3", If(Field3_IS_String, If(Value3, ""), Value3))
                co.Transaction = Tran
                DataAdapter = New SqlDataAdapter(co)
                DataTable = New DataTable
                DataAdapter.Fill(DataTable)

                If Field3_IS_String = True Then
                    SQL = "DELETE FROM " & Tbl3Name & " WHERE " & Field3 & " = " & "@Value3"
                Else
                    SQL = "DELETE FROM " & Tbl3Name & " WHERE " & Field3 & " = " & "@Value3"
                End If
                co = New SqlCommand(SQL, Sqlconn2)
                co.Parameters.AddWithValue("@Value3", If(Field3_IS_String, If(Value3, ""), Value3))
                co.Transaction = Tran
                co.ExecuteNonQuery()
                ' GridView is typed Object, so its members are resolved at run time. Any object
                ' that is neither grid type, or Nothing, inserts no rows, but the delete above
                ' still commits.
                If TypeOf GridView Is DataGridView Then
                    For D As Integer = 0 To GridView.Rows.Count - 1
                        ' The DataGridView's placeholder row for new entries holds no data and is
                        ' skipped.
                        If GridView.Rows(D).IsNewRow Then Continue For
                        Dr = DataTable.NewRow

                        For C0 As Integer = 0 To GridView.Columns.Count - 1
                            For Each CK As DataColumn In DataTable.Columns


                                If GridView.Columns(C0).DataPropertyName = CK.ColumnName Then
                                    ' A grid column maps to a table column by DataPropertyName.
                                    ' The cell is read by the grid column's Name.
                                    Dr.SetField(CK.ColumnName, GridView.Rows(D).Cells(GridView.Columns(C0).Name).Value)
                                End If

                            Next
                        Next
                        DataTable.Rows.Add(Dr)
                        cb = New SqlCommandBuilder(DataAdapter)
                        ' Update accepts the rows it writes, so each pass inserts only the row
                        ' just added, and earlier grid rows are not written twice.
                        DataAdapter.Update(DataTable)
                    Next

                ElseIf TypeOf GridView Is DevExpress.XtraGrid.Views.Grid.GridView Then
                    ' DevExpress rows are walked by RowCount and read with GetRowCellValue.
                    ' Columns are matched by FieldName.
                    For D As Integer = 0 To GridView.RowCount - 1
                        Dr = DataTable.NewRow

                        For C0 As Integer = 0 To GridView.Columns.Count - 1
                            For Each CK As DataColumn In DataTable.Columns


                                If GridView.Columns(C0).FieldName = CK.ColumnName Then
                                    Dr.SetField(CK.ColumnName, GridView.GetRowCellValue(D, GridView.Columns(C0)))
                                End If

                            Next
                        Next
                        DataTable.Rows.Add(Dr)
                        cb = New SqlCommandBuilder(DataAdapter)
                        DataAdapter.Update(DataTable)
                    Next

                End If

            End If

            ' Nothing is committed until all three tables are written. An exception at any earlier
            ' step leaves every delete and insert uncommitted.
            Tran.Commit()

            SQL = ""

            Return SQL
        Catch ex As Exception
            If Sqlconn2.State = ConnectionState.Open Then Sqlconn2.Close()
            Try
                ' If Open or BeginTransaction failed, Tran is still Nothing. The empty Catch
                ' absorbs that error, or a failed rollback, so the original message is still
                ' returned.
                Tran.Rollback()
            Catch
            End Try
            ' Failure is reported only through a non-empty return value, and no exception leaves
            ' the method.
            SQL = ex.Message
            Return SQL
        Finally
            ' Disposing closes the connection on both the success and failure paths.
            Sqlconn2.Dispose()

        End Try
    End Function
#End Region

#End Region
End Class
