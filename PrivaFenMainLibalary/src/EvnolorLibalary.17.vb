' Saves one form record spread over six tables inside a single SQL transaction, and returns an
' empty string on success or a message on failure. Each of the first five tables, and the sixth
' when LastTable_IS_DGV is False, follows the same pattern. The first row matching its key is
' loaded into the shared Dr field, values are copied from same-named controls in Container through
' GetValueFromControls, and the row is written back with a command builder. In grid mode the sixth
' table is rebuilt instead: every row with the key is deleted and one row is inserted per grid
' row. A missing record at any step rolls back all earlier steps.
Imports System.Media
Imports System.Windows.Forms
Imports DevExpress.Data.Filtering.Helpers
Imports DevExpress.Utils.Frames
Imports DevExpress.XtraEditors
Imports DevExpress.XtraExport.Helpers
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Card
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Tile
Partial Public Class EvnolorLibalary

        ''' <summary>
        ''' The tables are processed strictly in order 1 to 6 on one connection and transaction. The
        ''' result is "" when everything commits, a not-found message when any lookup returns no
        ''' row, or the exception text on error.
        ''' </summary>
        Public Function UpdateRowMultiTable(ByVal Tbl1Name As String, ByVal Tbl2Name As String, ByVal Tbl3Name As String, ByVal Tbl4Name As String, ByVal Tbl5Name As String, ByVal Tbl6Name As String, ByVal Field1 As String, ByVal Field2 As String, ByVal Field3 As String, ByVal Field4 As String, ByVal Field5 As String, ByVal Field6 As String, ByVal Value1 As String, ByVal Value2 As String, ByVal Value3 As String, ByVal Value4 As String, ByVal Value5 As String, ByVal Value6 As String, ByVal Container As Control, Optional ByVal Field1_IS_String As Boolean = False, Optional ByVal Field2_IS_String As Boolean = False, Optional ByVal Field3_IS_String As Boolean = False, Optional ByVal Field4_IS_String As Boolean = False, Optional ByVal Field5_IS_String As Boolean = False, Optional ByVal Field6_IS_String As Boolean = False, Optional ByVal LastTable_IS_DGV As Boolean = False, Optional ByVal GridView As Object = Nothing) As String
            Dim Cmd_Str As String = ""
            Dim adp As New SqlClient.SqlDataAdapter
            Dim dt As New DataTable
            ' A separate connection is built from the shared SQLconn's connection string, so the
            ' transaction covers only the commands issued here.
            Dim subConn As New SqlClient.SqlConnection(SQLconn.ConnectionString)
            Dim cmd As New SqlClient.SqlCommand
            Dim Tr As SqlClient.SqlTransaction = Nothing
            Dim cmdBuilder As New SqlClient.SqlCommandBuilder
            Try
                If subConn.State = ConnectionState.Closed Then
                    subConn.Open()
                End If
                Tr = subConn.BeginTransaction

                ' Table and field names are concatenated into the SQL, while the key value goes in
                ' as a parameter.
                Cmd_Str = "SELECT * FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value"
                cmd = New SqlClient.SqlCommand(Cmd_Str, subConn)
                cmd.Transaction = Tr
                ' A Nothing value is sent as an empty string, so a missing key looks up rows whose
                ' field equals "" rather than NULL.
                cmd.Parameters.AddWithValue("@Value", If(Value1, ""))
                adp = New SqlClient.SqlDataAdapter(cmd)
                dt = New DataTable
                adp.Fill(dt)
                ' No match aborts the whole save. Rolling back here undoes any tables already
                ' updated in this call, so either all six tables change or none do.
                If dt.Rows.Count = 0 Then
                    Try
                        Tr.Rollback()
                    Catch : End Try
                    Return "عذراً... هذا السجل غير موجود"
                End If
                ' Only the first matching row is edited. Any further rows with the same key are
                ' loaded but left unchanged.
                Dr = dt.Rows(0)
                Dim C1 As List(Of Control) = GetAllControls(Container)

                For Each Col As DataColumn In dt.Columns
                    For Each Ctrl As Control In C1
                        ' A control is paired with a column only when its Name equals the column
                        ' name exactly, so columns without a same-named control keep their loaded
                        ' values.
                        If Ctrl.Name = Col.ColumnName Then
                            GetValueFromControls(Col, Ctrl)
                        End If
                    Next
                Next

                ' The command builder derives the UPDATE from the SELECT, which needs the selected
                ' table to expose a primary key or unique column. Update then writes only the rows
                ' that GetValueFromControls actually modified.
                cmdBuilder = New SqlClient.SqlCommandBuilder(adp)
                adp.Update(dt)


                ' Same load, copy and save cycle as table 1, keyed by Field2 and Value2.
                Cmd_Str = "SELECT * FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value"
                cmd = New SqlClient.SqlCommand(Cmd_Str, subConn)
                cmd.Transaction = Tr
                cmd.Parameters.AddWithValue("@Value", If(Value2, ""))
                adp = New SqlClient.SqlDataAdapter(cmd)
                dt = New DataTable
                adp.Fill(dt)
                If dt.Rows.Count = 0 Then
                    Try
                        Tr.Rollback()
                    Catch : End Try
                    Return "عذراً... هذا السجل غير موجود"
                End If
                Dr = dt.Rows(0)
                Dim C2 As List(Of Control) = GetAllControls(Container)
                For Each Col As DataColumn In dt.Columns
                    For Each Ctrl As Control In C2
                        If Ctrl.Name = Col.ColumnName Then
                            GetValueFromControls(Col, Ctrl)
                        End If
                    Next
                Next

                cmdBuilder = New SqlClient.SqlCommandBuilder(adp)
                adp.Update(dt)

                ' Same cycle for table 3.
                Cmd_Str = "SELECT * FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value"
                cmd = New SqlClient.SqlCommand(Cmd_Str, subConn)
                cmd.Transaction = Tr
                cmd.Parameters.AddWithValue("@Value", If(Value3, ""))
                adp = New SqlClient.SqlDataAdapter(cmd)
                dt = New DataTable
                adp.Fill(dt)
                If dt.Rows.Count = 0 Then
                    Try
                        Tr.Rollback()
                    Catch : End Try
                    Return "عذراً... هذا السجل غير موجود"
                End If
                Dr = dt.Rows(0)
                Dim C3 As List(Of Control) = GetAllControls(Container)
                For Each Col As DataColumn In dt.Columns
                    For Each Ctrl As Control In C3
                        If Ctrl.Name = Col.ColumnName Then
                            GetValueFromControls(Col, Ctrl)
                        End If
                    Next
                Next

                cmdBuilder = New SqlClient.SqlCommandBuilder(adp)
                adp.Update(dt)
                ' Same cycle for table 4.
                Cmd_Str = "SELECT * FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value"
                cmd = New SqlClient.SqlCommand(Cmd_Str, subConn)
                cmd.Transaction = Tr
                cmd.Parameters.AddWithValue("@Value", If(Value4, ""))
                adp = New SqlClient.SqlDataAdapter(cmd)
                dt = New DataTable
                adp.Fill(dt)
                If dt.Rows.Count = 0 Then
                    Try
                        Tr.Rollback()
                    Catch : End Try
                    Return "عذراً... هذا السجل غير موجود"
                End If
                Dr = dt.Rows(0)
                Dim C4 As List(Of Control) = GetAllControls(Container)
                For Each Col As DataColumn In dt.Columns
                    For Each Ctrl As Control In C4
                        If Ctrl.Name = Col.ColumnName Then
                            GetValueFromControls(Col, Ctrl)
                        End If
                    Next
                Next

                cmdBuilder = New SqlClient.SqlCommandBuilder(adp)
                adp.Update(dt)
                ' Same cycle for table 5.
                Cmd_Str = "SELECT * FROM " & Tbl5Name & " WHERE " & Field5 & " = @Value"
                cmd = New SqlClient.SqlCommand(Cmd_Str, subConn)
                cmd.Transaction = Tr
                cmd.Parameters.AddWithValue("@Value", If(Value5, ""))
                adp = New SqlClient.SqlDataAdapter(cmd)
                dt = New DataTable
                adp.Fill(dt)
                If dt.Rows.Count = 0 Then
                    Try
                        Tr.Rollback()
                    Catch : End Try
                    Return "عذراً... هذا السجل غير موجود"
                End If
                Dr = dt.Rows(0)
                Dim C5 As List(Of Control) = GetAllControls(Container)
                For Each Col As DataColumn In dt.Columns
                    For Each Ctrl As Control In C5
                        If Ctrl.Name = Col.ColumnName Then
                            GetValueFromControls(Col, Ctrl)
                        End If
                    Next
                Next

                cmdBuilder = New SqlClient.SqlCommandBuilder(adp)
                adp.Update(dt)

                Cmd_Str = "SELECT * FROM " & Tbl6Name & " WHERE " & Field6 & " = @Value"
                ' When LastTable_IS_DGV is False, table 6 is handled exactly like the others.
                ' Otherwise its rows are replaced from GridView.
                If LastTable_IS_DGV = False Then
                    cmd = New SqlClient.SqlCommand(Cmd_Str, subConn)
                    cmd.Transaction = Tr
                    cmd.Parameters.AddWithValue("@Value", If(Value6, ""))
                    adp = New SqlClient.SqlDataAdapter(cmd)
                    dt = New DataTable
                    adp.Fill(dt)
                    If dt.Rows.Count = 0 Then
                        Try
                            Tr.Rollback()
                        Catch : End Try
                        Return "عذراً... هذا السجل غير موجود"
                    End If
                    Dr = dt.Rows(0)
                    Dim C6 As List(Of Control) = GetAllControls(Container)
                    For Each Col As DataColumn In dt.Columns
                        For Each Ctrl As Control In C6
                            If Ctrl.Name = Col.ColumnName Then
                                GetValueFromControls(Col, Ctrl)
                            End If
                        Next
                    Next

                    cmdBuilder = New SqlClient.SqlCommandBuilder(adp)
                    adp.Update(dt)
                Else
                    If LastTable_IS_DGV = True Then

                        cmd = New SqlClient.SqlCommand(Cmd_Str, subConn)
                        cmd.Transaction = Tr
                        cmd.Parameters.AddWithValue("@Value", If(Value6, ""))
                        adp = New SqlClient.SqlDataAdapter(cmd)
                        dt = New DataTable
                        adp.Fill(dt)
                        ' In grid mode, rows found for Value6 are dropped here and removed by the
                        ' DELETE below, so the grid rows replace them.
                        If dt.Rows.Count > 0 Then
                            dt.Clear()
                        End If

                        Dim Cmd_Str1 As String = ""
                        ' The DELETE removes every row with this key inside the transaction.
                        ' Because dt.Clear detaches the loaded rows rather than marking them
                        ' Deleted, the later Update calls only insert.
                        Cmd_Str1 = "DELETE FROM " & Tbl6Name & " WHERE " & Field6 & " = @Value"
                        cmd = New SqlClient.SqlCommand(Cmd_Str1, subConn)
                        cmd.Transaction = Tr
                        cmd.Parameters.AddWithValue("@Value", If(Value6, ""))
                        cmd.ExecuteNonQuery()
                        ' GridView is typed Object, so the members below are resolved at run time.
                        ' If it is Nothing or neither grid type, no rows are inserted, and the
                        ' commit keeps the deletion.
                        If TypeOf (GridView) Is DataGridView Then
                            For r As Integer = 0 To GridView.Rows.Count - 1
                                ' The placeholder row a DataGridView shows for new input holds no
                                ' data and is skipped.
                                If GridView.Rows(r).IsNewRow Then Continue For
                                Dr = dt.NewRow
                                For c As Integer = 0 To GridView.Columns.Count - 1
                                    For Each Col As DataColumn In dt.Columns
                                        ' Cells are matched to columns by DataPropertyName but
                                        ' read by the grid column's Name. Field6 is filled only if
                                        ' some grid column is bound to it, because Value6 is not
                                        ' written into new rows automatically.
                                        If GridView.Columns(c).DataPropertyName = Col.ColumnName Then
                                            Dr.SetField(Col.ColumnName, GridView.Rows(r).Cells(GridView.Columns(c).Name).Value)
                                        End If
                                    Next
                                Next
                                dt.Rows.Add(Dr)
                                cmdBuilder = New SqlClient.SqlCommandBuilder(adp)
                                ' Update is called once per grid row. Rows inserted earlier are
                                ' already accepted, so each call inserts just the new row; for
                                ' example, three grid rows give three single-row INSERTs.
                                adp.Update(dt)
                            Next
                        ElseIf TypeOf (GridView) Is DevExpress.XtraGrid.Views.Grid.GridView Then
                            ' Row handles 0 to RowCount - 1 are read. Unlike the DataGridView
                            ' branch, there is no new-row check here.
                            For r As Integer = 0 To GridView.RowCount - 1
                                Dr = dt.NewRow
                                For c As Integer = 0 To GridView.Columns.Count - 1
                                    For Each Col As DataColumn In dt.Columns
                                        If GridView.Columns(c).FieldName = Col.ColumnName Then
                                            ' The underlying cell value is stored, not the
                                            ' displayed text. It must convert to the column's type, or
                                            ' SetField throws.
                                            Dr.SetField(Col.ColumnName, GridView.GetRowCellValue(r, GridView.Columns(c)))
                                        End If
                                    Next
                                Next
                                dt.Rows.Add(Dr)
                                cmdBuilder = New SqlClient.SqlCommandBuilder(adp)
                                adp.Update(dt)
                            Next
                        End If

                    End If
                End If

                ' The commit happens only after all six tables succeed. Returning "" signals
                ' success to the caller.
                Tr.Commit()
                Return ""
            Catch ex As Exception
                ' Closing the connection ends the pending transaction, so the Rollback that
                ' follows can throw; its empty Catch absorbs that, and the exception message is
                ' still returned.
                If subConn.State = ConnectionState.Open Then
                    subConn.Close()
                End If
                Try
                    Tr.Rollback()
                Catch : End Try
                Return ex.Message
            Finally
                ' The connection is disposed on every path, including the early not-found returns.
                subConn.Dispose()
            End Try
    End Function


End Class
