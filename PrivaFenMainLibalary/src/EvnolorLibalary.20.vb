' Looks up rows in two or three tables by a key value for each, and pushes the results into a
' form. For a single row, each column is passed to GetValueFromfield for every control under
' Container whose Name equals the column name; the last table may instead fill a grid. Both
' overloads use one connection, query the tables strictly in order, and stop before the later
' tables if the first lookup finds nothing. Each step overwrites DR with the row being processed,
' so afterwards DR holds the last row read. The return value is an empty string on success,
' otherwise a message string for the caller.
Imports Microsoft.VisualBasic.ApplicationServices

Partial Public Class EvnolorLibalary


    ''' <summary>
    ''' Two-table form. Value1 and Value2 are sent as SQL parameters, with a null value becoming an
    ''' empty string. Table and field names go into the query text exactly as given.
    ''' </summary>
    Public Function GetDataRowMultiTable(Tbl1Name As String, Tbl2Name As String, Field1 As String, Field2 As String, Value1 As String, Value2 As String, ByVal Container As Control, Optional Field1_IS_String As Boolean = False, Optional Field2_IS_String As Boolean = False, Optional LastTable_IS_DGV As Boolean = False, Optional GridControl As Object = Nothing) As String
        Dim Conn As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        ' The Finally block below disposes the connection on every exit from the Try, including
        ' the early return when no record is found.
        If Conn.State = ConnectionState.Closed Then Conn.Open()
        Try
            Dim S As String = ""
            If Field1_IS_String Then
                S = "SELECT * FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value1"
            Else
                S = "SELECT * FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value1"
            End If
            Dim Da As New SqlClient.SqlDataAdapter(S, Conn)
            Da.SelectCommand.Parameters.AddWithValue("@Value1", If(Value1, ""))
            Dim Dt As New DataTable
            Da.Fill(Dt)
            ' Only the first table is required. If it has no matching row, the call returns a
            ' fixed message and the later tables are never queried. If several rows match, only
            ' row 0 is used.
            If Dt.Rows.Count = 0 Then
                Return "عذراً... هذا السجل غير موجود"
            End If
            DR = Dt.Rows(0)
            ' The controls under Container are collected once. The nested loop calls
            ' GetValueFromfield for each pair of column and control with equal names. Columns with
            ' no same-named control are skipped.
            Dim AllControlsList As List(Of Control) = GetAllControls(Container)
            For Each dc As DataColumn In Dt.Columns
                For Each VCTRL As Control In AllControlsList
                    If VCTRL.Name = dc.ColumnName Then
                        GetValueFromfield(dc, VCTRL, "", Nothing)
                    End If
                Next
            Next
            '_______________________________________________________________________________
            If Field2_IS_String Then
                S = "SELECT * FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value2"
            Else
                S = "SELECT * FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value2"
            End If

            ' When this flag is False, the last table is handled like the first, as a single row
            ' matched against controls.
            If LastTable_IS_DGV = False Then
                Da = New SqlClient.SqlDataAdapter(S, Conn)
                Da.SelectCommand.Parameters.AddWithValue("@Value2", If(Value2, ""))
                Dt = New DataTable
                Da.Fill(Dt)
                ' An empty result here is not an error, and nothing is passed to the controls for
                ' this table. This pass runs after the first one. So if both tables have a column
                ' named, say, Notes, the control named Notes is passed to GetValueFromfield twice,
                ' and the second table's column is the last one handed over.
                If Dt.Rows.Count > 0 Then
                    DR = Dt.Rows(0)
                    Dim AllControlsList2 As List(Of Control) = GetAllControls(Container)
                    For Each dc As DataColumn In Dt.Columns
                        For Each VCTRL As Control In AllControlsList2
                            If VCTRL.Name = dc.ColumnName Then
                                GetValueFromfield(dc, VCTRL, "", Nothing)
                            End If
                        Next
                    Next
                End If
            ElseIf LastTable_IS_DGV = True Then

                Da = New SqlClient.SqlDataAdapter(S, Conn)
                Da.SelectCommand.Parameters.AddWithValue("@Value2", If(Value2, ""))
                Dt = New DataTable
                Da.Fill(Dt)
                ' GridControl is typed Object, so the grid members below are late-bound. If it is
                ' Nothing or neither grid type, the query still runs, nothing is displayed, and
                ' the call still returns success.
                If TypeOf (GridControl) Is DataGridView Then
                    ' Clearing first keeps grid row i aligned with data row i, because Rows.Add
                    ' appends one grid row for each data row.
                    GridControl.Rows.Clear()
                    If Dt.Rows.Count > 0 Then
                        For i = 0 To Dt.Rows.Count - 1
                            DR = Dt.Rows(i)
                            GridControl.Rows.Add()
                            For z As Integer = 0 To GridControl.Columns.Count - 1
                                For Each dc As DataColumn In Dt.Columns
                                    ' A cell is set only when its column's DataPropertyName equals
                                    ' a data column name and the field is not DBNull. Null fields
                                    ' leave the new cell unset. For example, 3 data rows and a
                                    ' grid column whose DataPropertyName is Qty produce 3 grid
                                    ' rows, each with its Qty cell copied from the row's Qty
                                    ' field.
                                    If GridControl.Columns(z).DataPropertyName = dc.ColumnName And Not IsDBNull(DR(dc.ColumnName)) Then
                                        GridControl.Rows(i).Cells(GridControl.Columns(z).Name).Value = DR(dc.ColumnName)
                                    End If
                                Next
                            Next
                        Next
                    End If
                ElseIf TypeOf (GridControl) Is DevExpress.XtraGrid.Views.Grid.GridView Then
                    ' The DevExpress view gets the whole table as its DataSource instead of copied
                    ' cells, so its columns bind by field name on the view's side.
                    GridControl.DataSource = Dt
                End If
            End If
        Catch ex As Exception
            ' Any exception, including SQL errors from wrong table or field names, is returned as
            ' its message and not rethrown. The caller must treat any non-empty result as failure.
            Return ex.Message
        Finally
            Conn.Dispose()
        End Try
        ' An empty string means all queries ran, even if the later tables returned no rows.
        Return ""
    End Function

    ''' <summary>
    ''' Three-table form. It follows the same steps as the two-table version. The second table is
    ''' always matched to controls, and only the third can go to a grid.
    ''' </summary>
    Public Function GetDataRowMultiTable(Tbl1Name As String, Tbl2Name As String,
                                ByVal Tbl3Name As String, ByVal Field1 As String,
                                  ByVal Field2 As String, ByVal Field3 As String,
                                   ByVal Value1 As String,
                                    ByVal Value2 As String, ByVal Value3 As String,
                                   ByVal Container As Control, Optional Field1_IS_String As Boolean = False,
                                   Optional Field2_IS_String As Boolean = False,
                                   Optional Field3_IS_String As Boolean = False,
                                   Optional LastTable_IS_DGV As Boolean = False,
                                   Optional GridControl As Object = Nothing) As String
        Dim Conn As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        If Conn.State = ConnectionState.Closed Then Conn.Open()
        Try
            Dim S As String = ""
            If Field1_IS_String Then
                S = "SELECT * FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value1"
            Else
                S = "SELECT * FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value1"
            End If
            Dim Da As New SqlClient.SqlDataAdapter(S, Conn)
            Da.SelectCommand.Parameters.AddWithValue("@Value1", If(Value1, ""))
            Dim Dt As New DataTable
            Da.Fill(Dt)
            ' As in the two-table form, a missing first row ends the call before the second and
            ' third tables are touched.
            If Dt.Rows.Count = 0 Then
                Return "عذراً... هذا السجل غير موجود"
            End If
            DR = Dt.Rows(0)
            Dim AllControlsList As List(Of Control) = GetAllControls(Container)
            For Each dc As DataColumn In Dt.Columns
                For Each VCTRL As Control In AllControlsList
                    If VCTRL.Name = dc.ColumnName Then
                        GetValueFromfield(dc, VCTRL, "", Nothing)
                    End If
                Next
            Next
            '_______________________________________________________________________________
            If Field2_IS_String Then
                S = "SELECT * FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value2"
            Else
                S = "SELECT * FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value2"
            End If
            Da = New SqlClient.SqlDataAdapter(S, Conn)
            Da.SelectCommand.Parameters.AddWithValue("@Value2", If(Value2, ""))
            Dt = New DataTable
            Da.Fill(Dt)
            ' A missing second row does not stop the call; the third table is still queried and
            ' processed.
            If Dt.Rows.Count > 0 Then
                DR = Dt.Rows(0)
                Dim AllControlsList2 As List(Of Control) = GetAllControls(Container)
                For Each dc As DataColumn In Dt.Columns
                    For Each VCTRL As Control In AllControlsList2
                        If VCTRL.Name = dc.ColumnName Then
                            GetValueFromfield(dc, VCTRL, "", Nothing)
                        End If
                    Next
                Next
            End If
            '_______________________________________________________________________________
            If Field3_IS_String Then
                S = "SELECT * FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value3"
            Else
                S = "SELECT * FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value3"
            End If

            ' The third table either fills same-named controls from its first row or, when the
            ' flag is True, goes to GridControl.
            If LastTable_IS_DGV = False Then
                Da = New SqlClient.SqlDataAdapter(S, Conn)
                Da.SelectCommand.Parameters.AddWithValue("@Value3", If(Value3, ""))
                Dt = New DataTable
                Da.Fill(Dt)
                If Dt.Rows.Count > 0 Then
                    DR = Dt.Rows(0)
                    Dim AllControlsList2 As List(Of Control) = GetAllControls(Container)
                    For Each dc As DataColumn In Dt.Columns
                        For Each VCTRL As Control In AllControlsList2
                            If VCTRL.Name = dc.ColumnName Then
                                GetValueFromfield(dc, VCTRL, "", Nothing)
                            End If
                        Next
                    Next
                End If
            ElseIf LastTable_IS_DGV = True Then

                Da = New SqlClient.SqlDataAdapter(S, Conn)
                Da.SelectCommand.Parameters.AddWithValue("@Value3", If(Value3, ""))
                Dt = New DataTable
                Da.Fill(Dt)
                ' Same grid handling as the two-table form: clear the grid, add one row per data
                ' row, and copy the non-null fields whose names match a column's DataPropertyName.
                If TypeOf (GridControl) Is DataGridView Then
                    GridControl.Rows.Clear()
                    If Dt.Rows.Count > 0 Then
                        For i = 0 To Dt.Rows.Count - 1
                            DR = Dt.Rows(i)
                            GridControl.Rows.Add()
                            For z As Integer = 0 To GridControl.Columns.Count - 1
                                For Each dc As DataColumn In Dt.Columns
                                    If GridControl.Columns(z).DataPropertyName = dc.ColumnName And Not IsDBNull(DR(dc.ColumnName)) Then
                                        GridControl.Rows(i).Cells(GridControl.Columns(z).Name).Value = DR(dc.ColumnName)
                                    End If
                                Next
                            Next
                        Next
                    End If
                ElseIf TypeOf (GridControl) Is DevExpress.XtraGrid.Views.Grid.GridView Then
                    GridControl.DataSource = Dt
                End If
            End If
        Catch ex As Exception
            ' Errors from any of the three queries come back as the exception message. Controls
            ' already handled by earlier tables keep what they were given.
            Return ex.Message
        Finally
            Conn.Dispose()
        End Try
        Return ""
    End Function

End Class
