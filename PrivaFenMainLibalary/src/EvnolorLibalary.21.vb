' Loads one record that is spread over several tables into a form. Each overload queries a primary
' table and then three or four more, each by its own column and value, and calls GetValueFromfield
' for every control under Container whose Name equals a returned column name. Tables are read in
' argument order on one connection, so when two tables share a column name, the later table's call
' comes last for that control. Each row is stored in the class field Dr before its controls are
' visited. The last table can instead feed a DataGridView or a DevExpress GridView. An empty
' return string means success; any other return is a message for the user.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Management
Imports System.Security.Cryptography
Imports ICSharpCode.SharpZipLib.Core
Imports ICSharpCode.SharpZipLib.Zip
Imports DevExpress.XtraEditors
Partial Public Class EvnolorLibalary
#Region "جلب البيانات الرئيسية"
    ''' <summary>
    ''' Returns "" when the primary table matched, the not-found message when it returned no rows,
    ''' or the exception's Message when a step inside the Try throws, so callers test the string
    ''' instead of catching. Table and field names go into the SQL text exactly as given, so they
    ''' must be valid identifiers in the database. Each Value is bound as a parameter.
    ''' </summary>
    Public Function GetDataRowMultiTable(Tbl1Name As String, Tbl2Name As String, Tbl3Name As String, Tbl4Name As String,
                                        Field1 As String, Field2 As String, Field3 As String, Field4 As String,
                                        Value1 As String, Value2 As String, Value3 As String, Value4 As String, Container As Control,
                                        Optional ByVal Field1_IS_String As Boolean = False, Optional Field2_IS_String As Boolean = False,
                                        Optional Field3_IS_String As Boolean = False, Optional Field4_IS_String As Boolean = False, Optional ByVal LastTable_IS_DGV As Boolean = False, Optional ByVal GridControl As Object = Nothing) As String
        Dim Conn As New SqlConnection(SQLconn.ConnectionString)
        ' Open is outside the Try, so a connection failure is thrown to the caller rather than
        ' returned as a message.
        If Conn.State = ConnectionState.Closed Then Conn.Open()
        Try
            'اول جدول بالاساس
            Dim Sql As String = ""
            ' Both branches build the same statement, so the flag does not change the query. The
            ' value is always sent as a string parameter, so a non-numeric Value compared with a
            ' numeric column fails conversion on the server and comes back as the error message.
            If Field1_IS_String Then
                Sql = "SELECT * FROM " + Tbl1Name + " WHERE " + Field1 + " = @Value1"
            Else
                Sql = "SELECT * FROM " + Tbl1Name + " WHERE " + Field1 + " = @Value1"
            End If
            Dim Ds As New SqlDataAdapter(Sql, Conn)
            ' If(Value1, "") turns Nothing into an empty string. A Nothing value would leave the
            ' parameter unsupplied and make the query fail.
            Ds.SelectCommand.Parameters.AddWithValue("@Value1", If(Value1, ""))
            Dim Dt As New DataTable
            Ds.Fill(Dt)
            ' Only the primary table decides whether the record exists. An empty result stops here
            ' before any control is touched, while empty secondary tables below are simply
            ' skipped.
            If Dt.Rows.Count = 0 Then
                Return "عذراً... هذا السجل غير موجود"
            Else
                ' Only the first row is used, even if the key matches several. Dr is overwritten
                ' again by each later table that returns a row.
                Dr = Dt.Rows(0)
                ' Controls are gathered once per table and matched by exact Name against each
                ' column. A column with no matching control is ignored.
                Dim AllContrls = GetAllControls(Container)
                For Each column As DataColumn In Dt.Columns
                    For Each Ctrl As Control In AllContrls
                        If Ctrl.Name = column.ColumnName Then
                            GetValueFromfield(column, Ctrl, "", Nothing)
                        End If
                    Next
                Next
            End If
            'ثاني جدول ثانوي
            If Field2_IS_String Then
                Sql = "SELECT * FROM " + Tbl2Name + " WHERE " + Field2 + " = @Value2"
            Else
                Sql = "SELECT * FROM " + Tbl2Name + " WHERE " + Field2 + " = @Value2"
            End If
            Ds = New SqlDataAdapter(Sql, Conn)
            Ds.SelectCommand.Parameters.AddWithValue("@Value2", If(Value2, ""))
            Dt = New DataTable
            Ds.Fill(Dt)
            ' A secondary table with no matching row leaves the controls as the earlier tables set
            ' them; nothing is cleared.
            If Dt.Rows.Count > 0 Then
                Dr = Dt.Rows(0)
                Dim AllContrls = GetAllControls(Container)
                For Each column As DataColumn In Dt.Columns
                    For Each Ctrl As Control In AllContrls
                        If Ctrl.Name = column.ColumnName Then
                            GetValueFromfield(column, Ctrl, "", Nothing)
                        End If
                    Next
                Next
            End If
            'ثالث جدول ثانوي
            If Field3_IS_String Then
                Sql = "SELECT * FROM " + Tbl3Name + " WHERE " + Field3 + " = @Value3"
            Else
                Sql = "SELECT * FROM " + Tbl3Name + " WHERE " + Field3 + " = @Value3"
            End If
            Ds = New SqlDataAdapter(Sql, Conn)
            Ds.SelectCommand.Parameters.AddWithValue("@Value3", If(Value3, ""))
            Dt = New DataTable
            Ds.Fill(Dt)
            If Dt.Rows.Count > 0 Then
                Dr = Dt.Rows(0)
                Dim AllContrls = GetAllControls(Container)
                For Each column As DataColumn In Dt.Columns
                    For Each Ctrl As Control In AllContrls
                        If Ctrl.Name = column.ColumnName Then
                            GetValueFromfield(column, Ctrl, "", Nothing)
                        End If
                    Next
                Next
            End If
            'رابع وأخير جدول ثانوي
            If Field4_IS_String Then
                Sql = "SELECT * FROM " + Tbl4Name + " WHERE " + Field4 + " = @Value4"
            Else
                Sql = "SELECT * FROM " + Tbl4Name + " WHERE " + Field4 + " = @Value4"
            End If
            ' With LastTable_IS_DGV False, the fourth table is handled like the other secondary
            ' tables. With True, its rows go to GridControl and no form control is visited.
            If Not LastTable_IS_DGV Then
                Ds = New SqlDataAdapter(Sql, Conn)
                Ds.SelectCommand.Parameters.AddWithValue("@Value4", If(Value4, ""))
                Dt = New DataTable
                Ds.Fill(Dt)
                If Dt.Rows.Count > 0 Then
                    Dr = Dt.Rows(0)
                    Dim AllContrls = GetAllControls(Container)
                    For Each column As DataColumn In Dt.Columns
                        For Each Ctrl As Control In AllContrls
                            If Ctrl.Name = column.ColumnName Then
                                GetValueFromfield(column, Ctrl, "", Nothing)
                            End If
                        Next
                    Next
                End If
            ElseIf LastTable_IS_DGV Then
                Ds = New SqlDataAdapter(Sql, Conn)
                Ds.SelectCommand.Parameters.AddWithValue("@Value4", If(Value4, ""))
                Dt = New DataTable
                Ds.Fill(Dt)
                ' GridControl is typed Object and used late-bound, so Rows, Columns and DataSource
                ' are resolved at run time. If it is Nothing or of neither type, the query still
                ' runs and its rows are discarded.
                If TypeOf GridControl Is DataGridView Then
                    ' Clearing first makes grid row index i line up with result row i. For
                    ' example, three result rows write grid rows 0, 1 and 2.
                    GridControl.Rows.Clear()
                    If Dt.Rows.Count > 0 Then
                        For i As Integer = 0 To Dt.Rows.Count - 1
                            Dr = Dt.Rows(i)
                            GridControl.Rows.Add()
                            For c As Integer = 0 To GridControl.Columns.Count - 1
                                For Each column As DataColumn In Dt.Columns
                                    ' A cell is filled only when its column's DataPropertyName
                                    ' equals a result column name and the value is not DBNull.
                                    ' Null fields therefore leave the new cell empty, and grid
                                    ' columns without a matching DataPropertyName are never
                                    ' written.
                                    If GridControl.Columns(c).DataPropertyName = column.ColumnName And Not IsDBNull(Dr(column.ColumnName)) Then
                                        GridControl.Rows(i).Cells(GridControl.Columns(c).Name).Value = Dr(column.ColumnName)
                                    End If
                                Next
                            Next
                        Next
                    End If
                ElseIf TypeOf GridControl Is DevExpress.XtraGrid.Views.Grid.GridView Then
                    ' The DevExpress view receives the whole DataTable as its DataSource instead
                    ' of a row-by-row copy.
                    GridControl.DataSource = Dt
                End If
            End If
            ' Reached after every table has been read, whether or not the secondary tables
            ' returned rows.
            Return ""
        Catch ex As Exception
            Return ex.Message
        Finally
            ' Disposing in Finally releases the connection on the success, not-found and error
            ' returns alike.
            Conn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Same flow as the four-table overload with one more secondary table. Tables one to four
    ''' always fill the form, and only the fifth can be routed to GridControl. Overload resolution
    ''' picks this version when five table names, five fields and five values come before Container.
    ''' </summary>
    Public Function GetDataRowMultiTable(Tbl1Name As String, Tbl2Name As String, Tbl3Name As String, Tbl4Name As String, Tbl5Name As String,
                           Field1 As String, Field2 As String, Field3 As String, Field4 As String, Field5 As String,
                           Value1 As String, Value2 As String, Value3 As String, Value4 As String, Value5 As String, Container As Control,
                           Optional ByVal Field1_IS_String As Boolean = False, Optional Field2_IS_String As Boolean = False,
                           Optional Field3_IS_String As Boolean = False, Optional Field4_IS_String As Boolean = False,
                           Optional Field5_IS_String As Boolean = False, Optional ByVal LastTable_IS_DGV As Boolean = False, Optional ByVal GridControl As Object = Nothing) As String
        Dim Conn As New SqlConnection(SQLconn.ConnectionString)
        If Conn.State = ConnectionState.Closed Then Conn.Open()
        Try
            'اول جدول بالاساس
            Dim Sql As String = ""
            If Field1_IS_String Then
                Sql = "SELECT * FROM " + Tbl1Name + " WHERE " + Field1 + " = @Value1"
            Else
                Sql = "SELECT * FROM " + Tbl1Name + " WHERE " + Field1 + " = @Value1"
            End If
            Dim Ds As New SqlDataAdapter(Sql, Conn)
            Ds.SelectCommand.Parameters.AddWithValue("@Value1", If(Value1, ""))
            Dim Dt As New DataTable
            Ds.Fill(Dt)
            ' A missing primary record returns before tables two to five are queried, so their
            ' controls keep whatever they showed before the call.
            If Dt.Rows.Count = 0 Then
                Return "عذراً... هذا السجل غير موجود"
            Else
                Dr = Dt.Rows(0)
                Dim AllContrls = GetAllControls(Container)
                For Each column As DataColumn In Dt.Columns
                    For Each Ctrl As Control In AllContrls
                        If Ctrl.Name = column.ColumnName Then
                            GetValueFromfield(column, Ctrl, "", Nothing)
                        End If
                    Next
                Next
            End If
            'ثاني جدول ثانوي
            If Field2_IS_String Then
                Sql = "SELECT * FROM " + Tbl2Name + " WHERE " + Field2 + " = @Value2"
            Else
                Sql = "SELECT * FROM " + Tbl2Name + " WHERE " + Field2 + " = @Value2"
            End If
            ' A new adapter per table keeps each parameter on its own command, while all queries
            ' share the one connection opened above.
            Ds = New SqlDataAdapter(Sql, Conn)
            Ds.SelectCommand.Parameters.AddWithValue("@Value2", If(Value2, ""))
            Dt = New DataTable
            Ds.Fill(Dt)
            If Dt.Rows.Count > 0 Then
                Dr = Dt.Rows(0)
                Dim AllContrls = GetAllControls(Container)
                For Each column As DataColumn In Dt.Columns
                    For Each Ctrl As Control In AllContrls
                        If Ctrl.Name = column.ColumnName Then
                            GetValueFromfield(column, Ctrl, "", Nothing)
                        End If
                    Next
                Next
            End If
            'ثالث جدول ثانوي
            If Field3_IS_String Then
                Sql = "SELECT * FROM " + Tbl3Name + " WHERE " + Field3 + " = @Value3"
            Else
                Sql = "SELECT * FROM " + Tbl3Name + " WHERE " + Field3 + " = @Value3"
            End If
            Ds = New SqlDataAdapter(Sql, Conn)
            Ds.SelectCommand.Parameters.AddWithValue("@Value3", If(Value3, ""))
            Dt = New DataTable
            Ds.Fill(Dt)
            If Dt.Rows.Count > 0 Then
                Dr = Dt.Rows(0)
                Dim AllContrls = GetAllControls(Container)
                For Each column As DataColumn In Dt.Columns
                    For Each Ctrl As Control In AllContrls
                        If Ctrl.Name = column.ColumnName Then
                            GetValueFromfield(column, Ctrl, "", Nothing)
                        End If
                    Next
                Next
            End If
            'رابع  جدول ثانوي
            If Field4_IS_String Then
                Sql = "SELECT * FROM " + Tbl4Name + " WHERE " + Field4 + " = @Value4"
            Else
                Sql = "SELECT * FROM " + Tbl4Name + " WHERE " + Field4 + " = @Value4"
            End If
            ' Here the fourth table always fills form controls, unlike the four-table overload,
            ' where it can feed the grid.
            Ds = New SqlDataAdapter(Sql, Conn)
            Ds.SelectCommand.Parameters.AddWithValue("@Value4", If(Value4, ""))
            Dt = New DataTable
            Ds.Fill(Dt)
            If Dt.Rows.Count > 0 Then
                Dr = Dt.Rows(0)
                Dim AllContrls = GetAllControls(Container)
                For Each column As DataColumn In Dt.Columns
                    For Each Ctrl As Control In AllContrls
                        If Ctrl.Name = column.ColumnName Then
                            GetValueFromfield(column, Ctrl, "", Nothing)
                        End If
                    Next
                Next
            End If
            'خامس وأخير جدول ثانوي
            If Field5_IS_String Then
                Sql = "SELECT * FROM " + Tbl5Name + " WHERE " + Field5 + " = @Value5"
            Else
                Sql = "SELECT * FROM " + Tbl5Name + " WHERE " + Field5 + " = @Value5"
            End If
            ' Example: with LastTable_IS_DGV True, a DataGridView, and a Value5 matching four
            ' rows, the grid ends with four data rows because Rows.Clear runs first. With no
            ' match, the grid is left empty.
            If Not LastTable_IS_DGV Then
                Ds = New SqlDataAdapter(Sql, Conn)
                Ds.SelectCommand.Parameters.AddWithValue("@Value5", If(Value5, ""))
                Dt = New DataTable
                Ds.Fill(Dt)
                If Dt.Rows.Count > 0 Then
                    Dr = Dt.Rows(0)
                    Dim AllContrls = GetAllControls(Container)
                    For Each column As DataColumn In Dt.Columns
                        For Each Ctrl As Control In AllContrls
                            If Ctrl.Name = column.ColumnName Then
                                GetValueFromfield(column, Ctrl, "", Nothing)
                            End If
                        Next
                    Next
                End If
            ElseIf LastTable_IS_DGV Then
                Ds = New SqlDataAdapter(Sql, Conn)
                Ds.SelectCommand.Parameters.AddWithValue("@Value5", If(Value5, ""))
                Dt = New DataTable
                Ds.Fill(Dt)
                If TypeOf GridControl Is DataGridView Then
                    GridControl.Rows.Clear()
                    If Dt.Rows.Count > 0 Then
                        For i As Integer = 0 To Dt.Rows.Count - 1
                            Dr = Dt.Rows(i)
                            GridControl.Rows.Add()
                            For c As Integer = 0 To GridControl.Columns.Count - 1
                                For Each column As DataColumn In Dt.Columns
                                    If GridControl.Columns(c).DataPropertyName = column.ColumnName And Not IsDBNull(Dr(column.ColumnName)) Then
                                        GridControl.Rows(i).Cells(GridControl.Columns(c).Name).Value = Dr(column.ColumnName)
                                    End If
                                Next
                            Next
                        Next
                    End If
                ElseIf TypeOf GridControl Is DevExpress.XtraGrid.Views.Grid.GridView Then
                    GridControl.DataSource = Dt
                End If
            End If
            Return ""
        Catch ex As Exception
            ' A failure in a later table, such as a bad name for table three, returns its message
            ' after tables one and two have already reached the form, so the form can be partly
            ' filled.
            Return ex.Message
        Finally
            Conn.Dispose()
        End Try
    End Function
#End Region

End Class
