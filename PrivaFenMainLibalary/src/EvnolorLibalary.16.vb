' Updates one matched row in each of up to five tables inside a single SQL Server transaction,
' filling each row's columns from the controls in a container whose names equal the column names.
' Each table is selected by a key field and value, and the result is written back through a
' command builder. The fifth table can instead be rebuilt from a WinForms DataGridView or a
' DevExpress GridView. The caller gets an empty string on success, or a message when a row is
' missing or an exception is caught; in both of those cases the transaction is rolled back.
Imports System.Data.SqlClient
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class EvnolorLibalary

#Region "Update"

    ''' <summary>
    ''' Tables are processed in order Tbl1Name to Tbl5Name, each with its matching FieldN and
    ''' ValueN. FieldN_IS_String picks an explicit NVarChar parameter; otherwise the type is
    ''' inferred by AddWithValue. GridView is late-bound as Object, so its Rows, Columns and
    ''' RowCount members are resolved at run time.
    ''' </summary>
    Public Function UpdateRowMultiTable(ByVal Tbl1Name As String,
                                          ByVal Tbl2Name As String,
                                          ByVal Tbl3Name As String,
                                          ByVal Tbl4Name As String,
                                          ByVal Tbl5Name As String,
                                          ByVal Field1 As String,
                                          ByVal Field2 As String,
                                          ByVal Field3 As String,
                                          ByVal Field4 As String,
                                          ByVal Field5 As String,
                                          ByVal Value1 As String,
                                          ByVal Value2 As String,
                                          ByVal Value3 As String,
                                          ByVal Value4 As String,
                                          ByVal Value5 As String,
                                          ByVal Container As Control,
                                          Optional Field1_IS_String As Boolean = False,
                                          Optional Field2_IS_String As Boolean = False,
                                          Optional Field3_IS_String As Boolean = False,
                                          Optional Field4_IS_String As Boolean = False,
                                          Optional Field5_IS_String As Boolean = False,
                                          Optional LastTable_IS_DGV As Boolean = False,
                                          Optional ByVal GridView As Object = Nothing) As String
        Dim SQLstr As String = ""
        Dim Da As New SqlDataAdapter
        Dim DT As New DataTable
        ' A separate connection built from SQLconn.ConnectionString is used, so these changes do
        ' not share a transaction with any other connection the class holds.
        Dim Conn As New SqlConnection(SQLconn.ConnectionString)

        Dim Cmd As New SqlCommand
        Dim Trans As SqlTransaction = Nothing
        Dim DrCmdBuilder As New SqlCommandBuilder

        Try
            If Conn.State = ConnectionState.Closed Then Conn.Open()
            ' SqlClient requires every command on a connection with an open local transaction to
            ' have its Transaction property set, which is why each command below assigns Trans
            ' before it runs.
            Trans = Conn.BeginTransaction

            'Update 1-----------------------------------------------------------------------

            SQLstr = "SELECT * FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value1"

            Cmd = New SqlCommand(SQLstr, Conn)
            Cmd.Transaction = Trans
            If Field1_IS_String = True Then
                ' In the string branch, a Nothing Value1 is sent as an empty string; the other
                ' branch passes Value1 unchanged.
                Cmd.Parameters.Add("@Value1", SqlDbType.NVarChar).Value = If(Value1, "")
            Else
                Cmd.Parameters.AddWithValue("@Value1", Value1)
            End If

            ' The adapter keeps Cmd as its SelectCommand, which the command builder later uses to
            ' generate the write commands.
            Da = New SqlClient.SqlDataAdapter(Cmd)

            DT = New DataTable
            Da.Fill(DT)

            ' With no match, the rollback also discards updates already made to earlier tables in
            ' this call; a failure of the rollback itself is ignored and the message is still
            ' returned.
            If DT.Rows.Count = 0 Then
                Try
                    Trans.Rollback()
                Catch
                End Try
                Return "عذراً... هذا السجل غير موجود"
            End If

            ' Dr is set to the first matched row before the control loop; any further matched rows
            ' stay in DT.
            Dr = DT.Rows(0)

            Dim cntrls As List(Of Control) = GetAllControls(Container)

            ' Every pair of column and control is compared by name, so a column such as CustName
            ' is passed with a control named CustName, and controls with no matching column are
            ' skipped.
            For Each Col As DataColumn In DT.Columns
                For Each Ctrl As Control In cntrls
                    If Ctrl.Name = Col.ColumnName Then
                        GetValueFromControls(Col, Ctrl)
                    End If
                Next
            Next

            ' The builder derives UPDATE, INSERT and DELETE commands from the single-table SELECT;
            ' if the table lacks a primary key or unique column, Update throws and the Catch rolls
            ' back everything. Only rows whose state changed are sent.
            DrCmdBuilder = New SqlCommandBuilder(Da)
            Da.Update(DT)

            'Update 2-------------------------------------------------------------------------

            SQLstr = "SELECT * FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value2"

            Cmd = New SqlCommand(SQLstr, Conn)
            Cmd.Transaction = Trans
            If Field2_IS_String = True Then
                Cmd.Parameters.Add("@Value2", SqlDbType.NVarChar).Value = If(Value2, "")
            Else
                Cmd.Parameters.AddWithValue("@Value2", Value2)
            End If

            Da = New SqlClient.SqlDataAdapter(Cmd)

            DT = New DataTable
            Da.Fill(DT)

            If DT.Rows.Count = 0 Then
                Try
                    Trans.Rollback()
                Catch
                End Try
                Return "عذراً... هذا السجل غير موجود"
            End If

            ' The same sequence as the first table runs here for Tbl2Name, using the same
            ' Container, so one control can feed columns with the same name in several tables.
            Dr = DT.Rows(0)

            Dim cntrls_1 As List(Of Control) = GetAllControls(Container)

            For Each Col As DataColumn In DT.Columns
                For Each Ctrl As Control In cntrls_1
                    If Ctrl.Name = Col.ColumnName Then
                        GetValueFromControls(Col, Ctrl)
                    End If
                Next
            Next

            DrCmdBuilder = New SqlCommandBuilder(Da)
            Da.Update(DT)

            'Update 3-------------------------------------------------------------------------

            SQLstr = "SELECT * FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value3"

            Cmd = New SqlCommand(SQLstr, Conn)
            Cmd.Transaction = Trans
            If Field3_IS_String = True Then
                Cmd.Parameters.Add("@Value3", SqlDbType.NVarChar).Value = If(Value3, "")
            Else
                Cmd.Parameters.AddWithValue("@Value3", Value3)
            End If

            Da = New SqlClient.SqlDataAdapter(Cmd)

            DT = New DataTable
            Da.Fill(DT)

            If DT.Rows.Count = 0 Then
                Try
                    Trans.Rollback()
                Catch
                End Try
                Return "عذراً... هذا السجل غير موجود"
            End If

            Dr = DT.Rows(0)

            Dim cntrls_2 As List(Of Control) = GetAllControls(Container)

            For Each Col As DataColumn In DT.Columns
                For Each Ctrl As Control In cntrls_2
                    If Ctrl.Name = Col.ColumnName Then
                        GetValueFromControls(Col, Ctrl)
                    End If
                Next
            Next

            DrCmdBuilder = New SqlCommandBuilder(Da)
            Da.Update(DT)

            'Update 4-------------------------------------------------------------------------

            SQLstr = "SELECT * FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value4"

            Cmd = New SqlCommand(SQLstr, Conn)
            Cmd.Transaction = Trans
            If Field4_IS_String = True Then
                Cmd.Parameters.Add("@Value4", SqlDbType.NVarChar).Value = If(Value4, "")
            Else
                Cmd.Parameters.AddWithValue("@Value4", Value4)
            End If

            Da = New SqlClient.SqlDataAdapter(Cmd)

            DT = New DataTable
            Da.Fill(DT)

            If DT.Rows.Count = 0 Then
                Try
                    Trans.Rollback()
                Catch
                End Try
                Return "عذراً... هذا السجل غير موجود"
            End If

            Dr = DT.Rows(0)

            Dim cntrls_3 As List(Of Control) = GetAllControls(Container)

            For Each Col As DataColumn In DT.Columns
                For Each Ctrl As Control In cntrls_3
                    If Ctrl.Name = Col.ColumnName Then
                        GetValueFromControls(Col, Ctrl)
                    End If
                Next
            Next

            DrCmdBuilder = New SqlCommandBuilder(Da)
            Da.Update(DT)

            'Update 5-------------------------------------------------------------------------

            SQLstr = "SELECT * FROM " & Tbl5Name & " WHERE " & Field5 & " = @Value5"

            ' When LastTable_IS_DGV is False, the fifth table is updated from the controls exactly
            ' like the first four.
            If LastTable_IS_DGV = False Then
                Cmd = New SqlCommand(SQLstr, Conn)
                Cmd.Transaction = Trans
                If Field5_IS_String = True Then
                    Cmd.Parameters.Add("@Value5", SqlDbType.NVarChar).Value = If(Value5, "")
                Else
                    Cmd.Parameters.AddWithValue("@Value5", Value5)
                End If

                Da = New SqlClient.SqlDataAdapter(Cmd)

                DT = New DataTable
                Da.Fill(DT)

                If DT.Rows.Count = 0 Then
                    Try
                        Trans.Rollback()
                    Catch
                    End Try
                    Return "عذراً... هذا السجل غير موجود"
                End If

                Dr = DT.Rows(0)

                Dim cntrls_4 As List(Of Control) = GetAllControls(Container)

                For Each Col As DataColumn In DT.Columns
                    For Each Ctrl As Control In cntrls_4
                        If Ctrl.Name = Col.ColumnName Then
                            GetValueFromControls(Col, Ctrl)
                        End If
                    Next
                Next

                DrCmdBuilder = New SqlCommandBuilder(Da)
                Da.Update(DT)
            ElseIf LastTable_IS_DGV = True Then

                Cmd = New SqlCommand(SQLstr, Conn)
                Cmd.Transaction = Trans
                If Field5_IS_String = True Then
                    Cmd.Parameters.Add("@Value5", SqlDbType.NVarChar).Value = If(Value5, "")
                Else
                    Cmd.Parameters.AddWithValue("@Value5", Value5)
                End If

                Da = New SqlClient.SqlDataAdapter(Cmd)

                DT = New DataTable
                ' Fill also loads the table's schema, so NewRow below produces rows with the
                ' table's columns.
                Da.Fill(DT)

                ' Rows already there with Value5 are replaced: the DELETE below runs with the
                ' same key before the grid rows are inserted.
                If DT.Rows.Count > 0 Then
                    ' Clear removes the loaded rows from DT instead of marking them deleted, so
                    ' Update sends no DELETE for them; the explicit DELETE below removes them in
                    ' the database.
                    DT.Clear()
                End If

                Dim SQLstr_2 As String = ""

                SQLstr_2 = "DELETE FROM " & Tbl5Name & " WHERE " & Field5 & " = @Value5"

                Cmd = New SqlCommand(SQLstr_2, Conn)
                Cmd.Transaction = Trans
                If Field5_IS_String = True Then
                    Cmd.Parameters.Add("@Value5", SqlDbType.NVarChar).Value = If(Value5, "")
                Else
                    Cmd.Parameters.AddWithValue("@Value5", Value5)
                End If

                ' If GridView is Nothing or neither grid type, this DELETE still runs and no rows
                ' are inserted.
                Cmd.ExecuteNonQuery()

                If TypeOf (GridView) Is DataGridView Then

                    For RowIndex = 0 To GridView.Rows.Count - 1
                        ' The grid's blank entry row for new input is skipped so that it is not
                        ' inserted.
                        If GridView.Rows(RowIndex).IsNewRow Then Continue For
                        Dr = DT.NewRow

                        For ColIndex = 0 To GridView.Columns.Count - 1
                            For Each Col As DataColumn In DT.Columns
                                ' A grid column is mapped by its DataPropertyName, while its cell
                                ' is read by the column's Name; grid columns with no matching
                                ' table column are ignored.
                                If GridView.Columns(ColIndex).DataPropertyName = Col.ColumnName Then
                                    Dr.SetField(Col.ColumnName, GridView.Rows(RowIndex).Cells(GridView.Columns(ColIndex).Name).Value)
                                End If
                            Next
                        Next
                        DT.Rows.Add(Dr)
                        ' Update is called after each added row; because a successful Update
                        ' accepts changes, each call inserts only the newest row. Three grid rows
                        ' give three calls with one INSERT each.
                        DrCmdBuilder = New SqlCommandBuilder(Da)
                        Da.Update(DT)
                    Next

                ElseIf TypeOf (GridView) Is GridView Then
                    ' RowIndex is passed to GetRowCellValue as the row handle, counting from 0 to
                    ' RowCount - 1.
                    For RowIndex = 0 To GridView.RowCount - 1
                        Dr = DT.NewRow

                        For ColIndex = 0 To GridView.Columns.Count - 1
                            For Each Col As DataColumn In DT.Columns
                                If GridView.Columns(ColIndex).FieldName = Col.ColumnName Then
                                    ' The cell value is stored, not its formatted display text.
                                    Dr.SetField(Col.ColumnName, GridView.GetRowCellValue(RowIndex, GridView.Columns(ColIndex)))
                                End If
                            Next
                        Next
                        ' As in the DataGridView branch, each row is inserted by its own Update
                        ' call.
                        DT.Rows.Add(Dr)
                        DrCmdBuilder = New SqlCommandBuilder(Da)
                        Da.Update(DT)
                    Next
                End If

            End If

            ' Commit is reached only after every section has finished, so all five tables change
            ' together or none do.
            Trans.Commit()

            Return ""

        Catch ex As Exception
            ' The connection is closed before the rollback is attempted, and any error from the
            ' rollback is ignored; callers should treat any non-empty return value as a failure.
            If Conn.State = ConnectionState.Open Then Conn.Close()
            Try
                Trans.Rollback()
            Catch
            End Try
            Return ex.Message

        Finally
            ' Dispose runs on every exit, including the early not-found returns and the success
            ' path.
            Conn.Dispose()
        End Try
    End Function

#End Region

End Class
