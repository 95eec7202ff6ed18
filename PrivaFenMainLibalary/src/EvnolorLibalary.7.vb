' Inserts one new record into six tables inside a single SQL Server transaction and reports the
' outcome as a string. For each table in turn it selects rows whose key field equals the given
' value. If any row matches, it rolls back everything done so far and returns the duplicate
' message. Otherwise it builds a row by matching the table's columns to same-named controls under
' Container and saves it through an adapter. When LastTable_IS_DGV is set, the sixth table is
' filled from the rows of a grid instead. The transaction commits only after all six steps
' succeed.
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports ICSharpCode.SharpZipLib.Checksums
Imports ICSharpCode.SharpZipLib.Zip
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports System.ComponentModel
Imports System.Net.Sockets
Imports System.Drawing.Text
Imports System.Management

Partial Public Class EvnolorLibalary

#Region "Add New Rows"


    ''' <summary>
    ''' Returns an empty string on success and a non-empty message on any failure, so callers must
    ''' test the text rather than catch exceptions. Each TblNName pairs with FieldN and ValueN by
    ''' position. GridView is read only when LastTable_IS_DGV is True.
    ''' </summary>
    Function AddNewRowMultiTable(ByVal Tbl1Name As String, ByVal Tbl2Name As String, ByVal Tbl3Name As String, ByVal Tbl4Name As String, ByVal Tbl5Name As String, ByVal Tbl6Name As String, ByVal Field1 As String, ByVal Field2 As String, ByVal Field3 As String, ByVal Field4 As String, ByVal Field5 As String, ByVal Field6 As String, ByVal Value1 As String, ByVal Value2 As String, ByVal Value3 As String, ByVal Value4 As String, ByVal Value5 As String, ByVal Value6 As String, ByVal Container As Control, Optional ByVal Field1_IS_String As Boolean = False,
                                 Optional ByVal Field2_IS_String As Boolean = False, Optional ByVal Field3_IS_String As Boolean = False, Optional ByVal Field4_IS_String As Boolean = False,
                                 Optional ByVal Field5_IS_String As Boolean = False, Optional ByVal Field6_IS_String As Boolean = False, Optional ByVal LastTable_IS_DGV As Boolean = False, Optional ByVal GridView As Object = Nothing) As String

        Dim SQLstr As String = ""
        Dim DA As SqlDataAdapter = New SqlDataAdapter
        Dim DT As DataTable = New DataTable

        ' A private connection built from SQLconn's connection string, so the transaction here
        ' stays separate from the shared connection; the Finally block disposes it.
        Dim SQLconn_AddNewRow As SqlConnection = New SqlConnection(SQLconn.ConnectionString)

        Dim Cmd As SqlCommand = New SqlCommand
        Dim tran As SqlTransaction = Nothing

        Dim SQLcmd As SqlCommandBuilder = New SqlCommandBuilder

        Try
            If SQLconn_AddNewRow.State = ConnectionState.Closed Then SQLconn_AddNewRow.Open()
            ' Every command below joins this transaction, so a rejection at table 4, for example,
            ' also undoes the rows already saved to tables 1 to 3.
            tran = SQLconn_AddNewRow.BeginTransaction

            ' Table and field names are joined into the text, while the key value goes in as a
            ' parameter; for example, Tbl1Name "Customers", Field1 "Id" and Value1 "42" give
            ' "SELECT * FROM Customers WHERE Id = @Value" with @Value = "42".
            SQLstr = "SELECT * FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value"

            Cmd = New SqlCommand(SQLstr, SQLconn_AddNewRow)
            Cmd.Parameters.AddWithValue("@Value", Value1)
            Cmd.Transaction = tran
            DA = New SqlDataAdapter(Cmd)
            DT = New DataTable

            ' Filling the table also gives it the full column schema, which the control matching
            ' and the new row depend on, even when no rows come back.
            DA.Fill(DT)

            ' Any existing row with that key counts as a duplicate; the rollback sits in its own
            ' Try so that a failure there still lets the message be returned.
            If DT.Rows.Count > 0 Then
                Try
                    tran.Rollback()
                Catch ex As Exception
                End Try
                Return "عذراً... هذا السجل موجود مسبقا"
            End If


            ' Dr is not a local variable, so the row under construction is state shared with the
            ' rest of the class; a fresh row is created before each table's matching loop.
            Dr = DT.NewRow

            ' The controls are collected from Container for each table, and each DataTable column
            ' is linked to a control whose Name equals the column name exactly; a column with no
            ' such control keeps its default value in the new row.
            Dim controlList As List(Of Control) = GetAllControls(Container)

            For Each column As DataColumn In DT.Columns
                For Each ctrl As Control In controlList
                    If ctrl.Name = column.ColumnName Then
                        GetValueFromControls(column, ctrl)
                    End If
                Next
            Next

            DT.Rows.Add(Dr)

            ' The command builder derives the INSERT from the adapter's SELECT, so DA.Update can
            ' write the added row without hand-written SQL.
            SQLcmd = New SqlCommandBuilder(DA)

            DA.Update(DT)

            ' Tables 2 through 5 repeat the same check, build and save sequence with their own
            ' name, field and value, and all of them read the same Container.
            SQLstr = "SELECT * FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value"

            Cmd = New SqlCommand(SQLstr, SQLconn_AddNewRow)
            Cmd.Parameters.AddWithValue("@Value", Value2)
            Cmd.Transaction = tran
            DA = New SqlDataAdapter(Cmd)
            DT = New DataTable

            DA.Fill(DT)

            If DT.Rows.Count > 0 Then
                Try
                    tran.Rollback()
                Catch ex As Exception
                End Try
                Return "عذراً... هذا السجل موجود مسبقا"
            End If

            Dr = DT.NewRow

            Dim controlList2 As List(Of Control) = GetAllControls(Container)

            For Each column As DataColumn In DT.Columns
                For Each ctrl As Control In controlList2

                    If ctrl.Name = column.ColumnName Then
                        GetValueFromControls(column, ctrl)
                    End If

                Next
            Next

            DT.Rows.Add(Dr)

            SQLcmd = New SqlCommandBuilder(DA)

            DA.Update(DT)

            SQLstr = "SELECT * FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value"

            Cmd = New SqlCommand(SQLstr, SQLconn_AddNewRow)
            Cmd.Parameters.AddWithValue("@Value", Value3)
            Cmd.Transaction = tran
            DA = New SqlDataAdapter(Cmd)
            DT = New DataTable

            DA.Fill(DT)

            If DT.Rows.Count > 0 Then
                Try
                    tran.Rollback()
                Catch ex As Exception
                End Try
                Return "عذراً... هذا السجل موجود مسبقا"
            End If

            Dr = DT.NewRow

            Dim controlList3 As List(Of Control) = GetAllControls(Container)

            For Each column As DataColumn In DT.Columns
                For Each ctrl As Control In controlList3
                    If ctrl.Name = column.ColumnName Then
                        GetValueFromControls(column, ctrl)
                    End If
                Next
            Next

            DT.Rows.Add(Dr)

            SQLcmd = New SqlCommandBuilder(DA)

            DA.Update(DT)

            SQLstr = "SELECT * FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value"

            Cmd = New SqlCommand(SQLstr, SQLconn_AddNewRow)
            Cmd.Parameters.AddWithValue("@Value", Value4)
            Cmd.Transaction = tran
            DA = New SqlDataAdapter(Cmd)
            DT = New DataTable

            DA.Fill(DT)

            If DT.Rows.Count > 0 Then
                Try
                    tran.Rollback()
                Catch ex As Exception
                End Try
                Return "عذراً... هذا السجل موجود مسبقا"
            End If

            Dr = DT.NewRow

            Dim controlList4 As List(Of Control) = GetAllControls(Container)

            For Each column As DataColumn In DT.Columns
                For Each ctrl As Control In controlList4
                    If ctrl.Name = column.ColumnName Then
                        GetValueFromControls(column, ctrl)
                    End If
                Next
            Next

            DT.Rows.Add(Dr)

            SQLcmd = New SqlCommandBuilder(DA)

            DA.Update(DT)

            SQLstr = "SELECT * FROM " & Tbl5Name & " WHERE " & Field5 & " = @Value"

            Cmd = New SqlCommand(SQLstr, SQLconn_AddNewRow)
            Cmd.Parameters.AddWithValue("@Value", Value5)
            Cmd.Transaction = tran
            DA = New SqlDataAdapter(Cmd)
            DT = New DataTable

            DA.Fill(DT)

            If DT.Rows.Count > 0 Then
                Try
                    tran.Rollback()
                Catch ex As Exception
                End Try
                Return "عذراً... هذا السجل موجود مسبقا"
            End If

            Dr = DT.NewRow

            Dim controlList5 As List(Of Control) = GetAllControls(Container)

            For Each column As DataColumn In DT.Columns
                For Each ctrl As Control In controlList5
                    If ctrl.Name = column.ColumnName Then
                        GetValueFromControls(column, ctrl)
                    End If
                Next
            Next

            DT.Rows.Add(Dr)

            SQLcmd = New SqlCommandBuilder(DA)

            DA.Update(DT)

            ' The sixth table gets the same duplicate check on Field6 and Value6 in both branches;
            ' only the source of the new rows differs.
            SQLstr = "SELECT * FROM " & Tbl6Name & " WHERE " & Field6 & " = @Value"

            If LastTable_IS_DGV = False Then

                Cmd = New SqlCommand(SQLstr, SQLconn_AddNewRow)
                Cmd.Parameters.AddWithValue("@Value", Value6)
                Cmd.Transaction = tran
                DA = New SqlDataAdapter(Cmd)
                DT = New DataTable

                DA.Fill(DT)

                If DT.Rows.Count > 0 Then
                    Try
                        tran.Rollback()
                    Catch ex As Exception
                    End Try
                    Return "عذراً... هذا السجل موجود مسبقا"
                End If

                Dr = DT.NewRow

                Dim controlList6 As List(Of Control) = GetAllControls(Container)

                For Each column As DataColumn In DT.Columns
                    For Each ctrl As Control In controlList6
                        If ctrl.Name = column.ColumnName Then
                            GetValueFromControls(column, ctrl)
                        End If
                    Next
                Next

                DT.Rows.Add(Dr)

                SQLcmd = New SqlCommandBuilder(DA)

                DA.Update(DT)
            ElseIf LastTable_IS_DGV = True Then

                ' In this branch the key check on Value6 still runs, but the rows saved come from
                ' the grid's cells, not from Container.
                Cmd = New SqlCommand(SQLstr, SQLconn_AddNewRow)
                Cmd.Parameters.AddWithValue("@Value", Value6)
                Cmd.Transaction = tran
                DA = New SqlDataAdapter(Cmd)
                DT = New DataTable

                DA.Fill(DT)

                If DT.Rows.Count > 0 Then
                    Try
                        tran.Rollback()
                    Catch ex As Exception
                    End Try
                    Return "عذراً... هذا السجل موجود مسبقا"
                End If

                ' GridView is typed as Object, so its members are late-bound and dispatched on its
                ' runtime type. If it is neither grid type, the sixth table gets no rows, yet the
                ' transaction still commits.
                If TypeOf GridView Is DataGridView Then
                    For i As Integer = 0 To GridView.Rows.Count - 1
                        ' The placeholder row a DataGridView shows for user entry holds no data
                        ' and is skipped.
                        If GridView.Rows(i).IsNewRow Then Continue For
                        Dr = DT.NewRow
                        For j As Integer = 0 To GridView.Columns.Count - 1
                            For Each column As DataColumn In DT.Columns
                                ' Grid columns are matched to table columns by DataPropertyName,
                                ' the bound field name, rather than by header or column Name; the
                                ' cell is then read through the column's Name.
                                If GridView.Columns(j).DataPropertyName = column.ColumnName Then
                                    Dr.SetField(column.ColumnName, GridView.Rows(i).Cells(GridView.Columns(j).Name).Value)
                                End If
                            Next
                        Next

                        DT.Rows.Add(Dr)

                        SQLcmd = New SqlCommandBuilder(DA)

                        ' Update runs once per grid row. After each call the saved rows count as
                        ' unchanged, so the next call inserts only the row just added.
                        DA.Update(DT)
                    Next

                ElseIf TypeOf GridView Is GridView Then

                    ' The DevExpress view is walked from 0 to RowCount - 1, with each index used
                    ' directly as the row handle for GetRowCellValue.
                    For i As Integer = 0 To GridView.RowCount - 1
                        Dr = DT.NewRow
                        For j As Integer = 0 To GridView.Columns.Count - 1
                            For Each column As DataColumn In DT.Columns
                                ' Here the match is made on FieldName, the view's bound field.
                                If GridView.Columns(j).FieldName = column.ColumnName Then
                                    ' Stores the cell's underlying value, not its display text
                                    ' as formatted on screen.
                                    Dr.SetField(column.ColumnName, GridView.GetRowCellValue(i, GridView.Columns(j)))
                                End If
                            Next
                        Next

                        DT.Rows.Add(Dr)

                        SQLcmd = New SqlCommandBuilder(DA)

                        DA.Update(DT)
                    Next

                End If

            End If

            ' The commit is reached only when no table reported a duplicate and nothing threw, so
            ' all six inserts are kept together or none are.
            tran.Commit()

            Return ""

        Catch ex As Exception

            If SQLconn_AddNewRow.State = ConnectionState.Open Then SQLconn_AddNewRow.Close()

            Try
                tran.Rollback()
            Catch ex_2 As Exception
            End Try

            ' The exception's own message is returned to the caller in place of the duplicate
            ' text, so the two failure kinds can be told apart only by their wording.
            Return ex.Message

        Finally
            ' The connection is disposed on every path, including the early duplicate returns,
            ' because those returns pass through the Finally block.
            SQLconn_AddNewRow.Dispose()
        End Try

    End Function


#End Region

End Class
