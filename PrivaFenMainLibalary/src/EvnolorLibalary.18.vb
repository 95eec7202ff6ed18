' Database helpers that edit rows by key and report the outcome as a string: an empty string on
' success, otherwise a fixed message or the exception's message. UpdateRowMultiTable visits seven
' tables in order inside one transaction. For each table it loads the rows matching a key, pairs
' the container's controls with columns of the same name, and writes the rows back through a
' command builder. The seventh table can instead be replaced wholesale from a grid.
' DeleteRowMultiTable deletes by key from two tables in one transaction, while
' DeleteRowByTableName and DeleteRowByQuery run a single statement without one.
Imports System.Data.SqlClient
Imports System.Management
Imports ICSharpCode.SharpZipLib
Imports ICSharpCode.SharpZipLib.Zip
Imports DevExpress.Utils

Partial Public Class EvnolorLibalary

#Region " -------- Database Process  -------- "

    ''' <summary>
    ''' Each TblN/FieldN/ValueN triple selects the rows of one table whose key column equals the
    ''' value. The tables are handled strictly from 1 to 7, and all of their writes share one
    ''' transaction. If any lookup finds no row, everything written for the earlier tables is rolled
    ''' back. For example, if table 3 returns zero rows, the updates already made to tables 1 and 2
    ''' are undone and the not-found message is returned.
    ''' </summary>
    Public Function UpdateRowMultiTable(ByVal Tbl1Name As String, ByVal Tbl2Name As String,
                                        ByVal Tbl3Name As String,
                                        ByVal Tbl4Name As String,
                                        ByVal Tbl5Name As String,
                                        ByVal Tbl6Name As String,
                                        ByVal Tbl7Name As String,
                                        ByVal Field1 As String,
                                        ByVal Field2 As String,
                                        ByVal Field3 As String,
                                        ByVal Field4 As String,
                                        ByVal Field5 As String,
                                        ByVal Field6 As String,
                                        ByVal Field7 As String,
                                        ByVal Value1 As String,
                                        ByVal Value2 As String,
                                        ByVal Value3 As String,
                                        ByVal Value4 As String,
                                        ByVal Value5 As String,
                                        ByVal Value6 As String,
                                        ByVal Value7 As String,
                                        ByVal Container As Control,
                                        Optional ByVal Field1_IS_String As Boolean = False,
                                        Optional ByVal Field2_IS_String As Boolean = False,
                                        Optional ByVal Field3_IS_String As Boolean = False,
                                        Optional ByVal Field4_IS_String As Boolean = False,
                                        Optional ByVal Field5_IS_String As Boolean = False,
                                        Optional ByVal Field6_IS_String As Boolean = False,
                                        Optional ByVal Field7_IS_String As Boolean = False,
                                        Optional ByVal LastTable_IS_DGV As Boolean = False,
                                        Optional ByVal GridView As Object = Nothing) As String


        Dim Sqlstr As String = ""
        Dim Da As New SqlDataAdapter
        Dim Dt As New DataTable
        ' Every call builds its own connection from SQLconn's connection string, and the Finally
        ' block disposes it, so no connection outlives the call.
        Dim SqlConnect As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        Dim Com As New SqlClient.SqlCommand
        Dim MyTrans As SqlTransaction = Nothing
        Dim Cb As New SqlCommandBuilder

        Try
            If SqlConnect.State = ConnectionState.Closed Then SqlConnect.Open()
            ' The transaction must exist before the first command, because every command below is
            ' enlisted in it and only the final Commit makes the seven tables' changes permanent.
            MyTrans = SqlConnect.BeginTransaction

            '--- Table Number 1 ------
            If Field1_IS_String = True Then
                Sqlstr = "SELECT * FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value1"
            Else
                Sqlstr = "SELECT * FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value1"
            End If
            Com = New SqlClient.SqlCommand(Sqlstr, SqlConnect)
            ' A Nothing value is sent as an empty string rather than as no parameter, so the query
            ' still runs and simply matches rows whose key is empty.
            Com.Parameters.AddWithValue("@Value1", If(Value1, ""))
            Com.Transaction = MyTrans
            Da = New SqlDataAdapter(Com)
            Dt = New DataTable
            Da.Fill(Dt)
            ' Zero matching rows aborts the whole operation rather than skipping this table, so a
            ' partial multi-table update is never committed.
            If Dt.Rows.Count = 0 Then
                Try : MyTrans.Rollback() : Catch : End Try
                Return "عذراً... هذا السجل غير موجود"
            Else
                Dr = Dt.Rows(0)
                ' The control list is rebuilt for every table, and each column is compared against
                ' every control, so a control whose name matches a column in several tables is
                ' read for each of them.
                Dim AllControllList As List(Of Control) = GetAllControls(Container)
                For Each C As DataColumn In Dt.Columns
                    For Each Ctrl As Control In AllControllList
                        ' Pairing is by exact equality of the control's Name and the column name;
                        ' columns with no same-named control are left as loaded.
                        If Ctrl.Name = C.ColumnName Then GetValueFromControls(C, Ctrl)
                    Next
                Next
                ' The builder derives the UPDATE/INSERT/DELETE commands that Da.Update needs from
                ' the SELECT above, so the select must return the table's key columns for the
                ' update to be generated.
                Cb = New SqlCommandBuilder(Da)
                ' Update sends only the rows whose state has changed since Fill, so if the
                ' controls changed nothing, no statement reaches the server for this table.
                Da.Update(Dt)
            End If

            '--- Table Number 2 ------
            If Field2_IS_String = True Then
                Sqlstr = "SELECT * FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value2"
            Else
                Sqlstr = "SELECT * FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value2"
            End If
            ' Tables 2 to 6 repeat the table 1 sequence with their own key and value, inside the
            ' same transaction.
            Com = New SqlClient.SqlCommand(Sqlstr, SqlConnect)
            Com.Parameters.AddWithValue("@Value2", If(Value2, ""))
            Com.Transaction = MyTrans
            Da = New SqlDataAdapter(Com)
            Dt = New DataTable
            Da.Fill(Dt)
            If Dt.Rows.Count = 0 Then
                Try : MyTrans.Rollback() : Catch : End Try
                Return "عذراً... هذا السجل غير موجود"
            Else
                Dr = Dt.Rows(0)
                Dim AllControllList As List(Of Control) = GetAllControls(Container)
                For Each C As DataColumn In Dt.Columns
                    For Each Ctrl As Control In AllControllList
                        If Ctrl.Name = C.ColumnName Then GetValueFromControls(C, Ctrl)
                    Next
                Next
                Cb = New SqlCommandBuilder(Da)
                Da.Update(Dt)
            End If

            '--- Table Number 3 ------
            If Field3_IS_String = True Then
                Sqlstr = "SELECT * FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value3"
            Else
                Sqlstr = "SELECT * FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value3"
            End If
            Com = New SqlClient.SqlCommand(Sqlstr, SqlConnect)
            Com.Parameters.AddWithValue("@Value3", If(Value3, ""))
            Com.Transaction = MyTrans
            Da = New SqlDataAdapter(Com)
            Dt = New DataTable
            Da.Fill(Dt)
            If Dt.Rows.Count = 0 Then
                Try : MyTrans.Rollback() : Catch : End Try
                Return "عذراً... هذا السجل غير موجود"
            Else
                Dr = Dt.Rows(0)
                Dim AllControllList As List(Of Control) = GetAllControls(Container)
                For Each C As DataColumn In Dt.Columns
                    For Each Ctrl As Control In AllControllList
                        If Ctrl.Name = C.ColumnName Then GetValueFromControls(C, Ctrl)
                    Next
                Next
                Cb = New SqlCommandBuilder(Da)
                Da.Update(Dt)
            End If

            '--- Table Number 4 ------
            If Field4_IS_String = True Then
                Sqlstr = "SELECT * FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value4"
            Else
                Sqlstr = "SELECT * FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value4"
            End If
            Com = New SqlClient.SqlCommand(Sqlstr, SqlConnect)
            Com.Parameters.AddWithValue("@Value4", If(Value4, ""))
            Com.Transaction = MyTrans
            Da = New SqlDataAdapter(Com)
            Dt = New DataTable
            Da.Fill(Dt)
            If Dt.Rows.Count = 0 Then
                Try : MyTrans.Rollback() : Catch : End Try
                Return "عذراً... هذا السجل غير موجود"
            Else
                Dr = Dt.Rows(0)
                Dim AllControllList As List(Of Control) = GetAllControls(Container)
                For Each C As DataColumn In Dt.Columns
                    For Each Ctrl As Control In AllControllList
                        If Ctrl.Name = C.ColumnName Then GetValueFromControls(C, Ctrl)
                    Next
                Next
                Cb = New SqlCommandBuilder(Da)
                Da.Update(Dt)
            End If

            '--- Table Number 5 ------
            If Field5_IS_String = True Then
                Sqlstr = "SELECT * FROM " & Tbl5Name & " WHERE " & Field5 & " = @Value5"
            Else
                Sqlstr = "SELECT * FROM " & Tbl5Name & " WHERE " & Field5 & " = @Value5"
            End If
            Com = New SqlClient.SqlCommand(Sqlstr, SqlConnect)
            Com.Parameters.AddWithValue("@Value5", If(Value5, ""))
            Com.Transaction = MyTrans
            Da = New SqlDataAdapter(Com)
            Dt = New DataTable
            Da.Fill(Dt)
            If Dt.Rows.Count = 0 Then
                Try : MyTrans.Rollback() : Catch : End Try
                Return "عذراً... هذا السجل غير موجود"
            Else
                Dr = Dt.Rows(0)
                Dim AllControllList As List(Of Control) = GetAllControls(Container)
                For Each C As DataColumn In Dt.Columns
                    For Each Ctrl As Control In AllControllList
                        If Ctrl.Name = C.ColumnName Then GetValueFromControls(C, Ctrl)
                    Next
                Next
                Cb = New SqlCommandBuilder(Da)
                Da.Update(Dt)
            End If

            '--- Table Number 6 ------
            If Field6_IS_String = True Then
                Sqlstr = "SELECT * FROM " & Tbl6Name & " WHERE " & Field6 & " = @Value6"
            Else
                Sqlstr = "SELECT * FROM " & Tbl6Name & " WHERE " & Field6 & " = @Value6"
            End If
            Com = New SqlClient.SqlCommand(Sqlstr, SqlConnect)
            Com.Parameters.AddWithValue("@Value6", If(Value6, ""))
            Com.Transaction = MyTrans
            Da = New SqlDataAdapter(Com)
            Dt = New DataTable
            Da.Fill(Dt)
            If Dt.Rows.Count = 0 Then
                Try : MyTrans.Rollback() : Catch : End Try
                Return "عذراً... هذا السجل غير موجود"
            Else
                Dr = Dt.Rows(0)
                Dim AllControllList As List(Of Control) = GetAllControls(Container)
                For Each C As DataColumn In Dt.Columns
                    For Each Ctrl As Control In AllControllList
                        If Ctrl.Name = C.ColumnName Then GetValueFromControls(C, Ctrl)
                    Next
                Next
                Cb = New SqlCommandBuilder(Da)
                Da.Update(Dt)
            End If

            '--- Table Number 7 ------
            If Field7_IS_String = True Then
                Sqlstr = "SELECT * FROM " & Tbl7Name & " WHERE " & Field7 & " = @Value7"
            Else
                Sqlstr = "SELECT * FROM " & Tbl7Name & " WHERE " & Field7 & " = @Value7"
            End If

            ' The seventh table has two modes: the normal single-record update like the tables
            ' above, or (LastTable_IS_DGV) deleting its matching rows and re-inserting one row per
            ' grid row.
            If LastTable_IS_DGV = False Then
                Com = New SqlClient.SqlCommand(Sqlstr, SqlConnect)
                Com.Parameters.AddWithValue("@Value7", If(Value7, ""))
                Com.Transaction = MyTrans
                Da = New SqlDataAdapter(Com)
                Dt = New DataTable
                Da.Fill(Dt)
                If Dt.Rows.Count = 0 Then
                    Try : MyTrans.Rollback() : Catch : End Try
                    Return "عذراً... هذا السجل غير موجود"
                Else
                    Dr = Dt.Rows(0)
                    Dim AllControllList As List(Of Control) = GetAllControls(Container)
                    For Each C As DataColumn In Dt.Columns
                        For Each Ctrl As Control In AllControllList
                            If Ctrl.Name = C.ColumnName Then GetValueFromControls(C, Ctrl)
                        Next
                    Next
                    Cb = New SqlCommandBuilder(Da)
                    Da.Update(Dt)
                End If

            ElseIf LastTable_IS_DGV = True Then '// firstly load the rows that are there now (they are replaced below)
                Com = New SqlClient.SqlCommand(Sqlstr, SqlConnect)
                Com.Parameters.AddWithValue("@Value7", If(Value7, ""))
                Com.Transaction = MyTrans
                Da = New SqlDataAdapter(Com)
                Dt = New DataTable
                ' This Fill is kept for the table schema, which the new rows below need. The
                ' existing rows are read only to be discarded.
                Da.Fill(Dt)
                If Dt.Rows.Count > 0 Then
                    ' Clear removes the rows from the DataTable without marking them Deleted, so
                    ' Da.Update will not issue DELETEs for them; the explicit DELETE statement
                    ' below does that work inside the transaction.
                    Dt.Clear()
                End If

                '// Delete it
                Dim Sql As String = ""
                If Field7_IS_String = True Then
                    Sql = "DELETE FROM " & Tbl7Name & " WHERE " & Field7 & " = @Value7"
                Else
                    Sql = "DELETE FROM " & Tbl7Name & " WHERE " & Field7 & " = @Value7"
                End If
                Com = New SqlClient.SqlCommand(Sql, SqlConnect)
                Com.Parameters.AddWithValue("@Value7", If(Value7, ""))
                Com.Transaction = MyTrans
                ' The delete runs even if the grid later supplies no rows, so a grid that is empty
                ' or of neither supported type leaves the table with no matching rows once the
                ' commit happens.
                Com.ExecuteNonQuery()

                '// InsertNewRows from DGV
                If TypeOf GridView Is DataGridView Then
                    For Row As Integer = 0 To GridView.Rows.Count - 1
                        Dr = Dt.NewRow
                        For Column As Integer = 0 To GridView.Columns.Count - 1
                            For Each C As DataColumn In Dt.Columns
                                ' A grid column feeds a table column only when its
                                ' DataPropertyName equals the column name. Table columns with no
                                ' such grid column stay at their default in the new row.
                                If GridView.Columns(Column).DataPropertyName = C.ColumnName Then
                                    Dr.SetField(C.ColumnName, GridView.Rows(Row).Cells(GridView.Columns(Column).Name).Value)
                                End If
                            Next
                        Next
                        Dt.Rows.Add(Dr)
                        Cb = New SqlCommandBuilder(Da)
                        ' Update runs once per grid row. After each call the inserted row is
                        ' accepted, so the next call inserts only the row just added. For example,
                        ' three grid rows give three Update calls, each issuing one INSERT.
                        Da.Update(Dt)
                    Next

                ElseIf TypeOf GridView Is DevExpress.XtraGrid.Views.Grid.GridView Then
                    For Row As Integer = 0 To GridView.RowCount - 1
                        Dr = Dt.NewRow
                        For Column As Integer = 0 To GridView.Columns.Count - 1
                            For Each C As DataColumn In Dt.Columns
                                ' For the DevExpress grid view, matching uses the column's
                                ' FieldName, and cell values are read by row handle through
                                ' GetRowCellValue.
                                If GridView.Columns(Column).FieldName = C.ColumnName Then
                                    Dr.SetField(C.ColumnName, GridView.GetRowCellValue(Row, GridView.Columns(Column)))
                                End If
                            Next
                        Next
                        Dt.Rows.Add(Dr)
                        Cb = New SqlCommandBuilder(Da)
                        Da.Update(Dt)
                    Next
                End If

            End If

            ' Commit is reached only after all seven tables succeeded. Until then none of the
            ' changes are visible outside the transaction.
            MyTrans.Commit()
            Return ""

        Catch ex As Exception
            ' Any exception from any table ends up here and is returned as its message text
            ' instead of being rethrown. Rollback is wrapped so that a failing rollback cannot
            ' replace that message.
            If SqlConnect.State = ConnectionState.Open Then SqlConnect.Close()
            Try : MyTrans.Rollback() : Catch : End Try
            Return ex.Message
        Finally
            SqlConnect.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deletes every row of TableName whose CriteriaName column equals CriteriaValue, as a single
    ''' statement with no transaction. Success is reported as an empty string whether or not any row
    ''' matched.
    ''' </summary>
    Public Function DeleteRowByTableName(ByVal TableName As String, ByVal CriteriaName As String,
                                           ByVal CriteriaValue As String,
                                           ByVal Container As Control,
                                           Optional ByVal Criteria_IS_String As Boolean = False) As String

        Dim SqlConnect As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        ' This Open runs before the Try, so a connection failure here reaches the caller as an
        ' exception instead of a returned message.
        If SqlConnect.State = ConnectionState.Closed Then SqlConnect.Open()

        Try
            If SqlConnect.State = ConnectionState.Closed Then SqlConnect.Open()

            Dim Sql As String = ""
            If Criteria_IS_String = True Then
                Sql = "DELETE  FROM " & TableName & " WHERE " & CriteriaName & " = @CriteriaValue"
            Else
                Sql = "DELETE  FROM " & TableName & " WHERE " & CriteriaName & " = @CriteriaValue"
            End If

            Dim Com As New SqlClient.SqlCommand(Sql, SqlConnect)
            ' A Nothing criteria value becomes an empty string, so the statement deletes the rows
            ' whose key is empty rather than failing.
            Com.Parameters.AddWithValue("@CriteriaValue", If(CriteriaValue, ""))
            Com.ExecuteNonQuery()
            Return ""

        Catch ex As Exception
            If SqlConnect.State = ConnectionState.Open Then SqlConnect.Close()
            Return ex.Message
        Finally
            SqlConnect.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Runs caller-supplied SQL text as-is with ExecuteNonQuery. It returns an empty string on
    ''' success and the exception message if the statement fails.
    ''' </summary>
    Public Function DeleteRowByQuery(ByVal QueryString As String) As String

        Dim SqlConnect As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        If SqlConnect.State = ConnectionState.Closed Then SqlConnect.Open()

        Try
            If SqlConnect.State = ConnectionState.Closed Then SqlConnect.Open()
            If QueryString.Contains("delete") Then Return "خطأ في إدخال أمر الحذف"

            ' The text is executed without parameters or a transaction, so whatever the statement
            ' changes is applied immediately.
            Dim Com As New SqlClient.SqlCommand(QueryString, SqlConnect)
            Com.ExecuteNonQuery()
            Return ""

        Catch ex As Exception
            If SqlConnect.State = ConnectionState.Open Then SqlConnect.Close()
            Return ex.Message
        Finally
            SqlConnect.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deletes the rows matching Value1 from the first table and then those matching Value2 from
    ''' the second, inside one transaction, so either both deletes persist or neither does.
    ''' </summary>
    Public Function DeleteRowMultiTable(ByVal Tbl1Name As String, ByVal Tbl2Name As String,
                                        ByVal Field1 As String, ByVal Field2 As String,
                                        ByVal Value1 As String, ByVal Value2 As String,
                                        ByVal Container As Control,
                                        Optional ByVal Field1_IS_String As Boolean = False, Optional ByVal Field2_IS_String As Boolean = False) As String

        Dim Sqlstr As String = ""
        Dim Da As New SqlDataAdapter
        Dim Dt As New DataTable
        Dim SqlConnect As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        Dim Com As New SqlClient.SqlCommand
        Dim MyTrans As SqlTransaction = Nothing
        Dim Cb As New SqlCommandBuilder

        Try
            If SqlConnect.State = ConnectionState.Closed Then SqlConnect.Open()
            MyTrans = SqlConnect.BeginTransaction

            '--- Table Number 1 ------
            If Field1_IS_String = True Then
                Sqlstr = "DELETE FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value1"
            Else
                Sqlstr = "DELETE FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value1"
            End If
            Com = New SqlClient.SqlCommand(Sqlstr, SqlConnect)
            Com.Parameters.AddWithValue("@Value1", If(Value1, ""))
            Com.Transaction = MyTrans
            ' The affected-row count is not checked, so a key that matches nothing in either table
            ' still counts as success.
            Com.ExecuteNonQuery()

            '--- Table Number 2 ------
            If Field2_IS_String = True Then
                Sqlstr = "DELETE FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value2"
            Else
                Sqlstr = "DELETE FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value2"
            End If
            Com = New SqlClient.SqlCommand(Sqlstr, SqlConnect)
            Com.Parameters.AddWithValue("@Value2", If(Value2, ""))
            Com.Transaction = MyTrans
            Com.ExecuteNonQuery()
            ' The commit follows the second delete. A failure in that delete rolls back the first
            ' one as well through the Catch below.
            MyTrans.Commit()
            Return ""

        Catch ex As Exception
            If SqlConnect.State = ConnectionState.Open Then SqlConnect.Close()
            ' After a failure the transaction is rolled back and the error text returned; a
            ' rollback error is swallowed so the original message is kept.
            Try : MyTrans.Rollback() : Catch : End Try
            Return ex.Message
        Finally
            SqlConnect.Dispose()
        End Try

    End Function

#End Region

End Class
