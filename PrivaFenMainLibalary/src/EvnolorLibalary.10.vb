' Replaces data in four tables inside one SQL transaction: for each table it loads the rows whose
' key column equals a given value, deletes them, then inserts new data taken from the form. Tables
' one to three, and table four unless a grid is flagged, each get one new row. That row's columns
' are filled from controls under Container that share the column's name, through
' GetValueFromControls and the class-level row Dr. Table four can instead get one row per grid
' row, from a WinForms DataGridView or a DevExpress XtraGrid GridView. The caller gets an empty
' string when all four steps commit, or the exception message when any step fails.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class EvnolorLibalary



#Region "Connection Fields"
#End Region

    '-------------------------Methods-----------------------'

#Region "CRUD Transcation Methods"


    'Delete Multi Table
    Public Function AddRowDeleteMultiTable(ByVal Tbl1Name As String,
                                           ByVal Tbl2Name As String,
                                           ByVal Tbl3Name As String,
                                           ByVal Tbl4Name As String,
                                           ByVal Field1 As String,
                                           ByVal Field2 As String,
                                           ByVal Field3 As String,
                                           ByVal Field4 As String,
                                           ByVal Value1 As String,
                                           ByVal Value2 As String,
                                           ByVal Value3 As String,
                                           ByVal Value4 As String,
                                           ByVal Container As Windows.Forms.Control,
                                           Optional ByVal Field1_IS_String As Boolean = False,
                                           Optional ByVal Field2_IS_String As Boolean = False,
                                           Optional ByVal Field3_IS_String As Boolean = False,
                                           Optional ByVal Field4_IS_String As Boolean = False,
                                           Optional ByVal LastTable_IS_DGV As Boolean = False,
                                           Optional ByVal GridView As Object = Nothing) As String

        '-------------------------End Decleration-----------------------'

        'Save Get Status String ToReturn
        Dim GetStr As String = ""

        ' The adapter, table, command and builder made here are replaced for each table below.
        ' Only the connection lasts the whole call. Conn is a new SqlConnection built from the
        ' SQLconn string, so the transaction runs on its own connection and not on that shared
        ' object.
        Dim Adpater As New SqlDataAdapter
        Dim DT As New DataTable
        Dim Conn As New SqlConnection(Me.SQLconn.ConnectionString)

        Dim SQLComm As New SqlCommand
        ' Opening and BeginTransaction run inside the Try, so a failure here is returned as a
        ' message like any other.
        Dim transaction As SqlTransaction = Nothing

        Dim CommBuild As New SqlCommandBuilder

        Try
            If Conn.State = ConnectionState.Closed Then
                Conn.Open()
            End If
            ' Every command below must carry this transaction, because SqlClient refuses to run a
            ' command on a connection with a pending local transaction unless its Transaction is
            ' set.
            transaction = Conn.BeginTransaction()
            '------------------------------Table1--------------------------------------'
            GetStr = "SELECT * FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value1"

            SQLComm = New SqlCommand(GetStr, Conn) With {.Transaction = transaction}
            ' A Nothing value is sent as DBNull, and "Field = NULL" matches no row under the
            ' default ANSI_NULLS setting. So nothing is loaded or deleted, but the new row is
            ' still inserted.
            SQLComm.Parameters.AddWithValue("@Value1", If(Value1, CObj(DBNull.Value)))


            Adpater = New SqlDataAdapter(SQLComm)
            DT = New DataTable
            ' Filling before the delete gives DT the table's columns, so the new row has the right
            ' schema even when no row matched. The loaded rows stay Unchanged and are never
            ' written back.
            Adpater.Fill(DT)

            '-----------Deleted T1----------'

            GetStr = "DELETE FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value1"

            SQLComm = New SqlCommand(GetStr, Conn) With {.Transaction = transaction}
            SQLComm.Parameters.AddWithValue("@Value1", If(Value1, CObj(DBNull.Value)))
            ' Every row with the key value is removed. For example, three rows with Field1 = 42
            ' are all deleted here, though only one row is inserted afterwards.
            SQLComm.ExecuteNonQuery()

            '-----------Save Deleted in T1----------'

            Dr = DT.NewRow

            ' Controls are paired with columns by exact Name. A column with no same-named control
            ' keeps the new row's default value.
            Dim AllCountrols As List(Of System.Windows.Forms.Control) = GetAllControls(Container)

            For Each DC As DataColumn In DT.Columns
                For Each Cont In AllCountrols
                    If Cont.Name = DC.ColumnName Then
                        ' Dr has to be DT's new row before this loop, because that is the row
                        ' added to DT after the loop.
                        GetValueFromControls(DC, Cont)
                    End If
                Next
            Next


            DT.Rows.Add(Dr)
            ' The builder derives the INSERT from the adapter's SELECT command, which carries the
            ' transaction. The insert therefore runs in the same transaction as the delete above.
            CommBuild = New SqlCommandBuilder(Adpater)
            ' Only the Added row is sent, so this is one INSERT whatever Fill loaded.
            Adpater.Update(DT)

            '------------------------------End Table1--------------------------------------'

            '------------------------------Table2--------------------------------------'
            GetStr = "SELECT * FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value2"

            ' Table two repeats table one with Field2 and Value2. The controls are read again, so
            ' one named control feeds every table that has a column with that name.
            SQLComm = New SqlCommand(GetStr, Conn) With {.Transaction = transaction}
            SQLComm.Parameters.AddWithValue("@Value2", If(Value2, CObj(DBNull.Value)))


            Adpater = New SqlDataAdapter(SQLComm)
            DT = New DataTable
            Adpater.Fill(DT)

            '-----------Deleted T2----------'

            GetStr = "DELETE FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value2"

            SQLComm = New SqlCommand(GetStr, Conn) With {.Transaction = transaction}
            SQLComm.Parameters.AddWithValue("@Value2", If(Value2, CObj(DBNull.Value)))
            SQLComm.ExecuteNonQuery()

            '-----------Save Deleted in T2----------'

            Dr = DT.NewRow

            Dim AllCountrolsT2 As List(Of System.Windows.Forms.Control) = GetAllControls(Container)

            For Each DC As DataColumn In DT.Columns
                For Each Cont In AllCountrolsT2
                    If Cont.Name = DC.ColumnName Then
                        GetValueFromControls(DC, Cont)
                    End If
                Next
            Next

            DT.Rows.Add(Dr)
            CommBuild = New SqlCommandBuilder(Adpater)
            Adpater.Update(DT)

            '------------------------------End Table2--------------------------------------'

            '------------------------------Table3--------------------------------------'
            GetStr = "SELECT * FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value3"

            ' Table three follows the same select, delete, insert steps with Field3 and Value3.
            SQLComm = New SqlCommand(GetStr, Conn) With {.Transaction = transaction}
            SQLComm.Parameters.AddWithValue("@Value3", If(Value3, CObj(DBNull.Value)))


            Adpater = New SqlDataAdapter(SQLComm)
            DT = New DataTable
            Adpater.Fill(DT)

            '-----------Deleted T3----------'

            GetStr = "DELETE FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value3"

            SQLComm = New SqlCommand(GetStr, Conn) With {.Transaction = transaction}
            SQLComm.Parameters.AddWithValue("@Value3", If(Value3, CObj(DBNull.Value)))
            SQLComm.ExecuteNonQuery()

            '-----------Save Deleted in T3----------'

            Dr = DT.NewRow

            Dim AllCountrolsT3 As List(Of System.Windows.Forms.Control) = GetAllControls(Container)

            For Each DC As DataColumn In DT.Columns
                For Each Cont In AllCountrolsT3
                    If Cont.Name = DC.ColumnName Then
                        GetValueFromControls(DC, Cont)
                    End If
                Next
            Next

            DT.Rows.Add(Dr)
            CommBuild = New SqlCommandBuilder(Adpater)
            Adpater.Update(DT)

            '------------------------------End Table3--------------------------------------'

            '------------------------------Table4--------------------------------------'
            GetStr = "SELECT * FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value4"

            ' When LastTable_IS_DGV is False, table four is handled exactly like the first three.
            If LastTable_IS_DGV = False Then
                SQLComm = New SqlCommand(GetStr, Conn) With {.Transaction = transaction}
                SQLComm.Parameters.AddWithValue("@Value4", If(Value4, CObj(DBNull.Value)))


                Adpater = New SqlDataAdapter(SQLComm)
                DT = New DataTable
                Adpater.Fill(DT)

                '-----------Deleted T4----------'

                GetStr = "DELETE FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value4"

                SQLComm = New SqlCommand(GetStr, Conn) With {.Transaction = transaction}
                SQLComm.Parameters.AddWithValue("@Value4", If(Value4, CObj(DBNull.Value)))
                SQLComm.ExecuteNonQuery()

                '-----------Save Deleted in T4----------'

                Dr = DT.NewRow

                Dim AllCountrolsT4 As List(Of System.Windows.Forms.Control) = GetAllControls(Container)

                For Each DC As DataColumn In DT.Columns
                    For Each Cont In AllCountrolsT4
                        If Cont.Name = DC.ColumnName Then
                            GetValueFromControls(DC, Cont)
                        End If
                    Next
                Next

                DT.Rows.Add(Dr)
                CommBuild = New SqlCommandBuilder(Adpater)
                Adpater.Update(DT)

            ElseIf LastTable_IS_DGV = True Then
                ' In grid mode the old rows are still loaded and deleted first, and the grid sets
                ' how many rows are inserted. If GridView is neither grid type, or Nothing, table
                ' four is only deleted from.
                SQLComm = New SqlCommand(GetStr, Conn) With {.Transaction = transaction}
                SQLComm.Parameters.AddWithValue("@Value4", If(Value4, CObj(DBNull.Value)))

                Adpater = New SqlDataAdapter(SQLComm)
                DT = New DataTable
                Adpater.Fill(DT)

                '-----------Deleted T4----------'

                GetStr = "DELETE FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value4"

                SQLComm = New SqlCommand(GetStr, Conn) With {.Transaction = transaction}
                SQLComm.Parameters.AddWithValue("@Value4", If(Value4, CObj(DBNull.Value)))
                SQLComm.ExecuteNonQuery()
                '-----------Save Deleted in DGV_T4----------'
                If TypeOf GridView Is DataGridView Then

                    ' GridView is declared Object, so Rows, Columns and the cell reads are bound
                    ' at run time. Rows.Count includes the empty add-row, which IsNewRow skips.
                    For RowIndex As Integer = 0 To GridView.Rows.Count - 1
                        If GridView.Rows(RowIndex).IsNewRow Then Continue For
                        Dr = DT.NewRow
                        For ColIndex As Integer = 0 To GridView.Columns.Count - 1
                            For Each DC As DataColumn In DT.Columns
                                If GridView.Columns(ColIndex).DataPropertyName = DC.ColumnName Then
                                    ' Columns are paired with table columns by DataPropertyName,
                                    ' but the cell is looked up by the grid column's Name, so both
                                    ' must be set on each bound column.
                                    Dr.SetField(DC.ColumnName, GridView.Rows(RowIndex).Cells(GridView.Columns(ColIndex).Name).Value)
                                End If
                            Next
                        Next


                        DT.Rows.Add(Dr)
                        CommBuild = New SqlCommandBuilder(Adpater)
                        ' Calling Update once per row still inserts each row only once. After an
                        ' Update, the rows already sent become Unchanged, so three grid rows give
                        ' three INSERTs, not one plus two plus three.
                        Adpater.Update(DT)

                    Next

                ElseIf TypeOf GridView Is GridView Then

                    ' Indexes 0 to RowCount - 1 are passed to GetRowCellValue as row handles, and
                    ' columns are paired by FieldName.
                    For RowIndex As Integer = 0 To GridView.RowCount - 1
                        Dr = DT.NewRow
                        For ColIndex As Integer = 0 To GridView.Columns.Count - 1
                            For Each DC As DataColumn In DT.Columns
                                If GridView.Columns(ColIndex).FieldName = DC.ColumnName Then
                                    ' The XtraGrid branch stores raw cell values, not display text.
                                    Dr.SetField(DC.ColumnName, GridView.GetRowCellValue(RowIndex, GridView.Columns(ColIndex)))
                                End If
                            Next
                        Next


                        DT.Rows.Add(Dr)
                        CommBuild = New SqlCommandBuilder(Adpater)
                        Adpater.Update(DT)

                    Next
                End If

            End If

            '------------------------------End Table4--------------------------------------'

            transaction.Commit()
            ' GetStr held the last SQL text. It is cleared so that an empty string tells the
            ' caller the commit succeeded.
            GetStr = ""

        Catch ex As Exception
            ' The connection is closed before the rollback attempt. Any exception from Rollback is
            ' swallowed, including when transaction is still Nothing because Open or
            ' BeginTransaction failed, so the original error message is the one returned.
            If Conn.State = ConnectionState.Open Then Conn.Close()
            Try
                transaction.Rollback()
            Catch
            End Try
            GetStr = ex.Message
        Finally
            ' Disposing in Finally releases the connection on both the success path and the
            ' failure path.
            Conn.Dispose()
        End Try

        ' The return value is an empty string on success or the exception text on failure. No
        ' exception reaches the caller.
        Return GetStr

    End Function

#End Region

#Region "Customized Methods"


#End Region

End Class
