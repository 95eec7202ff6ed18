' Writes form, grid and DataTable data into SQL Server tables through SqlDataAdapter and
' SqlCommandBuilder. For each of seven tables in turn, the seven-table AddRowDeleteMultiTable
' selects the rows matching a key to get the column schema, deletes them, and inserts a new row.
' The new row is filled from named controls or, for the last table only, one row per grid row, and
' all of it runs in a single transaction. AddNewRowByDataTable inserts a DataTable's rows only
' when a lookup query returns nothing. UpdateRow converts a combined field/value string and hands
' off to another overload. Both AddRowDeleteMultiTable and AddNewRowByDataTable return an empty
' string on success and an error message otherwise.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.XtraEditors.Repository
Imports ICSharpCode.SharpZipLib.Zip


Partial Public Class EvnolorLibalary


#Region "Add , UpDate ,  Delete"

    ''' <summary>
    ''' حذف من عدة جداول مختلفة
    ''' </summary>
    ''' <param name="Tbl3Name">اسم الجدول</param>
    ''' <param name="Tbl2Name">اسم الجدول</param>
    ''' <param name="Value3">قيمة الحقل</param>
    ''' <param name="Container">الحاوية لعناصر شاشة البيانات</param>    
    ''' <param name="Value1">قيمة الحقل</param>
    ''' <param name="Tbl1Name">اسم الجدول</param>
    ''' <param name="Field5">اسم الحقل</param>
    ''' <param name="Value6">قيمة الحقل</param>
    ''' <param name="Tbl6Name">اسم الجدول</param>
    ''' <param name="Tbl4Name">اسم الجدول</param>
    ''' <param name="Value5">قيمة الحقل</param>
    ''' <param name="Value2">قيمة الحقل</param>
    ''' <param name="Field6">اسم الحقل</param>
    ''' <param name="Field1">اسم الحقل</param>
    ''' <param name="Field7">اسم الحقل</param>
    ''' <param name="Value4">قيمة الحقل</param>
    ''' <param name="Field2">اسم الحقل</param>
    ''' <param name="Field3">اسم الحقل</param>
    ''' <param name="Field4">اسم الحقل</param>
    ''' <param name="Field1_IS_String">هل الحقل String او Int</param>
    ''' <param name="Field2_IS_String">هل الحقل String او Int</param>
    ''' <param name="Tbl5Name">اسم الجدول</param>
    ''' <param name="Tbl7Name">اسم الجدول</param>
    ''' <param name="Field3_IS_String">هل الحقل String او Int</param>
    ''' <param name="Field4_IS_String">هل الحقل String او Int</param>
    ''' <param name="Field5_IS_String">هل الحقل String او Int</param>
    ''' <param name="Field6_IS_String">هل الحقل String او Int</param>
    ''' <param name="Field7_IS_String">هل الحقل String او Int</param>
    ''' <param name="Value7">قيمة الحقل</param>
    ''' <param name="LastTable_IS_DGV">هل الجدول الاخير هو نفسه جدول Grid View</param>
    ''' <param name="GridView">شاشة الجدول</param>
    Public Function AddRowDeleteMultiTable(ByVal Tbl1Name As String, ByVal Tbl2Name As String, ByVal Tbl3Name As String, ByVal Tbl4Name As String, ByVal Tbl5Name As String, ByVal Tbl6Name As String, ByVal Tbl7Name _
                As String, ByVal Field1 As String, ByVal Field2 As String, ByVal Field3 As String, ByVal Field4 As String, ByVal Field5 As String, ByVal Field6 As String, ByVal Field7 As String, ByVal Value1 As String, _
                ByVal Value2 As String, ByVal Value3 As String, ByVal Value4 As String, ByVal Value5 As String, ByVal Value6 As String, ByVal Value7 As String, ByVal Container As Control, Optional ByVal Field1_IS_String As Boolean = False, _
                     Optional ByVal Field2_IS_String As Boolean = False, Optional ByVal Field3_IS_String As Boolean = False, Optional ByVal Field4_IS_String As Boolean = False, Optional ByVal Field5_IS_String As Boolean = False,
                     Optional ByVal Field6_IS_String As Boolean = False, Optional ByVal Field7_IS_String As Boolean = False, _
                     Optional ByVal LastTable_IS_DGV As Boolean = False, Optional ByVal GridView As Object = Nothing) As String
        Dim sql As String = ""
        Dim da As New SqlDataAdapter
        Dim dt As New DataTable
        ' The transaction runs on a separate connection built from SQLconn's connection string, so
        ' SQLconn itself is never opened or changed here. Finally disposes this connection on
        ' every path, including the Return statements inside Try.
        Dim Conn As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        Dim cmd As New SqlClient.SqlCommand
        ' trans stays Nothing until BeginTransaction succeeds. If Open or BeginTransaction is what
        ' failed, the Rollback in Catch throws on Nothing and its own empty Catch absorbs that.
        Dim trans As SqlTransaction = Nothing
        Dim cmdb As New SqlCommandBuilder
        Try

            ' Open and BeginTransaction sit inside Try, so a failure to connect is returned as a
            ' message like any other error.
            If Conn.State = ConnectionState.Closed Then Conn.Open()
            trans = Conn.BeginTransaction
            ' Table 1 of 7. The key always travels as the @Value parameter, and a Nothing key
            ' becomes an empty string. For example, Value1 = Nothing deletes and replaces the rows
            ' whose Field1 equals ''.
            If Field1_IS_String = True Then sql = "SELECT * FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value" Else sql = "SELECT * FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value"
            cmd = New SqlClient.SqlCommand(sql, Conn)
            cmd.Parameters.AddWithValue("@Value", If(Value1, ""))
            ' Enlisting is required because the connection has a pending local transaction, and
            ' SqlClient refuses to run a command on it that is not enlisted.
            cmd.Transaction = trans
            da = New SqlDataAdapter(cmd)
            dt = New DataTable
            ' The SELECT runs before the DELETE so that dt gets the table's columns even when no
            ' row matches. The fetched rows stay Unchanged and are not sent again by Update.
            da.Fill(dt)
            If Field1_IS_String = True Then sql = "DELETE FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value" Else sql = "DELETE FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value"
            cmd = New SqlClient.SqlCommand(sql, Conn)
            cmd.Parameters.AddWithValue("@Value", If(Value1, ""))
            cmd.Transaction = trans
            ' The delete has to come before the insert, so the replacement row cannot clash with
            ' the old row on the same key.
            cmd.ExecuteNonQuery()

            ' Dr is a class member, not a local. It holds the new row while the loop below calls
            ' GetValueFromControls with only a column and a control.
            Dr = dt.NewRow
            ' GetValueFromControls is called once for each column/control pair whose names are
            ' equal. Columns with no such control are never passed to it, and controls with no
            ' matching column are ignored.
            Dim Ctrls As List(Of Control) = GetAllControls(Container)
            For Each Coloumn As DataColumn In dt.Columns
                For Each ctrl As Control In Ctrls
                    If ctrl.Name = Coloumn.ColumnName Then
                        GetValueFromControls(Coloumn, ctrl)
                    End If
                Next
            Next
            dt.Rows.Add(Dr)
            ' The builder attaches to da and derives the INSERT from its SELECT, taking that
            ' command's connection and transaction. Update therefore sends only the one Added row,
            ' and it does so inside trans.
            cmdb = New SqlClient.SqlCommandBuilder(da)
            da.Update(dt)

            ' Tables 2 to 6 repeat the same select, delete, fill and insert steps with their own
            ' table, key field and value. A failure in any of them also undoes the earlier tables
            ' when Catch rolls back.
            If Field2_IS_String = True Then sql = "SELECT * FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value" Else sql = "SELECT * FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value"
            cmd = New SqlClient.SqlCommand(sql, Conn)
            cmd.Parameters.AddWithValue("@Value", If(Value2, ""))
            cmd.Transaction = trans
            da = New SqlDataAdapter(cmd)
            dt = New DataTable
            da.Fill(dt)
            If Field2_IS_String = True Then sql = "DELETE FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value" Else sql = "DELETE FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value"
            cmd = New SqlClient.SqlCommand(sql, Conn)
            cmd.Parameters.AddWithValue("@Value", If(Value2, ""))
            cmd.Transaction = trans
            cmd.ExecuteNonQuery()
            Dr = dt.NewRow
            Dim Ctrls2 As List(Of Control) = GetAllControls(Container)
            For Each Coloumn As DataColumn In dt.Columns
                For Each ctrl As Control In Ctrls2
                    If ctrl.Name = Coloumn.ColumnName Then
                        GetValueFromControls(Coloumn, ctrl)
                    End If
                Next
            Next
            dt.Rows.Add(Dr)
            cmdb = New SqlClient.SqlCommandBuilder(da)
            da.Update(dt)

            If Field3_IS_String = True Then sql = "SELECT * FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value" Else sql = "SELECT * FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value"
            cmd = New SqlClient.SqlCommand(sql, Conn)
            cmd.Parameters.AddWithValue("@Value", If(Value3, ""))
            cmd.Transaction = trans
            da = New SqlDataAdapter(cmd)
            dt = New DataTable
            da.Fill(dt)
            If Field3_IS_String = True Then sql = "DELETE FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value" Else sql = "DELETE FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value"
            cmd = New SqlClient.SqlCommand(sql, Conn)
            cmd.Parameters.AddWithValue("@Value", If(Value3, ""))
            cmd.Transaction = trans
            cmd.ExecuteNonQuery()
            Dr = dt.NewRow
            Dim Ctrls3 As List(Of Control) = GetAllControls(Container)
            For Each Coloumn As DataColumn In dt.Columns
                For Each ctrl As Control In Ctrls3
                    If ctrl.Name = Coloumn.ColumnName Then
                        GetValueFromControls(Coloumn, ctrl)
                    End If

                Next
            Next
            dt.Rows.Add(Dr)
            cmdb = New SqlClient.SqlCommandBuilder(da)
            da.Update(dt)

            If Field4_IS_String = True Then sql = "SELECT * FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value" Else sql = "SELECT * FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value"
            cmd = New SqlClient.SqlCommand(sql, Conn)
            cmd.Parameters.AddWithValue("@Value", If(Value4, ""))
            cmd.Transaction = trans
            da = New SqlDataAdapter(cmd)
            dt = New DataTable
            da.Fill(dt)
            If Field4_IS_String = True Then sql = "DELETE FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value" Else sql = "DELETE FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value"
            cmd = New SqlClient.SqlCommand(sql, Conn)
            cmd.Parameters.AddWithValue("@Value", If(Value4, ""))
            cmd.Transaction = trans
            cmd.ExecuteNonQuery()

            Dr = dt.NewRow

            Dim Ctrls4 As List(Of Control) = GetAllControls(Container)
            For Each Coloumn As DataColumn In dt.Columns
                For Each ctrl As Control In Ctrls4
                    If ctrl.Name = Coloumn.ColumnName Then
                        GetValueFromControls(Coloumn, ctrl)
                    End If

                Next
            Next


            dt.Rows.Add(Dr)
            cmdb = New SqlClient.SqlCommandBuilder(da)
            da.Update(dt)

            If Field5_IS_String = True Then sql = "SELECT * FROM " & Tbl5Name & " WHERE " & Field5 & " = @Value" Else sql = "SELECT * FROM " & Tbl5Name & " WHERE " & Field5 & " = @Value"
            cmd = New SqlClient.SqlCommand(sql, Conn)
            cmd.Parameters.AddWithValue("@Value", If(Value5, ""))
            cmd.Transaction = trans
            da = New SqlDataAdapter(cmd)
            dt = New DataTable
            da.Fill(dt)
            If Field5_IS_String = True Then sql = "DELETE FROM " & Tbl5Name & " WHERE " & Field5 & " = @Value" Else sql = "DELETE FROM " & Tbl5Name & " WHERE " & Field5 & " = @Value"
            cmd = New SqlClient.SqlCommand(sql, Conn)
            cmd.Parameters.AddWithValue("@Value", If(Value5, ""))
            cmd.Transaction = trans
            cmd.ExecuteNonQuery()

            Dr = dt.NewRow

            Dim Ctrls5 As List(Of Control) = GetAllControls(Container)
            For Each Coloumn As DataColumn In dt.Columns
                For Each ctrl As Control In Ctrls5
                    If ctrl.Name = Coloumn.ColumnName Then
                        GetValueFromControls(Coloumn, ctrl)
                    End If

                Next
            Next
            dt.Rows.Add(Dr)
            cmdb = New SqlClient.SqlCommandBuilder(da)
            da.Update(dt)

            If Field6_IS_String = True Then sql = "SELECT * FROM " & Tbl6Name & " WHERE " & Field6 & " = @Value" Else sql = "SELECT * FROM " & Tbl6Name & " WHERE " & Field6 & " = @Value"
            cmd = New SqlClient.SqlCommand(sql, Conn)
            cmd.Parameters.AddWithValue("@Value", If(Value6, ""))
            cmd.Transaction = trans
            da = New SqlDataAdapter(cmd)
            dt = New DataTable
            da.Fill(dt)
            If Field6_IS_String = True Then sql = "DELETE FROM " & Tbl6Name & " WHERE " & Field6 & " = @Value" Else sql = "DELETE FROM " & Tbl6Name & " WHERE " & Field6 & " = @Value"
            cmd = New SqlClient.SqlCommand(sql, Conn)
            cmd.Parameters.AddWithValue("@Value", If(Value6, ""))
            cmd.Transaction = trans
            cmd.ExecuteNonQuery()
            Dr = dt.NewRow
            Dim Ctrls6 As List(Of Control) = GetAllControls(Container)
            For Each Coloumn As DataColumn In dt.Columns
                For Each ctrl As Control In Ctrls6
                    If ctrl.Name = Coloumn.ColumnName Then
                        GetValueFromControls(Coloumn, ctrl)
                    End If

                Next
            Next
            dt.Rows.Add(Dr)
            cmdb = New SqlClient.SqlCommandBuilder(da)
            da.Update(dt)

            ' Only the seventh table can be filled from a grid. Either way its matching rows are
            ' deleted first, so a grid with no data rows leaves the table with no rows for that
            ' key.
            If Field7_IS_String = True Then sql = "SELECT * FROM " & Tbl7Name & " WHERE " & Field7 & " = @Value" Else sql = "SELECT * FROM " & Tbl7Name & " WHERE " & Field7 & " = @Value"

            If LastTable_IS_DGV = False Then

                cmd = New SqlClient.SqlCommand(sql, Conn)
                cmd.Parameters.AddWithValue("@Value", If(Value7, ""))
                cmd.Transaction = trans
                da = New SqlDataAdapter(cmd)
                dt = New DataTable
                da.Fill(dt)
                If Field7_IS_String = True Then sql = "DELETE FROM " & Tbl7Name & " WHERE " & Field7 & " = @Value" Else sql = "DELETE FROM " & Tbl7Name & " WHERE " & Field7 & " = @Value"
                cmd = New SqlClient.SqlCommand(sql, Conn)
                cmd.Parameters.AddWithValue("@Value", If(Value7, ""))
                cmd.Transaction = trans
                cmd.ExecuteNonQuery()
                Dr = dt.NewRow
                Dim Ctrls7 As List(Of Control) = GetAllControls(Container)
                For Each Coloumn As DataColumn In dt.Columns

                    For Each ctrl As Control In Ctrls7
                        If ctrl.Name = Coloumn.ColumnName Then
                            GetValueFromControls(Coloumn, ctrl)
                        End If

                    Next
                Next
                dt.Rows.Add(Dr)
                cmdb = New SqlClient.SqlCommandBuilder(da)
                da.Update(dt)

            ElseIf LastTable_IS_DGV = True Then

                cmd = New SqlClient.SqlCommand(sql, Conn)
                cmd.Parameters.AddWithValue("@Value", If(Value7, ""))
                cmd.Transaction = trans
                da = New SqlDataAdapter(cmd)
                dt = New DataTable
                da.Fill(dt)
                If Field7_IS_String = True Then sql = "DELETE FROM " & Tbl7Name & " WHERE " & Field7 & " = @Value" Else sql = "DELETE FROM " & Tbl7Name & " WHERE " & Field7 & " = @Value"
                cmd = New SqlClient.SqlCommand(sql, Conn)
                cmd.Parameters.AddWithValue("@Value", If(Value7, ""))
                cmd.Transaction = trans
                cmd.ExecuteNonQuery()
                ' GridView is declared as Object, so Rows, Columns and the other members used
                ' below are resolved at run time. A value that is Nothing or of another type skips
                ' both branches, and nothing is inserted.
                If TypeOf (GridView) Is DataGridView Then
                    For i As Integer = 0 To GridView.Rows.Count - 1
                        ' The placeholder row for new entries is skipped. For example, with three
                        ' data rows plus that row, Rows.Count is 4 and i runs from 0 to 3. At i =
                        ' 3 the row is passed over, giving three inserts.
                        If GridView.Rows(i).IsNewRow Then Continue For
                        Dr = dt.NewRow

                        For ii As Integer = 0 To GridView.Columns.Count - 1
                            For Each Coloumn As DataColumn In dt.Columns
                                ' Each grid column feeds the table column named by its
                                ' DataPropertyName. Grid columns whose DataPropertyName matches no
                                ' table column write nothing.
                                If GridView.Columns(ii).DataPropertyName = Coloumn.ColumnName Then
                                    Dr.SetField(Coloumn.ColumnName, GridView.Rows(i).Cells(GridView.Columns(ii).Name).Value)
                                End If
                            Next
                        Next
                        dt.Rows.Add(Dr)
                        cmdb = New SqlClient.SqlCommandBuilder(da)
                        ' Update is called once per grid row. Rows already sent are no longer in
                        ' the Added state, so each grid row is inserted once. The first failing
                        ' row ends the loop, and Catch rolls back the whole transaction.
                        da.Update(dt)
                    Next


                ElseIf TypeOf (GridView) Is DevExpress.XtraGrid.Views.Grid.GridView Then
                    ' Here i runs up to RowCount - 1 and is passed to GetRowCellValue as a row
                    ' handle. Grid columns are matched to table columns by FieldName.
                    For i As Integer = 0 To GridView.RowCount - 1
                        Dr = dt.NewRow
                        For ii As Integer = 0 To GridView.Columns.Count - 1
                            For Each Coloumn As DataColumn In dt.Columns
                                If GridView.Columns(ii).FieldName = Coloumn.ColumnName Then
                                    Dr.SetField(Coloumn.ColumnName, GridView.GetRowCellValue(i, GridView.Columns(ii)))
                                End If
                            Next
                        Next
                        dt.Rows.Add(Dr)
                        cmdb = New SqlClient.SqlCommandBuilder(da)
                        da.Update(dt)
                    Next
                End If

            End If
            ' Commit is reached only after all seven tables succeed, and the empty string returned
            ' next signals success.
            trans.Commit()
            sql = ""
            Return sql
        Catch ex As Exception
            ' Closing the connection first ends the transaction on the server, so the Rollback
            ' below may throw. The empty Catch swallows that, and ex.Message, the original error,
            ' is what gets returned.
            If Conn.State = ConnectionState.Open Then Conn.Close()
            Try
                trans.Rollback()
            Catch
            End Try
            sql = ex.Message
            Return sql
        Finally
            Conn.Dispose()
        End Try

    End Function


    ''' <summary>
    ''' إضافة سطر جديد إذا لم يكن السجل موجوداً مسبقاً
    ''' </summary>
    ''' <param name="QueryString">لجلب سطر واحد من الجدول</param>
    ''' <param name="DtContainer">البيانات الجديدة المحملة في جدول DataTable</param>
    Public Function AddNewRowByDataTable(ByVal QueryString As String, ByVal DtContainer As DataTable) As String
        Dim Conn As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        ' Open sits before Try, so a failure to open the connection is thrown to the caller
        ' instead of being returned as a message.
        If Conn.State = ConnectionState.Closed Then Conn.Open()
        Try

            Dim da As New SqlDataAdapter(QueryString, Conn)
            Dim dt As New DataTable

            ' Any row returned by QueryString counts as the record already existing, and the
            ' method then returns a message without writing anything. With no rows, dt still gets
            ' the query's schema for the inserts below.
            da.Fill(dt)
            If dt.Rows.Count > 0 Then
                Return "عذراً... هذا السجل موجود مسبقا"
            End If
            ' Each source row becomes one new row, with columns copied when their names are equal.
            ' For example, dt columns A, B, C and DtContainer columns B, C, D copy B and C, leave
            ' A at its default and ignore D. An empty DtContainer inserts nothing and returns an
            ' empty string.
            For i = 0 To DtContainer.Rows.Count - 1
                Dr = dt.NewRow
                Dim DR2 = DtContainer.Rows(i)
                For Each Coloumn As DataColumn In dt.Columns
                    For Each COl2 In DtContainer.Columns
                        If COl2.ColumnName = Coloumn.ColumnName Then
                            Dr.SetField(Coloumn.ColumnName, DR2.Item(COl2.ColumnName))
                        End If
                    Next
                Next
                dt.Rows.Add(Dr)
            Next
            ' A single Update sends every added row as its own INSERT. No transaction is used, so
            ' if a later row fails, the rows already inserted stay in the table and the error
            ' message is returned.
            Dim cmdb As New SqlClient.SqlCommandBuilder(da)
            da.Update(dt)
            Return ""
        Catch ex As Exception
            If Conn.State = ConnectionState.Open Then Conn.Close()
            Return ex.Message
        Finally
            Conn.Dispose()
        End Try


    End Function


    ''' <summary>
    ''' التعديل على  سطر في جدول معين
    ''' </summary>
    ''' <param name="TableName">اسم الجدول</param>
    ''' <param name="CriteriaName">الفلتر</param>
    ''' <param name="CriteriaValue">القيمة للفلتر</param>
    ''' <param name="Field_and_Value">اسم الحقل والقيمة  المراد تعديلها</param>
    ''' <param name="Criteria_IS_String">هل قيمة الفلتر حرف او رقم</param>
    ''' <param name="RowsIndex">ترقيم السطر اذا اكثر من سطر واحد </param>
    Public Function UpdateRow(ByVal TableName As String, ByVal CriteriaName As String, ByVal CriteriaValue As String, ByVal Field_and_Value As String,
                              Optional ByVal Criteria_IS_String As Boolean = False, Optional ByVal RowsIndex As Integer = 0) As String
        ' ParseLegacyFieldValues converts the combined field/value string. The result goes to
        ' another UpdateRow overload, together with the other arguments unchanged.
        Try
            Return UpdateRow(TableName, CriteriaName, CriteriaValue, ParseLegacyFieldValues(Field_and_Value),
                             Criteria_IS_String, RowsIndex)
        Catch ex As Exception
            ' An exception from the conversion or the update is not rethrown. The caller instead
            ' receives what FieldFailure returns for that exception and this method's name.
            Return FieldFailure(ex, NameOf(UpdateRow))
        End Try
    End Function

#End Region


End Class
