' Replaces the rows keyed by one value in each of five tables with a freshly built row, all on one
' connection and one SQL Server transaction. For each table in turn it reads the matching rows to
' get the column layout, deletes them, fills a new row by pairing form controls with columns of
' the same name, and inserts it through a SqlCommandBuilder. The fifth table can instead be
' refilled with one row per line of a DataGridView or DevExpress GridView. The command, adapter
' and table variables are reassigned for every table, so the order of select, delete, row building
' and update matters. Any exception skips the commit, and its message is returned instead of an
' empty string.
Imports System.Data.SqlClient
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class EvnolorLibalary
    Public Function AddRowDeleteMultiTable(ByVal Tbl1Name As String, ByVal Tbl2Name As String, ByVal Tbl3Name As String, ByVal Tbl4Name As String, ByVal Tbl5Name As String, ByVal Field1 As String, ByVal Field2 As String, ByVal Field3 As String, ByVal Field4 As String, ByVal Field5 As String, ByVal Value1 As String, ByVal Value2 As String, ByVal Value3 As String, ByVal Value4 As String, ByVal Value5 As String, ByVal Container As Control, Optional ByVal Field1_IS_String As Boolean = False, Optional ByVal Field2_IS_String As Boolean = False, Optional ByVal Field3_IS_String As Boolean = False, Optional ByVal Field4_IS_String As Boolean = False, Optional ByVal Field5_IS_String As Boolean = False, Optional ByVal LastTable_IS_DGV As Boolean = False, Optional ByVal GridView As Object = Nothing) As String
        Dim Msg As String
        Dim Cmd As String = ""
        Dim Da As New SqlDataAdapter
        Dim Dt As New DataTable
        Dim Con As New SqlConnection(SQLconn.ConnectionString)
        Dim Command As SqlCommand = New SqlCommand()
        ' BeginTransaction needs the open connection, so it runs inside the Try after the open.
        ' Every command on this connection must then carry Tr, or SqlClient refuses to run it.
        Dim Tr As SqlTransaction = Nothing
        Dim Bui As New SqlCommandBuilder

        Try
            ' The connection is created just above, so it is closed here and is opened once for
            ' all five tables.
            If Con.State = ConnectionState.Closed Then Con.Open()
            Tr = Con.BeginTransaction
            'First Table:=============================================
            If Field1_IS_String = True Then
                Cmd = "SELECT * FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value1"
            Else
                Cmd = "SELECT * FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value1"
            End If

            Command = New SqlCommand(Cmd, Con)
            Command.Parameters.AddWithValue("@Value1", If(Value1, ""))
            Command.Transaction = Tr
            Da = New SqlDataAdapter(Command)
            Dt = New DataTable
            ' Fill runs before the DELETE so Dt holds the table's column schema for NewRow. The
            ' old rows it loads stay Unchanged, so the later Update skips them and sends only the
            ' new row.
            Da.Fill(Dt)

            If Field1_IS_String = True Then
                Cmd = "DELETE FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value1"
            Else
                Cmd = "DELETE FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value1"
            End If

            Command = New SqlCommand(Cmd, Con)
            Command.Parameters.AddWithValue("@Value1", If(Value1, ""))
            Command.Transaction = Tr
            ' Removes every row carrying the key, however many matched, zero included, so
            ' afterwards the key has only the row built below.
            Command.ExecuteNonQuery()

            Dr = Dt.NewRow

            ' Controls are matched to columns by exact name. A column with no same-named control
            ' is never passed to GetValueFromControls, and a control that matches no column is
            ' ignored.
            Dim Controls1 As List(Of Control) = GetAllControls(Container)
            For Each Column As DataColumn In Dt.Columns
                For Each ct As Control In Controls1
                    If ct.Name = Column.ColumnName Then
                        GetValueFromControls(Column, ct)
                    End If
                Next
            Next
            ' The row enters with state Added, which is the only change Update turns into an
            ' INSERT here.
            Dt.Rows.Add(Dr)

            ' The builder derives the INSERT from the adapter's SELECT column list. It has to be
            ' built on the current adapter because Da is replaced for each table.
            Bui = New SqlCommandBuilder(Da)
            Da.Update(Dt)

            'Second Table:===========================================================

            If Field2_IS_String = True Then
                Cmd = "SELECT * FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value2"
            Else
                Cmd = "SELECT * FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value2"
            End If

            ' The second table repeats the same select, delete, rebuild and insert sequence, keyed
            ' by Value2.
            Command = New SqlCommand(Cmd, Con)
            Command.Parameters.AddWithValue("@Value2", If(Value2, ""))
            Command.Transaction = Tr
            Da = New SqlDataAdapter(Command)
            Dt = New DataTable
            Da.Fill(Dt)

            If Field2_IS_String = True Then
                Cmd = "DELETE FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value2"
            Else
                Cmd = "DELETE FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value2"
            End If

            Command = New SqlCommand(Cmd, Con)
            Command.Parameters.AddWithValue("@Value2", If(Value2, ""))
            Command.Transaction = Tr
            Command.ExecuteNonQuery()

            Dr = Dt.NewRow

            Dim Controls2 As List(Of Control) = GetAllControls(Container)
            For Each Column As DataColumn In Dt.Columns
                For Each ct As Control In Controls2
                    If ct.Name = Column.ColumnName Then
                        GetValueFromControls(Column, ct)
                    End If
                Next
            Next
            Dt.Rows.Add(Dr)

            Bui = New SqlCommandBuilder(Da)
            Da.Update(Dt)

            'Third Table:
            If Field3_IS_String = True Then
                Cmd = "SELECT * FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value3"
            Else
                Cmd = "SELECT * FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value3"
            End If
            ' The third table follows the same sequence, keyed by Value3.
            Command = New SqlCommand(Cmd, Con)
            Command.Parameters.AddWithValue("@Value3", If(Value3, ""))
            Command.Transaction = Tr
            Da = New SqlDataAdapter(Command)
            Dt = New DataTable
            Da.Fill(Dt)

            If Field3_IS_String = True Then
                Cmd = "DELETE FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value3"
            Else
                Cmd = "DELETE FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value3"
            End If

            Command = New SqlCommand(Cmd, Con)
            Command.Parameters.AddWithValue("@Value3", If(Value3, ""))
            Command.Transaction = Tr
            Command.ExecuteNonQuery()

            Dr = Dt.NewRow

            Dim Controls3 As List(Of Control) = GetAllControls(Container)
            For Each Column As DataColumn In Dt.Columns
                For Each ct As Control In Controls3
                    If ct.Name = Column.ColumnName Then
                        GetValueFromControls(Column, ct)
                    End If
                Next
            Next
            Dt.Rows.Add(Dr)

            Bui = New SqlCommandBuilder(Da)
            Da.Update(Dt)

            'Fourth Table:

            If Field4_IS_String = True Then
                Cmd = "SELECT * FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value4"
            Else
                Cmd = "SELECT * FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value4"
            End If

            ' The fourth table follows the same sequence, keyed by Value4.
            Command = New SqlCommand(Cmd, Con)
            Command.Parameters.AddWithValue("@Value4", If(Value4, ""))
            Command.Transaction = Tr
            Da = New SqlDataAdapter(Command)
            Dt = New DataTable
            Da.Fill(Dt)

            If Field4_IS_String = True Then
                Cmd = "DELETE FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value4"
            Else
                Cmd = "DELETE FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value4"
            End If

            Command = New SqlCommand(Cmd, Con)
            Command.Parameters.AddWithValue("@Value4", If(Value4, ""))
            Command.Transaction = Tr
            Command.ExecuteNonQuery()

            Dr = Dt.NewRow

            Dim Controls4 As List(Of Control) = GetAllControls(Container)
            For Each Column As DataColumn In Dt.Columns
                For Each ct As Control In Controls4
                    If ct.Name = Column.ColumnName Then
                        GetValueFromControls(Column, ct)
                    End If
                Next
            Next
            Dt.Rows.Add(Dr)

            Bui = New SqlCommandBuilder(Da)
            Da.Update(Dt)

            If Field5_IS_String = True Then
                Cmd = "SELECT * FROM " & Tbl5Name & " WHERE " & Field5 & " = @Value5"
            Else
                Cmd = "SELECT * FROM " & Tbl5Name & " WHERE " & Field5 & " = @Value5"
            End If

            ' When LastTable_IS_DGV is False, the fifth table is handled like the others. When it
            ' is True, its old rows are deleted and replaced by one row per grid line.
            If LastTable_IS_DGV = False Then

                Command = New SqlCommand(Cmd, Con)
                Command.Parameters.AddWithValue("@Value5", If(Value5, ""))
                Command.Transaction = Tr
                Da = New SqlDataAdapter(Command)
                Dt = New DataTable
                Da.Fill(Dt)

                If Field5_IS_String = True Then
                    Cmd = "DELETE FROM " & Tbl5Name & " WHERE " & Field5 & " = @Value5"
                Else
                    Cmd = "DELETE FROM " & Tbl5Name & " WHERE " & Field5 & " = @Value5"
                End If

                Command = New SqlCommand(Cmd, Con)
                Command.Parameters.AddWithValue("@Value5", If(Value5, ""))
                Command.Transaction = Tr
                Command.ExecuteNonQuery()

                Dr = Dt.NewRow

                Dim Controls5 As List(Of Control) = GetAllControls(Container)
                For Each Column As DataColumn In Dt.Columns
                    For Each ct As Control In Controls5
                        If ct.Name = Column.ColumnName Then
                            GetValueFromControls(Column, ct)
                        End If
                    Next
                Next
                Dt.Rows.Add(Dr)

                Bui = New SqlCommandBuilder(Da)
                Da.Update(Dt)
            ElseIf LastTable_IS_DGV = True Then
                Command = New SqlCommand(Cmd, Con)
                Command.Parameters.AddWithValue("@Value5", If(Value5, ""))
                Command.Transaction = Tr
                Da = New SqlDataAdapter(Command)
                Dt = New DataTable
                Da.Fill(Dt)

                If Field5_IS_String = True Then
                    Cmd = "DELETE FROM " & Tbl5Name & " WHERE " & Field5 & " = @Value5"
                Else
                    Cmd = "DELETE FROM " & Tbl5Name & " WHERE " & Field5 & " = @Value5"
                End If

                Command = New SqlCommand(Cmd, Con)
                Command.Parameters.AddWithValue("@Value5", If(Value5, ""))
                Command.Transaction = Tr
                Command.ExecuteNonQuery()

                ' If GridView is neither a DataGridView nor a DevExpress GridView, the fifth
                ' table's rows for the key are deleted and nothing is added back.
                If TypeOf GridView Is DataGridView Then
                    ' GridView is declared as Object, so Rows, Columns and the members used below
                    ' are late-bound and resolved at run time, which needs Option Strict Off.
                    For RowNumber As Integer = 0 To (GridView.Rows.Count - 1)
                        ' The blank entry row is skipped. Example: three filled rows plus the
                        ' new-row line give Rows.Count 4, and three inserts.
                        If GridView.Rows(RowNumber).IsNewRow Then Continue For
                        Dr = Dt.NewRow
                        For ColumnNum As Integer = 0 To (GridView.Columns.Count - 1)
                            For Each Column As DataColumn In Dt.Columns
                                If GridView.Columns(ColumnNum).DataPropertyName = Column.ColumnName Then
                                    ' A grid column feeds a table column when its DataPropertyName
                                    ' equals the column name. The cell itself is looked up by the
                                    ' grid column's Name, which can differ from the
                                    ' DataPropertyName.
                                    Dr.SetField(Column.ColumnName, GridView.Rows(RowNumber).Cells(GridView.Columns(ColumnNum).Name).Value)
                                End If
                            Next
                        Next
                        Dt.Rows.Add(Dr)
                        Bui = New SqlCommandBuilder(Da)
                        ' Update runs once per grid row. Rows inserted by earlier calls were
                        ' accepted as Unchanged, so each call sends only the latest row.
                        Da.Update(Dt)
                    Next
                ElseIf TypeOf GridView Is GridView Then
                    ' Indices 0 to RowCount - 1 are passed as row handles to GetRowCellValue.
                    For RowNumber As Integer = 0 To (GridView.RowCount - 1)
                        Dr = Dt.NewRow
                        For ColumnNum As Integer = 0 To (GridView.Columns.Count - 1)
                            For Each Column As DataColumn In Dt.Columns
                                ' DevExpress columns are matched by FieldName rather than by
                                ' DataPropertyName.
                                If GridView.Columns(ColumnNum).FieldName = Column.ColumnName Then
                                    Dr.SetField(Column.ColumnName, GridView.GetRowCellValue(RowNumber, GridView.Columns(ColumnNum)))
                                End If
                            Next
                        Next
                        Dt.Rows.Add(Dr)
                        Bui = New SqlCommandBuilder(Da)
                        Da.Update(Dt)
                    Next
                End If
            End If
            ' Commit is reached only after all five tables were written without an exception.
            Tr.Commit()
            Msg = ""
        Catch ex As Exception
            If Con.State = ConnectionState.Open Then Con.Close()
            Try
                Tr.Rollback()
            Catch

            End Try
            ' Any rollback error is swallowed, so the caller still gets the original exception
            ' message.
            Msg = ex.Message
        Finally
            ' Disposing closes the connection on both the success and the failure path.
            Con.Dispose()
        End Try
        ' An empty string means the batch was committed. Any other text is the error that stopped
        ' it.
        Return Msg

    End Function
End Class
