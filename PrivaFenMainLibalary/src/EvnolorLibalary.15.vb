' Writes a data-entry form back to four related tables inside one SQL Server transaction. For each
' of the first three tables, and for the fourth unless LastTable_IS_DGV is set, the function
' selects the rows whose key column equals the given value, points Dr at the first one, passes
' each column whose name matches a control in Container to GetValueFromControls, and lets a
' SqlCommandBuilder write the changes. With LastTable_IS_DGV, the fourth table is handled as a
' detail list: its matching rows are deleted and re-inserted from a DataGridView or an XtraGrid
' view. All statements share one connection and transaction, so a failure at any step leaves the
' four tables unchanged.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports DevExpress.XtraGrid.Views.Grid
Imports PrivaFen.DGVLibalary

Partial Public Class EvnolorLibalary
    ''' <summary>
    ''' Saves one form record across four tables in one transaction. Returns "" on success, an
    ''' Arabic message when a row is missing, or the exception text otherwise. Any
    ''' non-empty result means nothing was committed.
    ''' </summary>
    Function UpdateRowMultiTable(ByVal Tbl1Name As String, ByVal Tbl2Name As String, ByVal Tbl3Name As String, ByVal Tbl4Name As String, ByVal Field1 As String, ByVal Field2 As String, ByVal Field3 As String, ByVal Field4 As String, ByVal Value1 As String, ByVal Value2 As String, ByVal Value3 As String, ByVal Value4 As String, ByVal Container As Control, Optional ByVal Field1_IS_String As Boolean = False, Optional ByVal Field2_IS_String As Boolean = False, Optional ByVal Field3_IS_String As Boolean = False, Optional ByVal Field4_IS_String As Boolean = False, Optional ByVal LastTable_IS_DGV As Boolean = False, Optional ByVal GridView As Object = Nothing) As String
        Dim MySQLCmd As String = ""
        Dim Dataada As New SqlClient.SqlDataAdapter
        Dim DT As New DataTable
        ' A new connection is built from SQLconn's connection string, so the transaction belongs
        ' to this call alone.
        Dim Conn As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        Dim SqlCmd As New SqlClient.SqlCommand
        Dim trn As SqlTransaction = Nothing
        Dim Dtbuilder As New SqlClient.SqlCommandBuilder
        Try
            If Conn.State = ConnectionState.Closed Then Conn.Open()
            ' Every command below must have its Transaction set to trn, because SqlClient refuses
            ' to run a command on a connection that has a pending local transaction unless the
            ' command is enlisted in it.
            trn = Conn.BeginTransaction()
            ' Table and field names are joined into the text, so they must be valid identifiers.
            ' Only the key value is sent as a parameter, and AddWithValue types it from the String
            ' argument.
            MySQLCmd = "SELECT * FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value"

            SqlCmd = New SqlClient.SqlCommand(MySQLCmd, Conn)
            SqlCmd.Transaction = trn
            SqlCmd.Parameters.AddWithValue("@Value", Value1)
            Dataada = New SqlClient.SqlDataAdapter(SqlCmd)
            DT = New DataTable
            Dataada.Fill(DT)
            ' A missing row also undoes earlier steps. For example, if table 3 has no match, the
            ' updates already made to tables 1 and 2 are rolled back.
            If DT.Rows.Count = 0 Then
                Try
                    trn.Rollback()
                Catch ex As Exception

                End Try
                Return "عذراً... هذا السجل غير موجود"
            End If
            ' Dr is set before GetValueFromControls runs. If several rows match, only the first is
            ' used.
            Dr = DT.Rows(0)
            Dim ctrls = GetAllControls(Container)
            For Each clm As DataColumn In DT.Columns
                For Each ctrl In ctrls
                    If ctrl.Name = clm.ColumnName Then
                        GetValueFromControls(clm, ctrl)
                    End If
                Next
            Next
            ' The builder derives its commands from the adapter's SELECT, which needs a primary
            ' key or unique column in the result. Update sends only rows that have changed, so if
            ' nothing changed, nothing is written.
            Dtbuilder = New SqlClient.SqlCommandBuilder(Dataada)
            Dataada.Update(DT)
            MySQLCmd = "SELECT * FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value"
            SqlCmd = New SqlClient.SqlCommand(MySQLCmd, Conn)
            SqlCmd.Transaction = trn
            SqlCmd.Parameters.AddWithValue("@Value", Value2)
            Dataada = New SqlClient.SqlDataAdapter(SqlCmd)
            DT = New DataTable
            Dataada.Fill(DT)
            If DT.Rows.Count = 0 Then
                Try
                    trn.Rollback()
                Catch ex As Exception

                End Try
                Return "عذراً... هذا السجل غير موجود"
            End If
            Dr = DT.Rows(0)
            ctrls = GetAllControls(Container)
            For Each clm As DataColumn In DT.Columns
                For Each ctrl In ctrls
                    If ctrl.Name = clm.ColumnName Then
                        GetValueFromControls(clm, ctrl)
                    End If
                Next
            Next
            Dtbuilder = New SqlClient.SqlCommandBuilder(Dataada)
            Dataada.Update(DT)

            MySQLCmd = "SELECT * FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value"
            SqlCmd = New SqlClient.SqlCommand(MySQLCmd, Conn)
            SqlCmd.Transaction = trn
            SqlCmd.Parameters.AddWithValue("@Value", Value3)
            Dataada = New SqlClient.SqlDataAdapter(SqlCmd)
            DT = New DataTable
            Dataada.Fill(DT)
            If DT.Rows.Count = 0 Then
                Try
                    trn.Rollback()
                Catch ex As Exception

                End Try
                Return "عذراً... هذا السجل غير موجود"
            End If
            Dr = DT.Rows(0)
            ctrls = GetAllControls(Container)
            For Each clm As DataColumn In DT.Columns
                For Each ctrl In ctrls
                    If ctrl.Name = clm.ColumnName Then
                        GetValueFromControls(clm, ctrl)
                    End If
                Next
            Next
            Dtbuilder = New SqlClient.SqlCommandBuilder(Dataada)
            Dataada.Update(DT)

            MySQLCmd = "SELECT * FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value"
            ' The fourth table is either one more form-bound row or a detail list taken from
            ' GridView.
            If LastTable_IS_DGV = False Then
                SqlCmd = New SqlClient.SqlCommand(MySQLCmd, Conn)
                SqlCmd.Transaction = trn
                SqlCmd.Parameters.AddWithValue("@Value", Value4)
                Dataada = New SqlClient.SqlDataAdapter(SqlCmd)
                DT = New DataTable
                Dataada.Fill(DT)
                If DT.Rows.Count = 0 Then
                    Try
                        trn.Rollback()
                    Catch ex As Exception

                    End Try
                    Return "عذراً... هذا السجل غير موجود"
                End If
                Dr = DT.Rows(0)
                ctrls = GetAllControls(Container)
                For Each clm As DataColumn In DT.Columns
                    For Each ctrl In ctrls
                        If ctrl.Name = clm.ColumnName Then
                            GetValueFromControls(clm, ctrl)
                        End If
                    Next
                Next
                Dtbuilder = New SqlClient.SqlCommandBuilder(Dataada)
                Dataada.Update(DT)
            ElseIf LastTable_IS_DGV = True Then
                SqlCmd = New SqlClient.SqlCommand(MySQLCmd, Conn)
                SqlCmd.Transaction = trn
                SqlCmd.Parameters.AddWithValue("@Value", Value4)
                Dataada = New SqlClient.SqlDataAdapter(SqlCmd)
                DT = New DataTable
                ' The fill runs before the delete so DT gets the table's schema and the adapter
                ' keeps its SELECT. Rows loaded here stay Unchanged, so Update never writes them
                ' back. There is no empty-result check, so a record with no detail rows yet is
                ' accepted.
                Dataada.Fill(DT)
                Dim msdacmd As String = ""
                msdacmd = "DELETE FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value"
                SqlCmd = New SqlClient.SqlCommand(msdacmd, Conn)
                SqlCmd.Transaction = trn
                SqlCmd.Parameters.AddWithValue("@Value", Value4)
                ' Every detail row for Value4 is removed, then each grid row is inserted again.
                SqlCmd.ExecuteNonQuery()
                If TypeOf (GridView) Is DataGridView Then
                    For p As Integer = 0 To GridView.Rows.Count - 1
                        ' The grid's blank new-entry row has no data and is skipped.
                        If GridView.Rows(p).IsNewRow Then Continue For
                        Dr = DT.NewRow
                        For i As Integer = 0 To GridView.Columns.Count - 1
                            For Each clm As DataColumn In DT.Columns
                                If GridView.Columns(i).DataPropertyName = clm.ColumnName Then
                                    ' Grid columns are matched to table columns by
                                    ' DataPropertyName, and the cell is read through the grid
                                    ' column's Name. A table column with no matching grid column
                                    ' keeps its default or DBNull.
                                    Dr.SetField(clm.ColumnName, GridView.Rows(p).Cells(GridView.Columns(i).Name).Value)
                                End If
                            Next
                        Next
                        DT.Rows.Add(Dr)
                        Dtbuilder = New SqlClient.SqlCommandBuilder(Dataada)
                        ' Update runs inside the loop. After each call the added row is accepted,
                        ' so the next call inserts only the newest row. For example, 3 grid rows
                        ' give 3 calls with one INSERT each.
                        Dataada.Update(DT)
                    Next
                ElseIf TypeOf (GridView) Is DevExpress.XtraGrid.Views.Grid.GridView Then
                    ' GridView is late-bound, so RowCount, Columns and GetRowCellValue are
                    ' resolved at run time against the XtraGrid view.
                    For p As Integer = 0 To GridView.RowCount - 1
                        Dr = DT.NewRow
                        For i As Integer = 0 To GridView.Columns.Count - 1
                            For Each clm As DataColumn In DT.Columns
                                If GridView.Columns(i).FieldName = clm.ColumnName Then
                                    ' Both the XtraGrid branch and the DataGridView branch store
                                    ' the raw cell value.
                                    Dr.SetField(clm.ColumnName, GridView.GetRowCellValue(p, GridView.Columns(i)))
                                End If
                            Next
                        Next
                        DT.Rows.Add(Dr)
                        Dtbuilder = New SqlClient.SqlCommandBuilder(Dataada)
                        Dataada.Update(DT)
                    Next
                End If
            End If
            ' The commit happens only after all four tables succeed, so an exception in any fill,
            ' delete or update reaches the Catch with nothing saved.
            trn.Commit()
            Return ""
        Catch ex As Exception
            If Conn.State = ConnectionState.Open Then Conn.Close()
            Try
                trn.Rollback()
            Catch ex1 As Exception

            End Try
            Return ex.Message
        Finally
            ' The Finally block disposes the connection on every exit, including the early returns
            ' for missing rows.
            Conn.Dispose()
        End Try
    End Function

End Class
