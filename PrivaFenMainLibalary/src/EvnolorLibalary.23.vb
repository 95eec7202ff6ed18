' Holds the seven-table record loader, a counted "ambient" connection that several calls can
' share, and helpers that query or reshape data. BeginAmbientConnection opens one connection and
' counts nested scopes, and EndAmbientConnection releases it when the count returns to zero.
' OpenLocalOrAmbient and ReleaseLocalOrAmbient let GetDataTable and GetValue reuse that connection
' while its connection string still matches SQLconn, and otherwise open and dispose a private one.
' GetMaxID, CheckRecordExsist and the loader open their own connections. The remaining helpers
' work on editor item lists, grid views and DataTables without touching the database.
Option Explicit On
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraTreeList
Imports System.ComponentModel
Imports System.Security.Cryptography
Imports DevExpress.XtraGrid.Views.Grid


Partial Public Class EvnolorLibalary
    ' Ambient connection scope members
    '############ Function Get DataRow From Multiple Tables ###########
    Public Function GetDataRowMultiTable(ByVal Tbl1Name As String,
                                         ByVal Tbl2Name As String,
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
                                         Optional ByVal GridControl As Object = Nothing) As String
        ' Seven-table version of the loader. Table one must match, tables two to six fill
        ' same-named controls when they return a row, and table seven fills controls or
        ' GridControl. Every query binds its value to the same name @Value, which works because
        ' each table gets a new adapter and therefore its own parameter collection.
        Dim EvnolorConnection As New SqlConnection(SQLconn.ConnectionString)
        ' فتح اتصال قاعدة البيانات اذا كانت مغلقة
        If EvnolorConnection.State = ConnectionState.Closed Then
            EvnolorConnection.Open()
        End If
        Try
            Dim sqlCommandString As String = ""
            If Field1_IS_String = True Then
                sqlCommandString = "SELECT * FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value"
            Else
                sqlCommandString = "SELECT * FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value"
            End If
            '##################### تفقد اذا كان السجل موجود في الجدول الاساسي 
            Dim Command As SqlDataAdapter = New SqlDataAdapter(sqlCommandString, EvnolorConnection)
            Command.SelectCommand.Parameters.AddWithValue("@Value", If(Value1, ""))
            Dim Tbl As DataTable = New DataTable
            Command.Fill(Tbl)
            ' An empty first table returns the not-found message at once, and none of tables two
            ' to seven is read.
            If Tbl.Rows.Count = 0 Then
                Return "عذراً... هذا السجل غير موجود"
            Else
                Dr = Tbl.Rows(0)
                Dim AllControl = GetAllControls(Container)
                For Each col As DataColumn In Tbl.Columns
                    ' A control is passed on only when its Name equals the column name exactly.
                    For Each ctrl In AllControl
                        If ctrl.Name = col.ColumnName Then
                            GetValueFromfield(col, ctrl, "", Nothing)
                        End If
                    Next
                Next
            End If

            If Field2_IS_String = True Then
                sqlCommandString = "SELECT * FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value"
            Else
                sqlCommandString = "SELECT * FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value"
            End If
            Command = New SqlDataAdapter(sqlCommandString, EvnolorConnection)
            Command.SelectCommand.Parameters.AddWithValue("@Value", If(Value2, ""))
            Tbl = New DataTable
            Command.Fill(Tbl)
            ' Empty secondary results are skipped silently, so the caller cannot tell which of
            ' tables two to seven had no matching row.
            If Tbl.Rows.Count > 0 Then
                Dr = Tbl.Rows(0)
                Dim AllControl = GetAllControls(Container)
                For Each col As DataColumn In Tbl.Columns
                    For Each ctrl In AllControl
                        If ctrl.Name = col.ColumnName Then
                            GetValueFromfield(col, ctrl, "", Nothing)
                        End If
                    Next
                Next
            End If
            If Field3_IS_String = True Then
                sqlCommandString = "SELECT * FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value"
            Else
                sqlCommandString = "SELECT * FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value"
            End If
            Command = New SqlDataAdapter(sqlCommandString, EvnolorConnection)
            Command.SelectCommand.Parameters.AddWithValue("@Value", If(Value3, ""))
            Tbl = New DataTable
            Command.Fill(Tbl)
            If Tbl.Rows.Count > 0 Then
                Dr = Tbl.Rows(0)
                Dim AllControl = GetAllControls(Container)
                For Each col As DataColumn In Tbl.Columns
                    For Each ctrl In AllControl
                        If ctrl.Name = col.ColumnName Then
                            GetValueFromfield(col, ctrl, "", Nothing)
                        End If
                    Next
                Next
            End If
            If Field4_IS_String = True Then
                sqlCommandString = "SELECT * FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value"
            Else
                sqlCommandString = "SELECT * FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value"
            End If
            Command = New SqlDataAdapter(sqlCommandString, EvnolorConnection)
            Command.SelectCommand.Parameters.AddWithValue("@Value", If(Value4, ""))
            Tbl = New DataTable
            Command.Fill(Tbl)
            If Tbl.Rows.Count > 0 Then
                Dr = Tbl.Rows(0)
                Dim AllControl = GetAllControls(Container)
                For Each col As DataColumn In Tbl.Columns
                    For Each ctrl In AllControl
                        If ctrl.Name = col.ColumnName Then
                            GetValueFromfield(col, ctrl, "", Nothing)
                        End If
                    Next
                Next
            End If
            If Field5_IS_String = True Then
                sqlCommandString = "SELECT * FROM " & Tbl5Name & " WHERE " & Field5 & " = @Value"
            Else
                sqlCommandString = "SELECT * FROM " & Tbl5Name & " WHERE " & Field5 & " = @Value"
            End If
            Command = New SqlDataAdapter(sqlCommandString, EvnolorConnection)
            Command.SelectCommand.Parameters.AddWithValue("@Value", If(Value5, ""))
            Tbl = New DataTable
            Command.Fill(Tbl)
            If Tbl.Rows.Count > 0 Then
                Dr = Tbl.Rows(0)
                Dim AllControl = GetAllControls(Container)
                For Each col As DataColumn In Tbl.Columns
                    For Each ctrl In AllControl
                        If ctrl.Name = col.ColumnName Then
                            GetValueFromfield(col, ctrl, "", Nothing)
                        End If
                    Next
                Next
            End If
            If Field6_IS_String = True Then
                sqlCommandString = "SELECT * FROM " & Tbl6Name & " WHERE " & Field6 & " = @Value"
            Else
                sqlCommandString = "SELECT * FROM " & Tbl6Name & " WHERE " & Field6 & " = @Value"
            End If
            Command = New SqlDataAdapter(sqlCommandString, EvnolorConnection)
            Command.SelectCommand.Parameters.AddWithValue("@Value", If(Value6, ""))
            Tbl = New DataTable
            Command.Fill(Tbl)
            If Tbl.Rows.Count > 0 Then
                Dr = Tbl.Rows(0)
                Dim AllControl = GetAllControls(Container)
                For Each col As DataColumn In Tbl.Columns
                    For Each ctrl In AllControl
                        If ctrl.Name = col.ColumnName Then
                            GetValueFromfield(col, ctrl, "", Nothing)
                        End If
                    Next
                Next
            End If
            If Field7_IS_String = True Then
                sqlCommandString = "SELECT * FROM " & Tbl7Name & " WHERE " & Field7 & " = @Value"
            Else
                sqlCommandString = "SELECT * FROM " & Tbl7Name & " WHERE " & Field7 & " = @Value"
            End If
            ' Example: with LastTable_IS_DGV True and a DataGridView column whose DataPropertyName
            ' is "Qty", two result rows with Qty 5 and DBNull give two grid rows. The first shows
            ' 5, and the second leaves that cell empty.
            If LastTable_IS_DGV = False Then
                Command = New SqlDataAdapter(sqlCommandString, EvnolorConnection)
                Command.SelectCommand.Parameters.AddWithValue("@Value", If(Value7, ""))
                Tbl = New DataTable
                Command.Fill(Tbl)
                If Tbl.Rows.Count > 0 Then
                    Dr = Tbl.Rows(0)
                    Dim AllControl = GetAllControls(Container)
                    For Each col As DataColumn In Tbl.Columns
                        For Each ctrl In AllControl
                            If ctrl.Name = col.ColumnName Then
                                GetValueFromfield(col, ctrl, "", Nothing)
                            End If
                        Next
                    Next
                End If
            ElseIf LastTable_IS_DGV = True Then
                Command = New SqlDataAdapter(sqlCommandString, EvnolorConnection)
                Command.SelectCommand.Parameters.AddWithValue("@Value", If(Value7, ""))
                Tbl = New DataTable
                Command.Fill(Tbl)
                ' Rows.Clear, Rows.Add and Columns are resolved at run time against the
                ' DataGridView through late binding.
                If TypeOf GridControl Is DataGridView Then
                    GridControl.Rows.Clear()
                    If Tbl.Rows.Count > 0 Then
                        For G As Integer = 0 To Tbl.Rows.Count - 1
                            Dr = Tbl.Rows(G)
                            GridControl.Rows.Add()
                            For I As Integer = 0 To GridControl.Columns.Count - 1
                                For Each col As DataColumn In Tbl.Columns
                                    If GridControl.Columns(I).DataPropertyName = col.ColumnName _
                                        And Not IsDBNull(Dr(col.ColumnName)) Then
                                        GridControl.Rows(G).Cells(GridControl.Columns(I).Name).Value = Dr(col.ColumnName)
                                    End If
                                Next
                            Next
                        Next
                    End If
                ElseIf TypeOf GridControl Is DevExpress.XtraGrid.Views.Grid.GridView Then
                    GridControl.DataSource = Tbl
                End If
            End If
            ' An empty string means success, even when every secondary table and the grid query
            ' returned nothing.
            Return ""
        Catch ex As Exception
            ' Errors after Open are returned as text. Controls filled by tables read before the
            ' failure keep their new values.
            Return ex.Message
        Finally
            EvnolorConnection.Dispose()
        End Try
    End Function

    ' Begin an ambient connection scope for the current thread.
    ' Callers should call BeginAmbientConnection() at UI entry points and EndAmbientConnection() when done.
    Public Sub BeginAmbientConnection()
        ' Not applies to the whole comparison, so this block runs only when no scope is open
        ' (depth zero or below). It clears leftovers and opens the shared connection once; a
        ' nested Begin only raises the count.
        If Not _ambientDepth > 0 Then
            _ambientDepth = 0
            _ambientConnection = Nothing
            _ambientKey = Nothing
            Try
                Dim cs As String = SQLconn.ConnectionString
                ' A blank connection string opens nothing. The scope is still counted, and
                ' OpenLocalOrAmbient then opens a private connection on each call.
                If Not String.IsNullOrWhiteSpace(cs) Then
                    Dim conn As New SqlConnection(cs)
                    conn.Open()
                    _ambientConnection = conn
                    _ambientKey = cs
                End If
            Catch
                ' A failed Open is swallowed. The scope still counts, so paired End calls stay
                ' balanced and callers fall back to private connections.
                _ambientConnection = Nothing
                _ambientKey = Nothing
            End Try
        End If
        ' Example: Begin, Begin, End, End moves the depth through 1, 2, 1, 0. The connection
        ' opened by the first Begin is disposed only by the last End.
        _ambientDepth += 1
    End Sub

    ' Decrement ambient scope; if decremented to zero close and dispose ambient connection.
    Public Sub EndAmbientConnection()
        ' An End without a matching Begin, or after ResetAmbientConnection forced the depth to
        ' zero, returns here instead of driving the count negative.
        If _ambientDepth <= 0 Then Exit Sub
        _ambientDepth -= 1
        If _ambientDepth = 0 Then
            ResetAmbientConnection()
        End If
    End Sub
    ' Close and dispose the ambient connection (if any) and reset depth/connection strings.
    Public Sub ResetAmbientConnection()
        ' Forces the depth to zero whatever nesting is open, which also ends outer Begin scopes
        ' still waiting for their End. Their later End calls hit the guard and do nothing.
        _ambientDepth = 0
        ' The field is copied and cleared before Dispose, so a Dispose error, which is swallowed,
        ' still leaves no reference to the old connection.
        Dim conn As SqlConnection = _ambientConnection
        _ambientConnection = Nothing
        _ambientKey = Nothing
        If conn IsNot Nothing Then
            Try
                conn.Dispose()
            Catch
            End Try
        End If
    End Sub
    ' Helper: return a proper SqlConnection for the caller.
    ' If an ambient connection exists (and matches the current connection string) return it and set owned=False.
    ' Otherwise create a new connection, open it and set owned=True.
    Private Function OpenLocalOrAmbient(ByRef owned As Boolean) As SqlConnection
        ' The ambient connection is reused only when it exists, is Open, and was opened with
        ' exactly the current SQLconn connection string (ordinal compare). Changing the connection
        ' string after Begin makes every caller open its own connection until the scope is reset.
        Dim ambient = _ambientConnection
        If ambient IsNot Nothing AndAlso ambient.State = ConnectionState.Open AndAlso
           String.Equals(_ambientKey, SQLconn.ConnectionString, StringComparison.Ordinal) Then
            owned = False
            Return ambient
        End If
        ' owned tells ReleaseLocalOrAmbient to dispose this connection. If Open throws, the
        ' exception reaches the caller, because GetDataTable and GetValue call this before their
        ' Try.
        owned = True
        Dim conn As New SqlConnection(SQLconn.ConnectionString)
        conn.Open()
        Return conn
    End Function
    ' Safe release of connection. If the connection was created by caller (owned) dispose it here.
    ' If the connection is ambient and appears broken then reset the ambient scope safely.
    Private Sub ReleaseLocalOrAmbient(connection As SqlConnection, owned As Boolean, failed As Boolean)
        ' A private connection is disposed here, with disposal errors swallowed so they do not
        ' replace the caller's result.
        If owned Then
            Try
                connection.Dispose()
            Catch

            End Try
            Exit Sub
        End If
        ' If ambient connection seems broken, reset ambient scope (safe)
        If failed AndAlso Not connection.State = ConnectionState.Open Then
            ' The ambient scope is reset only when the call failed and the connection is no longer
            ' Open. A failed query on a still-open ambient connection leaves the scope in place
            ' for the next caller.
            ResetAmbientConnection()
        End If
        ' Otherwise do NOT dispose ambient connection; leave it to the ambient owner (Begin/End)
    End Sub

    '############ Function Get Data Table ###########
    Public Function GetDataTable(ByVal QueryString As String) As DataTable
        ' Runs QueryString as given, without parameters, on the ambient or a private connection.
        ' It returns the filled table, or Nothing on any query error, so callers must test for
        ' Nothing.
        Dim owned As Boolean
        Dim failed As Boolean
        Dim connection As SqlConnection = OpenLocalOrAmbient(owned)
        Try
            Dim Command = New SqlDataAdapter(QueryString, connection)
            ' A CommandTimeout of 0 removes the time limit, so a long query blocks the caller
            ' until it finishes.
            Command.SelectCommand.CommandTimeout = 0
            Dim Tbl = New DataTable
            Command.Fill(Tbl)
            Return Tbl
        Catch ex As Exception
            failed = True
            ' Only a private connection is closed here. An ambient one is left for
            ' ReleaseLocalOrAmbient to judge by its State.
            If owned AndAlso connection.State = ConnectionState.Open Then
                connection.Close()
            End If
            Return Nothing
        Finally
            ReleaseLocalOrAmbient(connection, owned, failed)
        End Try
    End Function

    ''' <summary>
    ''' Returns the named column of the first row of QueryString as text. An empty string covers
    ''' several cases: no rows, a DBNull value, a column name missing from the result (GetOrdinal
    ''' throws and is caught) and any query error, so "" cannot tell them apart.
    ''' </summary>
    Public Function GetValue(QueryString As String, ColumnName As String) As String
        Dim owned As Boolean
        Dim failed As Boolean
        Dim connection As SqlConnection = OpenLocalOrAmbient(owned)
        Try
            Using Command As New SqlClient.SqlCommand(QueryString, connection)
                ' SingleRow asks the provider for the first row only. The Using blocks close the
                ' reader and command before Finally releases the connection.
                Using reader As SqlClient.SqlDataReader = Command.ExecuteReader(CommandBehavior.SingleRow)
                    If Not reader.Read Then
                        Return ""
                    End If
                    Dim ordinal As Integer = reader.GetOrdinal(ColumnName)
                    If reader.IsDBNull(ordinal) Then
                        Return ""
                    Else
                        ' Non-null values go through ToString, so numbers and dates follow the
                        ' current culture, e.g. 12.5 can read "12,5".
                        Return reader.GetValue(ordinal).ToString
                    End If
                End Using
            End Using
        Catch ex As Exception
            failed = True
            If owned AndAlso connection.State = ConnectionState.Open Then
                connection.Close()
            End If
            Return ""
        Finally
            ReleaseLocalOrAmbient(connection, owned, failed)
        End Try
    End Function

    '############ Function Get Max ID ###########
    Public Function GetMaxID(ByVal TabelName As String, ByVal ColumnName As String, Optional ByVal SQLCondition As String = "") As Double
        ' Returns MAX(ColumnName) over TabelName, with SQLCondition appended after a space. For
        ' example, "Invoices", "ID" and "WHERE Branch = 2" run SELECT MAX(ID) AS MaxID FROM
        ' Invoices WHERE Branch = 2. It uses its own connection, not the ambient one.
        Dim EvnolorConnection As New SqlConnection(SQLconn.ConnectionString)
        If EvnolorConnection.State = ConnectionState.Closed Then
            EvnolorConnection.Open()
        End If
        Try
            If EvnolorConnection.State = ConnectionState.Closed Then
                EvnolorConnection.Open()
            End If
            Dim CodeString As String = "SELECT MAX(" & ColumnName & ") AS MaxID " _
            & "FROM " & TabelName & " " & SQLCondition
            Dim sqlCom As New SqlCommand(CodeString, EvnolorConnection)
            ' ExecuteScalar returns an Object that is converted to Double on return. An empty
            ' table gives DBNull, the conversion throws inside the Try, and the Catch returns 0,
            ' so 0 stands for no rows as well as any error.
            Return sqlCom.ExecuteScalar
        Catch ex As Exception
            If EvnolorConnection.State = ConnectionState.Open Then EvnolorConnection.Close()
            Return 0
        Finally
            EvnolorConnection.Dispose()
        End Try
    End Function
    '############ GET Editorindex had value ########

    Function GetIndexOfItem(ByVal DxMyList As Object, ByVal Value As String) As Integer
        ' Scans DxMyList.Properties.Items late-bound and returns the index of the item whose
        ' Display equals Value, or -1 when none does. The loop never exits early, so the last
        ' match wins: displays "A", "B", "A" searched for "A" give 2.
        Dim IndexOfItem As Integer = -1
        For x As Integer = 0 To DxMyList.Properties.Items.Count - 1
            ' From here on, errors raised while reading or comparing an item do not escape the
            ' method; the loop carries on.
            On Error Resume Next
            If Not IsNothing(DxMyList.Properties.Items(x).ToString()) Then
                Dim Display As Object = DxMyList.Properties.Items(x).Display
                If Not IsNothing(Display) Then
                    'if you want to get index of the item with the display member
                    If Display = Value Then IndexOfItem = x
                End If
            End If
        Next
        Return IndexOfItem
    End Function
    '######################### GET DATA TABLE FROM ANY gridVIEW #################
    Public Function GetDtFromGridView(ByVal GridView As GridView) As DataTable
        ' Copies a DevExpress GridView into a new DataTable. It adds one column per grid column,
        ' named by FieldName and typed by ColumnType, and one row per row handle from 0 to
        ' RowCount - 1, read with GetRowCellValue. Any exception, such as two grid columns with
        ' the same FieldName, makes it return Nothing.
        Try
            ' GridView » DataTable
            Dim dt As New DataTable
            For Each column As DevExpress.XtraGrid.Columns.GridColumn In GridView.Columns
                dt.Columns.Add(column.FieldName, column.ColumnType)
            Next

            For i As Integer = 0 To GridView.RowCount - 1
                ' The array has one slot per table column, in the order the columns were added, so
                ' row(j) lines up with dt.Columns(j).
                Dim row(dt.Columns.Count - 1) As Object
                For j As Integer = 0 To dt.Columns.Count - 1
                    row(j) = GridView.GetRowCellValue(i, dt.Columns(j).ColumnName)
                Next
                dt.Rows.Add(row)
            Next
            Return dt

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Keeps the first row for each value of ColName and removes every later row with the same
    ''' value, changing and returning the table passed in. Example: values 5, 7, 5, 5 leave the rows
    ''' holding 5 and 7. DBNull is a value too, so only the first null row survives.
    ''' </summary>
    Function RemoveDuplicateRows(ByVal DtTable As DataTable, ByVal ColName As String) As DataTable
        Dim Hash As New Hashtable
        Dim dupList As New ArrayList
        For Each dRow As DataRow In DtTable.Rows
            If Hash.Contains(dRow(ColName)) Then
                dupList.Add(dRow)
            Else
                Hash.Add(dRow(ColName), String.Empty)
            End If
        Next
        ' Rows are removed only after the scan, because removing from DtTable.Rows inside the
        ' first For Each would break that enumeration.
        For Each dRow As DataRow In dupList
            DtTable.Rows.Remove(dRow)
        Next
        Return DtTable
    End Function
    '''############ Function TO Check Record Exsist ###########
    Public Function CheckRecordExsist(ByVal TableName As String,
                                      ByVal CriteriaName As String,
                                      ByVal CriteriaValue As String,
                                      Optional ByVal Criteria_IS_String As Boolean = False) As Boolean
        ' Returns True when at least one row of TableName has CriteriaName equal to CriteriaValue,
        ' and Criteria_IS_String leaves the statement unchanged. Unlike the other helpers it
        ' rethrows errors, so a bad table or column name reaches the caller as an exception rather
        ' than as False.
        Dim EvnolorConnection As New SqlConnection(SQLconn.ConnectionString)
        ' فتح اتصال قاعدة البيانات اذا كانت مغلقة
        If EvnolorConnection.State = ConnectionState.Closed Then
            EvnolorConnection.Open()
        End If
        Try
            Dim sqlCommandString As String = ""
            If Criteria_IS_String = True Then
                sqlCommandString = "SELECT * FROM " & TableName & " WHERE " & CriteriaName & " = @CriteriaValue"
            Else
                sqlCommandString = "SELECT * FROM " & TableName & " WHERE " & CriteriaName & " = @CriteriaValue"
            End If
            Using Cmd As New SqlClient.SqlCommand(sqlCommandString, EvnolorConnection)
                Cmd.Parameters.AddWithValue("@CriteriaValue", If(CriteriaValue, ""))
                'use the data reader to look for a row and dispose to release it
                Using reader As SqlClient.SqlDataReader = Cmd.ExecuteReader(CommandBehavior.SingleRow)
                    ' HasRows reports whether a row exists without reading it.
                    Return reader.HasRows
                End Using
            End Using
        Catch ex As Exception
            If EvnolorConnection.State = ConnectionState.Open Then EvnolorConnection.Close()
            ' Throw keeps the original exception and its stack trace, and Finally still disposes
            ' the connection.
            Throw
        Finally
            EvnolorConnection.Dispose()
        End Try
    End Function

End Class
