' Inserts one new record into each of five tables inside a single SQL Server transaction, so
' either all of them are saved or none. Each table is handled in the same way: a parameterised
' SELECT looks for an existing row whose key field equals the given value, a match rolls back and
' ends the call, and otherwise a new row is built and written through a SqlDataAdapter with a
' SqlCommandBuilder. The first four rows, and the fifth by default, take their values from
' controls in Container whose names equal column names. When LastTable_IS_DGV is set, the fifth
' table instead gets one row per grid row. The caller receives an empty string on success, a fixed
' Arabic duplicate-record message, or the exception's message.
Imports System.Data.SqlClient
Partial Public Class EvnolorLibalary

    Public Function AddNewRowMultiTable(ByVal Tbl1Name As String, ByVal Tbl2Name As String, ByVal Tbl3Name As String, ByVal Tbl4Name As String,
                                        ByVal Tbl5Name As String,
                                        ByVal Field1 As String, ByVal Field2 As String, ByVal Field3 As String, ByVal Field4 As String, ByVal Field5 As String,
                                        ByVal Value1 As String, ByVal Value2 As String, ByVal Value3 As String, ByVal Value4 As String, ByVal Value5 As String,
                                        ByVal Container As Control, Optional ByVal Field1_IS_String As Boolean = False, Optional ByVal Field2_IS_String As Boolean = False,
                                        Optional ByVal Field3_IS_String As Boolean = False, Optional ByVal Field4_IS_String As Boolean = False, Optional ByVal Field5_IS_String As Boolean = False,
                                        Optional ByVal LastTable_IS_DGV As Boolean = False, Optional ByVal GridView As Object = Nothing) As String
        Dim sqlQry As String = ""
        Dim Da As New SqlDataAdapter
        Dim Dt As New DataTable
        ' A fresh connection is made per call from SQLconn's connection string and is disposed in
        ' Finally, so nothing stays open between calls.
        Dim SQLconnection As New SqlConnection(SQLconn.ConnectionString)
        Dim Cmd As New SqlCommand
        Dim Tr As SqlTransaction = Nothing
        Dim DBC As New SqlCommandBuilder
        Try
            If SQLconnection.State = ConnectionState.Closed Then SQLconnection.Open()
            ' All commands below are attached to this one transaction, so a duplicate found in a
            ' later table also undoes the rows already inserted into earlier tables.
            Tr = SQLconnection.BeginTransaction
            'Table 1
            If Field1_IS_String Then
                sqlQry = "SELECT * FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value1"
            Else
                sqlQry = "SELECT * FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value1"
            End If
            Cmd = New SqlCommand(sqlQry, SQLconnection)
            Cmd.Transaction = Tr
            ' A Nothing value is turned into an empty string before it is bound, so for example
            ' Value1 = Nothing makes the query look for rows where Field1 equals ''.
            Cmd.Parameters.AddWithValue("@Value1", If(Value1, ""))
            Da = New SqlDataAdapter(Cmd)
            Dt = New DataTable
            Da.Fill(Dt)
            ' Any matching row counts as a duplicate; the rollback is wrapped so that a failure
            ' there cannot replace the duplicate message that is returned.
            If Dt.Rows.Count > 0 Then
                Try
                    Tr.Rollback()
                Catch
                End Try
                Return "عذراً... هذا السجل موجود مسبقا"
            Else
                ' Dr is not declared in this method; it is the row that is added to Dt once the
                ' column-to-control matching below is done.
                Dr = Dt.NewRow
                Dim ListOfAllControls = GetAllControls(Container)
                ' Each column is compared with every control found under Container, and
                ' GetValueFromControls is called for each control whose Name equals the column
                ' name, so two matching controls mean two calls for that column.
                For Each DtCol As DataColumn In Dt.Columns
                    For Each Ctrl As Control In ListOfAllControls
                        If Ctrl.Name = DtCol.ColumnName Then
                            GetValueFromControls(DtCol, Ctrl)
                        End If
                    Next
                Next
                Dt.Rows.Add(Dr)
                ' The builder derives the INSERT command from the adapter's SELECT, so Update
                ' writes the single added row through the same connection and transaction.
                DBC = New SqlCommandBuilder(Da)
                Da.Update(Dt)
            End If
            'Table 2
            If Field2_IS_String Then
                sqlQry = "SELECT * FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value2"
            Else
                sqlQry = "SELECT * FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value2"
            End If
            Cmd = New SqlCommand(sqlQry, SQLconnection)
            Cmd.Transaction = Tr
            Cmd.Parameters.AddWithValue("@Value2", If(Value2, ""))
            Da = New SqlDataAdapter(Cmd)
            Dt = New DataTable
            Da.Fill(Dt)
            If Dt.Rows.Count > 0 Then
                Try
                    Tr.Rollback()
                Catch
                End Try
                Return "عذراً... هذا السجل موجود مسبقا"
            Else
                Dr = Dt.NewRow
                Dim ListOfAllControls = GetAllControls(Container)
                For Each DtCol As DataColumn In Dt.Columns
                    For Each Ctrl As Control In ListOfAllControls
                        If Ctrl.Name = DtCol.ColumnName Then
                            GetValueFromControls(DtCol, Ctrl)
                        End If
                    Next
                Next
                Dt.Rows.Add(Dr)
                DBC = New SqlCommandBuilder(Da)
                Da.Update(Dt)
            End If
            'Table 3
            If Field3_IS_String Then
                sqlQry = "SELECT * FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value3"
            Else
                sqlQry = "SELECT * FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value3"
            End If
            Cmd = New SqlCommand(sqlQry, SQLconnection)
            Cmd.Transaction = Tr
            Cmd.Parameters.AddWithValue("@Value3", If(Value3, ""))
            Da = New SqlDataAdapter(Cmd)
            Dt = New DataTable
            Da.Fill(Dt)
            If Dt.Rows.Count > 0 Then
                Try
                    Tr.Rollback()
                Catch
                End Try
                Return "عذراً... هذا السجل موجود مسبقا"
            Else
                Dr = Dt.NewRow
                Dim ListOfAllControls = GetAllControls(Container)
                For Each DtCol As DataColumn In Dt.Columns
                    For Each Ctrl As Control In ListOfAllControls
                        If Ctrl.Name = DtCol.ColumnName Then
                            GetValueFromControls(DtCol, Ctrl)
                        End If
                    Next
                Next
                Dt.Rows.Add(Dr)
                DBC = New SqlCommandBuilder(Da)
                Da.Update(Dt)
            End If
            'Table 4
            If Field4_IS_String Then
                sqlQry = "SELECT * FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value4"
            Else
                sqlQry = "SELECT * FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value4"
            End If
            Cmd = New SqlCommand(sqlQry, SQLconnection)
            Cmd.Transaction = Tr
            Cmd.Parameters.AddWithValue("@Value4", If(Value4, ""))
            Da = New SqlDataAdapter(Cmd)
            Dt = New DataTable
            Da.Fill(Dt)
            If Dt.Rows.Count > 0 Then
                Try
                    Tr.Rollback()
                Catch
                End Try
                Return "عذراً... هذا السجل موجود مسبقا"
            Else
                Dr = Dt.NewRow
                Dim ListOfAllControls = GetAllControls(Container)
                For Each DtCol As DataColumn In Dt.Columns
                    For Each Ctrl As Control In ListOfAllControls
                        If Ctrl.Name = DtCol.ColumnName Then
                            GetValueFromControls(DtCol, Ctrl)
                        End If
                    Next
                Next
                Dt.Rows.Add(Dr)
                DBC = New SqlCommandBuilder(Da)
                Da.Update(Dt)
            End If
            'Table 5
            If Field5_IS_String Then
                sqlQry = "SELECT * FROM " & Tbl5Name & " WHERE " & Field5 & " = @Value5"
            Else
                sqlQry = "SELECT * FROM " & Tbl5Name & " WHERE " & Field5 & " = @Value5"
            End If
            ' This flag chooses where the fifth table's rows come from: false uses the named
            ' controls as for the other tables, and true copies rows out of GridView.
            If LastTable_IS_DGV = False Then
                Cmd = New SqlCommand(sqlQry, SQLconnection)
                Cmd.Transaction = Tr
                Cmd.Parameters.AddWithValue("@Value5", If(Value5, ""))
                Da = New SqlDataAdapter(Cmd)
                Dt = New DataTable
                Da.Fill(Dt)
                If Dt.Rows.Count > 0 Then
                    Try
                        Tr.Rollback()
                    Catch
                    End Try
                    Return "عذراً... هذا السجل موجود مسبقا"
                Else
                    Dr = Dt.NewRow
                    Dim ListOfAllControls = GetAllControls(Container)
                    For Each DtCol As DataColumn In Dt.Columns
                        For Each Ctrl As Control In ListOfAllControls
                            If Ctrl.Name = DtCol.ColumnName Then
                                GetValueFromControls(DtCol, Ctrl)
                            End If
                        Next
                    Next
                    Dt.Rows.Add(Dr)
                    DBC = New SqlCommandBuilder(Da)
                    Da.Update(Dt)
                End If
            ElseIf LastTable_IS_DGV = True Then
                ' The duplicate check here is the same as in the other branch; only the way new
                ' rows are filled differs.
                Cmd = New SqlCommand(sqlQry, SQLconnection)
                Cmd.Transaction = Tr
                Cmd.Parameters.AddWithValue("@Value5", If(Value5, ""))
                Da = New SqlDataAdapter(Cmd)
                Dt = New DataTable
                Da.Fill(Dt)
                If Dt.Rows.Count > 0 Then
                    Try
                        Tr.Rollback()
                    Catch
                    End Try
                    Return "عذراً... هذا السجل موجود مسبقا"
                Else
                    ' GridView is typed As Object, so its members are bound at run time, and the
                    ' two supported grid kinds are told apart with TypeOf. A grid of any other
                    ' type adds no rows, and the commit still runs.
                    If TypeOf GridView Is DataGridView Then
                        For i As Integer = 0 To GridView.Rows.Count - 1
                            ' The DataGridView's placeholder row for new input holds no data and
                            ' is skipped.
                            If GridView.Rows(i).IsNewRow Then Continue For
                            Dr = Dt.NewRow
                            For j As Integer = 0 To GridView.Columns.Count - 1
                                For Each DtCol As DataColumn In Dt.Columns
                                    ' A grid column is matched to a table column by its
                                    ' DataPropertyName, while the cell is read by the grid
                                    ' column's Name. For example, a column named colQty bound to
                                    ' Qty fills the Qty field from the cell in colQty.
                                    If GridView.Columns(j).DataPropertyName = DtCol.ColumnName Then
                                        Dr.SetField(DtCol.ColumnName, GridView.Rows(i).Cells(GridView.Columns(j).Name).Value)
                                    End If
                                Next
                            Next
                            Dt.Rows.Add(Dr)
                            DBC = New SqlCommandBuilder(Da)
                            ' Update runs once per grid row. The adapter accepts the changes after
                            ' each successful update, so the earlier rows are not inserted again.
                            ' For three grid rows this gives three single-row inserts.
                            Da.Update(Dt)
                        Next
                    ElseIf TypeOf GridView Is DevExpress.XtraGrid.Views.Grid.GridView Then
                        ' Here the row index i is passed straight to GetRowCellValue, and the grid
                        ' column is matched by its FieldName instead of DataPropertyName.
                        For i As Integer = 0 To GridView.RowCount - 1
                            Dr = Dt.NewRow
                            For j As Integer = 0 To GridView.Columns.Count - 1
                                For Each DtCol As DataColumn In Dt.Columns
                                    If GridView.Columns(j).FieldName = DtCol.ColumnName Then
                                        ' The stored value is the cell's underlying value, not
                                        ' its formatted display text.
                                        Dr.SetField(DtCol.ColumnName, GridView.GetRowCellValue(i, GridView.Columns(j)))
                                    End If
                                Next
                            Next
                            Dt.Rows.Add(Dr)
                            DBC = New SqlCommandBuilder(Da)
                            Da.Update(Dt)
                        Next
                    End If
                End If
            End If
            ' The commit is reached only if none of the five checks found a duplicate and no step
            ' threw. The empty string is how callers tell success apart from the message strings.
            Tr.Commit()
            Return ""
            ' رد الرساله 
        Catch ex As Exception
            ' On any exception the connection is closed and a rollback is attempted. Errors from
            ' the rollback are swallowed, so the message returned is the one from the original
            ' exception.
            If SQLconnection.State = ConnectionState.Open Then SQLconnection.Close()
            Try
                Tr.Rollback()
            Catch
            End Try
            Return ex.Message
        Finally
            ' This runs after every Return above, including the early duplicate returns, so the
            ' connection is always released.
            SQLconnection.Dispose()
        End Try
    End Function


End Class
