' Runs SQL text against the database named by SQLconn.ConnectionString and either reports whether
' it returns rows or loads its result into a WinForms or DevExpress control. Each method follows
' the same path: it creates and opens its own connection, fills a DataTable through a
' SqlDataAdapter (or reads with a SqlDataReader), copies or binds the rows into the control, and
' disposes the connection in Finally. The Fill and Bound methods report by string, empty on
' success and the exception text on failure, while CheckRecordExsist rethrows instead. List
' controls arrive as Object, so their members are resolved at run time. The FillDxList overloads
' differ only in how many value columns each item carries.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports DevExpress.XtraEditors.Repository
Imports System.Security.Cryptography
Imports DevExpress.XtraGrid.Views.Grid
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core
Imports DevExpress.XtraSplashScreen
Imports System.Drawing.Printing
Imports System.Drawing.Design
Imports DevExpress.XtraGrid.Columns
Imports System.Drawing.Text
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports System.Management

Partial Public Class EvnolorLibalary
#Region "Query"
    'Chech Is Record Exsist By Query
    Public Function CheckRecordExsist(ByVal QueryString As String) As Boolean
        ' Each call builds its own connection from the shared SQLconn connection string, so
        ' nothing stays open between calls.
        Dim conn As New System.Data.SqlClient.SqlConnection(SQLconn.ConnectionString)
        ' A freshly created connection is always Closed, so this always opens it. Open sits before
        ' Try, so a connect failure reaches the caller as an exception and never passes through
        ' the Catch.
        If conn.State = ConnectionState.Closed Then
            conn.Open()
        End If
        Try
            Using command As New SqlCommand(QueryString, conn)
                ' SingleRow asks the provider for at most one row, which is enough because only
                ' HasRows is read. For example, a query that selects a matching Id gives True when
                ' such a row exists and False when none does.
                Using reader As SqlDataReader = command.ExecuteReader(CommandBehavior.SingleRow)
                    ' 'using' statements will automatically dispose these disposable items
                    Return reader.HasRows
                End Using
            End Using
        Catch ex As Exception
            If conn.State = ConnectionState.Open Then
                conn.Close()
            End If
            ' A failing query is passed on to the caller, so it is not confused with no rows.
            Throw
        Finally
            ' Finally runs after the Return inside Using as well as after the rethrow, so the
            ' connection is released on every path that got past Open.
            conn.Dispose()
        End Try

    End Function

    'Fill DataGridView With Data
    Public Function FillDataGrid(ByVal DataGridView As DataGridView, ByVal QueryString As String, Optional ByVal AutoGenerateColumns As Boolean = False) As String
        'Fill DataGridView
        Dim conn As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        If conn.State = ConnectionState.Closed Then
            conn.Open()
        End If
        Try
            DataGridView.Rows.Clear()
            Dim Adp As New SqlDataAdapter(QueryString, conn)
            Dim DT As New DataTable
            Adp.Fill(DT)
            If DT.Rows.Count > 0 Then
                For I As Integer = 0 To DT.Rows.Count - 1
                    ' The current row is kept in the class field Dr, so after the call that field
                    ' still refers to the last row copied.
                    Me.Dr = DT.Rows(I)
                    DataGridView.Rows.Add()
                    ' Cells are matched by name, not position. For each grid column every
                    ' DataTable column is checked, and a value is copied only where the grid
                    ' column's DataPropertyName equals the column name. A grid column bound to
                    ' "Price" picks up the table's Price value, while a grid column with no
                    ' matching name stays empty.
                    For J As Integer = 0 To DataGridView.Columns.Count - 1
                        For Each Column As DataColumn In DT.Columns
                            ' And does not short-circuit, so the DBNull test runs for every column
                            ' pair. A DBNull value is skipped and leaves the cell at its default.
                            If DataGridView.Columns(J).DataPropertyName = Column.ColumnName And IsDBNull(Me.Dr(Column.ColumnName)) = False Then
                                DataGridView.Rows(I).Cells(DataGridView.Columns(J).Name).Value = Me.Dr(Column.ColumnName)
                            End If
                        Next
                    Next
                Next
            End If
            Return ""
        Catch ex As Exception
            If conn.State = ConnectionState.Open Then
                conn.Close()
            End If
            ' A query failure happens after Rows.Clear, so the grid is left empty and the caller
            ' learns of the error only through this text.
            Return ex.Message
        Finally
            conn.Dispose()
        End Try
    End Function

    'Fill DataGreed With Data
    Public Function FillDataGrid(ByVal GridControl As GridControl, ByVal QueryString As String, Optional ByVal AutoGenerateColumns As Boolean = False) As String
        'Fill GridControl
        Dim conn As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        If conn.State = ConnectionState.Closed Then
            conn.Open()
        End If
        Try
            ' The DataTable itself becomes the data source, so the grid shows whatever the query
            ' returns, and an empty result still replaces the previous data.
            Dim adp As New SqlDataAdapter(QueryString, conn)
            Dim dt As New DataTable
            adp.Fill(dt)
            If dt.Rows.Count > 0 Then
                GridControl.DataSource = dt
            Else
                GridControl.DataSource = dt
            End If
            GridControl.Refresh()
            Return ""
        Catch ex As Exception
            If conn.State = ConnectionState.Open Then
                conn.Close()
            End If
            Return ex.Message
        Finally
            conn.Dispose()
        End Try
    End Function

    'Filll Combo list With Data
    Public Function BoundMyList(ByVal MyList As Object, ByVal QueryString As String, ByVal DisplayMember As String, ByVal ValueMember As String) As String
        'Fill Combo List
        Dim conn As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        ' Because MyList is Object, DataSource, DisplayMember, ValueMember and SelectedIndex are
        ' looked up at run time. A control lacking one of them throws, and the Catch turns that
        ' into the returned message.
        If conn.State = ConnectionState.Closed Then
            conn.Open()
        End If
        Try
            Dim adp As New SqlDataAdapter(QueryString, conn)
            Dim dt As New DataTable
            adp.Fill(dt)
            ' With no rows the list is bound to the empty table, so no old items remain.
            MyList.DataSource = dt
            MyList.DisplayMember = DisplayMember
            MyList.ValueMember = ValueMember
            ' A bound ComboBox or ListBox normally selects its first item. Setting -1 leaves
            ' nothing selected, and the guard skips this when there are no items to deselect.
            If dt.Rows.Count > 0 Then MyList.SelectedIndex = -1
            Return ""
        Catch ex As Exception
            If conn.State = ConnectionState.Open Then
                conn.Close()
            End If
            Return ex.Message
        Finally
            conn.Dispose()
        End Try
    End Function
