' Inserts one new record into each of four tables inside a single SQL Server transaction, first
' checking that no row in each table already has the given key value. For each table, a SELECT
' filtered on the key field fills a DataTable. A new row then takes its values from controls in
' Container whose names match its columns, and a SqlCommandBuilder generates the INSERT that
' Update sends. In grid mode the fourth table instead receives one row per grid row. The
' transaction is committed only after all four writes succeed; the function returns an empty
' string on success, otherwise the fixed duplicate message or the exception text.
Imports System.Data.SqlClient
Imports System.Globalization
Imports DevExpress.XtraEditors
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Partial Public Class EvnolorLibalary
#Region "Function For Sub Forms With More Than Table Events"
#Region "Basic Function For Sub Forms With More Than Table Events"
    ''' <summary>
    ''' The Field*_IS_String flags choose each table's key parameter type. GridView is read only
    ''' when LastTable_IS_DGV is True, so a caller passing a grid must also set that flag.
    ''' </summary>
    Public Function AddNewRowMultiTable(ByVal Tbl1Name As String, ByVal Tbl2Name As String, ByVal Tbl3Name As String, ByVal Tbl4Name As String, ByVal Field1 As String, ByVal Field2 As String, ByVal Field3 As String, ByVal Field4 As String, ByVal Value1 As String, ByVal Value2 As String, ByVal Value3 As String, ByVal Value4 As String, ByVal Container As Control, Optional ByVal Field1_IS_String As Boolean = False, Optional ByVal Field2_IS_String As Boolean = False, Optional ByVal Field3_IS_String As Boolean = False, Optional ByVal Field4_IS_String As Boolean = False, Optional ByVal LastTable_IS_DGV As Boolean = False, Optional ByVal GridView As Object = Nothing) As String
        Dim BasicSql As String = ""
        Dim da As New SqlDataAdapter
        Dim dt As New DataTable
        Dim concn As New SqlConnection(SQLconn.ConnectionString)
        Dim cmd As New SqlCommand
        ' trans stays Nothing if Open or BeginTransaction throws; the Rollback in the Catch then
        ' fails on Nothing and that error is swallowed.
        Dim trans As SqlTransaction = Nothing
        Dim builder As New SqlCommandBuilder
        Try
            If concn.State = ConnectionState.Closed Then concn.Open()
            trans = concn.BeginTransaction
            'Start First Table ...
            'Check If Record Not Exist IN Table1
            BasicSql = "SELECT * FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value"
            cmd = New SqlCommand(BasicSql, concn)
            If Field1_IS_String = True Then
                cmd.Parameters.Add("@Value", SqlDbType.NVarChar).Value = If(Value1, "")
            Else
                ' Non-string keys are parsed with the invariant culture, where a comma is a group
                ' separator: "12.5" gives 12.5, but "12,5" gives 125. A Nothing or non-numeric
                ' value throws, the Catch returns its message, and inserts already made into
                ' earlier tables are rolled back.
                cmd.Parameters.Add("@Value", SqlDbType.Decimal).Value = Decimal.Parse(Value1, CultureInfo.InvariantCulture)
            End If
            cmd.Transaction = trans
            da = New SqlDataAdapter(cmd)
            dt = New DataTable
            da.Fill(dt)
            ' A match in any of the four tables ends the call, and the rollback also undoes
            ' inserts already made into earlier tables.
            If dt.Rows.Count > 0 Then
                Try
                    trans.Rollback()
                Catch
                End Try
                Return "عذراً... هذا السجل موجود مسبقا"
            End If
            'Add New Record For Table1
            Dr = dt.NewRow
            ' The same Container is scanned for every table, so one control feeds a same-named
            ' column in each table that has it.
            Dim ControlsList As List(Of Control) = GetAllControls(Container)
            For Each c As DataColumn In dt.Columns
                For Each ctr As Control In ControlsList
                    If ctr.Name = c.ColumnName Then
                        GetValueFromControls(c, ctr)
                    End If
                Next
            Next
            dt.Rows.Add(Dr)
            ' The builder must be created after da is bound to the new cmd, because it derives the
            ' INSERT from that SELECT. Update then sends only the single Added row.
            builder = New SqlCommandBuilder(da)
            da.Update(dt)
            'Start Second Table ...
            'Check If Record Not Exist IN Table2
            BasicSql = "SELECT * FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value"
            cmd = New SqlCommand(BasicSql, concn)
            If Field2_IS_String = True Then
                cmd.Parameters.Add("@Value", SqlDbType.NVarChar).Value = If(Value2, "")
            Else
                cmd.Parameters.Add("@Value", SqlDbType.Decimal).Value = Decimal.Parse(Value2, CultureInfo.InvariantCulture)
            End If
            cmd.Transaction = trans
            da = New SqlDataAdapter(cmd)
            dt = New DataTable
            da.Fill(dt)
            If dt.Rows.Count > 0 Then
                Try
                    trans.Rollback()
                Catch
                End Try
                Return "عذراً... هذا السجل موجود مسبقا"
            End If
            'Add New Record For Table2
            Dr = dt.NewRow
            Dim ControlsList2 As List(Of Control) = GetAllControls(Container)
            For Each c As DataColumn In dt.Columns
                For Each ctr As Control In ControlsList2
                    If ctr.Name = c.ColumnName Then
                        GetValueFromControls(c, ctr)
                    End If
                Next
            Next
            dt.Rows.Add(Dr)
            builder = New SqlCommandBuilder(da)
            da.Update(dt)
            'Start Third Table ...
            'Check If Record Not Exist IN Table3
            BasicSql = "SELECT * FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value"
            cmd = New SqlCommand(BasicSql, concn)
            If Field3_IS_String = True Then
                cmd.Parameters.Add("@Value", SqlDbType.NVarChar).Value = If(Value3, "")
            Else
                cmd.Parameters.Add("@Value", SqlDbType.Decimal).Value = Decimal.Parse(Value3, CultureInfo.InvariantCulture)
            End If
            cmd.Transaction = trans
            da = New SqlDataAdapter(cmd)
            dt = New DataTable
            da.Fill(dt)
            If dt.Rows.Count > 0 Then
                Try
                    trans.Rollback()
                Catch
                End Try
                Return "عذراً... هذا السجل موجود مسبقا"
            End If
            'Add New Record For Table3
            Dr = dt.NewRow
            Dim ControlsList3 As List(Of Control) = GetAllControls(Container)
            For Each c As DataColumn In dt.Columns
                For Each ctr As Control In ControlsList3
                    If ctr.Name = c.ColumnName Then
                        GetValueFromControls(c, ctr)
                    End If
                Next
            Next
            dt.Rows.Add(Dr)
            builder = New SqlCommandBuilder(da)
            da.Update(dt)
            'Start Forth Table ...
            'Check If Record Not Exist IN Table4
            BasicSql = "SELECT * FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value"
            ' The parameter is built once, before the branch, so a bad Value4 fails before either
            ' path runs its SELECT. Each path adds it to exactly one command.
            Dim Param4 As SqlParameter
            If Field4_IS_String = True Then
                Param4 = New SqlParameter("@Value", SqlDbType.NVarChar) With {.Value = If(Value4, "")}
            Else
                Param4 = New SqlParameter("@Value", SqlDbType.Decimal) With {.Value = Decimal.Parse(Value4, CultureInfo.InvariantCulture)}
            End If
            If LastTable_IS_DGV = False Then
                cmd = New SqlCommand(BasicSql, concn)
                cmd.Parameters.Add(Param4)
                cmd.Transaction = trans
                da = New SqlDataAdapter(cmd)
                dt = New DataTable
                da.Fill(dt)
                If dt.Rows.Count > 0 Then
                    Try
                        trans.Rollback()
                    Catch
                    End Try
                    Return "عذراً... هذا السجل موجود مسبقا"
                End If
                'Add New Record For Table4
                Dr = dt.NewRow
                Dim ControlsList4 As List(Of Control) = GetAllControls(Container)
                For Each c As DataColumn In dt.Columns
                    For Each ctr As Control In ControlsList4
                        If ctr.Name = c.ColumnName Then
                            GetValueFromControls(c, ctr)
                        End If
                    Next
                Next
                dt.Rows.Add(Dr)
                builder = New SqlCommandBuilder(da)
                da.Update(dt)
            ElseIf LastTable_IS_DGV = True Then
                cmd = New SqlCommand(BasicSql, concn)
                cmd.Parameters.Add(Param4)
                cmd.Transaction = trans
                da = New SqlDataAdapter(cmd)
                dt = New DataTable
                da.Fill(dt)
                ' In grid mode Value4 is checked once against the table; the key values inside the
                ' grid rows are not checked before they are inserted.
                If dt.Rows.Count > 0 Then
                    Try
                        trans.Rollback()
                    Catch
                    End Try
                    Return "عذراً... هذا السجل موجود مسبقا"
                End If
                'Add New Records For Table4 From The Grid
                If TypeOf GridView Is DataGridView Then
                    For i As Integer = 0 To GridView.Rows.Count - 1
                        ' The DataGridView placeholder row for new entries holds no data, and
                        ' without this skip it would be inserted as an empty row.
                        If GridView.Rows(i).IsNewRow Then Continue For
                        Dr = dt.NewRow
                        For j As Integer = 0 To GridView.Columns.Count - 1
                            For Each c As DataColumn In dt.Columns
                                If GridView.Columns(j).DataPropertyName = c.ColumnName Then
                                    ' A grid column whose DataPropertyName names no table column
                                    ' is ignored, and table columns with no matching grid column
                                    ' stay unset.
                                    Dr.SetField(c.ColumnName, GridView.Rows(i).Cells(GridView.Columns(j).Name).Value)
                                End If
                            Next
                        Next
                        dt.Rows.Add(Dr)
                        builder = New SqlCommandBuilder(da)
                        ' Update runs after each row and inserts only the row added in that pass.
                        ' For example, 4 filled rows plus the placeholder row give 4 single-row
                        ' INSERTs.
                        da.Update(dt)
                    Next
                ElseIf TypeOf GridView Is GridView Then
                    ' There is no placeholder check in this branch; each index from 0 to RowCount
                    ' - 1 is passed to GetRowCellValue as the row handle.
                    For i As Integer = 0 To CInt(GridView.RowCount - 1)
                        Dr = dt.NewRow
                        For j As Integer = 0 To CInt(GridView.Columns.Count - 1)
                            For Each c As DataColumn In dt.Columns
                                If GridView.Columns(j).FieldName = c.ColumnName Then
                                    Dr.SetField(c.ColumnName, GridView.GetRowCellValue(i, GridView.Columns(j)))
                                End If
                            Next
                        Next
                        dt.Rows.Add(Dr)
                        builder = New SqlCommandBuilder(da)
                        da.Update(dt)
                    Next
                End If
            End If
            ' The empty string is the success signal that callers test for, distinct from the
            ' duplicate message and the exception text.
            trans.Commit()
            Return ""
        Catch w As Exception
            ' Closing the connection ends the pending transaction on the server, so the Rollback
            ' that follows may throw. That error is swallowed, so the original message is still
            ' returned.
            If concn.State = ConnectionState.Open Then concn.Close()
            Try
                trans.Rollback()
            Catch
            End Try
            Return w.Message
        Finally
            ' Dispose runs on every path, including the early duplicate returns, which roll back
            ' but do not close the connection themselves.
            concn.Dispose()
        End Try

    End Function
#End Region

#End Region

End Class