#Region "Fill MyList By Value Member"
    ''' <summary>
    ''' Adds only the DisplayMember column's values as plain items, so no separate value is kept for
    ''' each entry.
    ''' </summary>
    Public Function FillMyList(ByVal MyList As Object, ByVal QueryString As String, ByVal DisplayMember As String) As String
        'Fill Combo List
        Dim conn As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        If conn.State = ConnectionState.Closed Then
            conn.Open()
        End If
        Try
            Dim adp As New SqlDataAdapter(QueryString, conn)
            Dim dt As New DataTable
            ' Fill runs before the list is cleared, so a failing query leaves the previous items
            ' in place and returns the message.
            adp.Fill(dt)
            ' Items are cleared before the rows are added, so an empty result leaves the list
            ' empty.
            MyList.Items.Clear()
            If dt.Rows.Count > 0 Then
                For Each Dr As DataRow In dt.Rows
                    MyList.Items.Add(Dr(DisplayMember))
                Next
            End If
            Return ""
        Catch ex As Exception
            If conn.State = ConnectionState.Open Then
                conn.Close()
            End If
            Return ex.Message
        Finally
            conn.Dispose()
        End Try
    End Function
#End Region

    'Fill DxList
    Public Function FillDxList(ByVal DxList As Object, ByVal QueryString As String, ByVal DisplayMember As String) As String
        Dim conn As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        If conn.State = ConnectionState.Closed Then
            conn.Open()
        End If
        Try
            ' Clearing comes before the query runs, so a failing query leaves the list empty,
            ' unlike FillMyList, which keeps its old items on failure.
            DxList.Properties.Items.Clear()
            Dim adp As New SqlDataAdapter(QueryString, conn)
            Dim dt As New DataTable
            adp.Fill(dt)
            If dt.Rows.Count > 0 Then
                DxList.Properties.Items.Clear()
                ' Dr here is a loop variable local to the method and does not change the class
                ' field that FillDataGrid sets.
                For Each Dr As DataRow In dt.Rows
                    ' Raw column values are added without the text conversion the other overloads
                    ' apply, so a DBNull goes in as DBNull.Value.
                    DxList.Properties.Items.Add(Dr(DisplayMember))
                Next
            End If
            Return ""
        Catch ex As Exception
            If conn.State = ConnectionState.Open Then
                conn.Close()
            End If
            Return ex.Message
        Finally
            conn.Dispose()
        End Try
    End Function

    'Fill DxList
    Public Function FillDxList(ByVal DxList As Object, ByVal QueryString As String, ByVal DisplayMember As String, ByVal ValueMember1 As String) As String
        Dim conn As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        If conn.State = ConnectionState.Closed Then
            conn.Open()
        End If
        Try
            ' Same clear, fill and add sequence as the overload above, but each item is built from
            ' a display column and one value column.
            DxList.Properties.Items.Clear()
            Dim adp As New SqlDataAdapter(QueryString, conn)
            Dim dt As New DataTable
            adp.Fill(dt)
            If dt.Rows.Count > 0 Then
                DxList.Properties.Items.Clear()
                For Each Dr As DataRow In dt.Rows
                    ' Each item gets the display and value columns as text. A DBNull in either
                    ' column becomes an empty string.
                    DxList.Properties.Items.Add(New MyList1(Dr.Item(DisplayMember) & "", Dr.Item(ValueMember1) & ""))
                Next
            End If
            Return ""
        Catch ex As Exception
            If conn.State = ConnectionState.Open Then
                conn.Close()
            End If
            Return ex.Message
        Finally
            conn.Dispose()
        End Try
    End Function

    'Fill DxList
    Public Function FillDxList(ByVal DxList As Object, ByVal QueryString As String, ByVal DisplayMember As String, ByVal ValueMember1 As String, ByVal ValueMember2 As String) As String
        Dim conn As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        If conn.State = ConnectionState.Closed Then
            conn.Open()
        End If
        Try
            DxList.Properties.Items.Clear()
            Dim adp As New SqlDataAdapter(QueryString, conn)
            Dim dt As New DataTable
            adp.Fill(dt)
            If dt.Rows.Count > 0 Then
                DxList.Properties.Items.Clear()
                For Each Dr As DataRow In dt.Rows
                    ' Columns are passed in the order display, first value, second value, so
                    ' callers must name them in that order for the item to hold the right fields.
                    DxList.Properties.Items.Add(New MyList2(Dr.Item(DisplayMember) & "", Dr.Item(ValueMember1) & "", Dr.Item(ValueMember2) & ""))
                Next
            End If
            Return ""
        Catch ex As Exception
            If conn.State = ConnectionState.Open Then
                conn.Close()
            End If
            Return ex.Message
        Finally
            conn.Dispose()
        End Try
    End Function

    'Fill DxList
    Public Function FillDxList(ByVal DxList As Object, ByVal QueryString As String, ByVal DisplayMember As String, ByVal ValueMember1 As String, ByVal ValueMember2 As String, ByVal ValueMember3 As String) As String
        Dim conn As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        If conn.State = ConnectionState.Closed Then
            conn.Open()
        End If
        Try
            DxList.Properties.Items.Clear()
            Dim adp As New SqlDataAdapter(QueryString, conn)
            Dim dt As New DataTable
            adp.Fill(dt)
            If dt.Rows.Count > 0 Then
                DxList.Properties.Items.Clear()
                For Each Dr As DataRow In dt.Rows
                    ' A column name that is not in the result throws on the first row before any
                    ' item is added, so the list stays empty and the message is returned.
                    DxList.Properties.Items.Add(New MyList3(Dr.Item(DisplayMember) & "", Dr.Item(ValueMember1) & "", Dr.Item(ValueMember2) & "", Dr.Item(ValueMember3) & ""))
                Next
            End If
            Return ""
        Catch ex As Exception
            If conn.State = ConnectionState.Open Then
                conn.Close()
            End If
            Return ex.Message
        Finally
            conn.Dispose()
        End Try
    End Function

    'Fill DxList
    Public Function FillDxList(ByVal DxList As Object, ByVal QueryString As String, ByVal DisplayMember As String, ByVal ValueMember1 As String, ByVal ValueMember2 As String, ByVal ValueMember3 As String, ByVal ValueMember4 As String) As String
        Dim conn As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        If conn.State = ConnectionState.Closed Then
            conn.Open()
        End If
        Try
            DxList.Properties.Items.Clear()
            Dim adp As New SqlDataAdapter(QueryString, conn)
            Dim dt As New DataTable
            adp.Fill(dt)
            If dt.Rows.Count > 0 Then
                DxList.Properties.Items.Clear()
                For Each Dr As DataRow In dt.Rows
                    ' Concatenating with "" turns each value into text. For example, an integer 42
                    ' becomes "42" before it reaches the MyList4 constructor.
                    DxList.Properties.Items.Add(New MyList4(Dr.Item(DisplayMember) & "", Dr.Item(ValueMember1) & "", Dr.Item(ValueMember2) & "", Dr.Item(ValueMember3) & "", Dr.Item(ValueMember4) & ""))
                Next
            End If
            Return ""
        Catch ex As Exception
            If conn.State = ConnectionState.Open Then
                conn.Close()
            End If
            Return ex.Message
        Finally
            conn.Dispose()
        End Try
    End Function

    'Fill DxList
    Public Function FillDxList(ByVal DxList As Object, ByVal QueryString As String, ByVal DisplayMember As String, ByVal ValueMember1 As String, ByVal ValueMember2 As String, ByVal ValueMember3 As String, ByVal ValueMember4 As String, ByVal ValueMember5 As String) As String
        Dim conn As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        If conn.State = ConnectionState.Closed Then
            conn.Open()
        End If
        Try
            DxList.Properties.Items.Clear()
            Dim adp As New SqlDataAdapter(QueryString, conn)
            Dim dt As New DataTable
            adp.Fill(dt)
            If dt.Rows.Count > 0 Then
                DxList.Properties.Items.Clear()
                For Each Dr As DataRow In dt.Rows
                    ' Five value columns is the most that any overload here accepts. A query with
                    ' more columns still works, but only the named ones are copied.
                    DxList.Properties.Items.Add(New MyList5(Dr.Item(DisplayMember) & "", Dr.Item(ValueMember1) & "", Dr.Item(ValueMember2) & "", Dr.Item(ValueMember3) & "", Dr.Item(ValueMember4) & "", Dr.Item(ValueMember5) & ""))
                Next
            End If
            Return ""
        Catch ex As Exception
            If conn.State = ConnectionState.Open Then
                conn.Close()
            End If
            ' As in every Fill method, the error goes back as text and the connection is still
            ' disposed in Finally.
            Return ex.Message
        Finally
            conn.Dispose()
        End Try
    End Function

#End Region
End Class
