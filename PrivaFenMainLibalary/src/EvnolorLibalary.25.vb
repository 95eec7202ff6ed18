' Loads SQL query results into DevExpress list editors, combo boxes and tree lists, adds or
' deletes lookup values typed into a combo box, and backs up or restores a SQL Server database.
' The fill methods open their own connection from SQLconn, read rows through SqlDataAdapter into a
' DataTable or DataSet, then bind or copy them into the control. Most of them return an empty
' string on success or the exception message on failure. AddOrRemoveFromCmb chains this class's
' CheckRecordExsist, AddNewRow, SqlCommand, FillDxList and GetIndexOfItem to change a table and
' then reload the combo. The backup and restore methods build separate connections from explicit
' server details and return a fixed success text or the error message.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Windows.Forms
Imports DevExpress.XtraGrid
Imports System.Security.Cryptography
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList
Imports System.Management
Imports System.Data.SqlClient

Partial Public Class EvnolorLibalary

    ''' <summary>
    ''' Binds the editor's Properties to the query result through late binding, so DxList needs a
    ''' Properties object with DataSource, ValueMember and DisplayMember. The connection is opened
    ''' before the Try, so a failure to open reaches the caller as an exception instead of a
    ''' returned message.
    ''' </summary>
    Public Function BoundDxList(ByVal DxList As Object, ByVal QueryString As String, ByVal DisplayMember As String, ByVal ValueMember As String) As String
        Dim SQLConnection1 As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        If SQLConnection1.State = ConnectionState.Closed Then
            SQLConnection1.Open()
        End If
        Try
            Dim SQLDataSet1 As New SqlClient.SqlDataAdapter(QueryString, SQLConnection1)
            Dim DT As New DataTable
            SQLDataSet1.Fill(DT)
            If DT.Rows.Count > 0 Then
                DxList.Properties.DataSource = DT
                DxList.Properties.ValueMember = ValueMember
                DxList.Properties.DisplayMember = DisplayMember
            Else
                DxList.Properties.DataSource = DT
            End If
            Return ""
        Catch ex As Exception
            If SQLConnection1.State = ConnectionState.Open Then SQLConnection1.Close()
            Return ex.Message
        Finally
            SQLConnection1.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Runs from a key event, and e is late bound, so it must expose KeyCode. Enter adds the
    ''' trimmed text when no row holds it yet, and Delete removes every row holding it. Other keys
    ''' and blank text do nothing. After Enter or Delete with FillCmb True, the reload's result
    ''' follows a new line, so a fully successful call returns a lone new line rather than an empty
    ''' string.
    ''' </summary>
    Public Function AddOrRemoveFromCmb(ByVal TableName As String, ByVal CriteriaName As String, ByVal Field_Name As String, ByVal Cmb_Name As DevExpress.XtraEditors.ComboBoxEdit, ByVal e As Object, Optional ByVal FillCmb As Boolean = True) As String
        Try
            Dim errormess As String = ""
            If Cmb_Name.Text.Trim <> "" Then
                If e.KeyCode = Keys.Enter Then
                    ' Quotes in the text are doubled, so O'Neil becomes N'O''Neil' inside the
                    ' literal, and the N prefix keeps non-Latin text intact. TableName and
                    ' Field_Name are inserted unchanged and must be valid identifiers.
                    If Not CheckRecordExsist("SELECT " & Field_Name & " FROM " & TableName & " WHERE " & Field_Name & "=N'" & Replace(Cmb_Name.Text.Trim, "'", "''") & "'") Then
                        errormess = Me.AddNewRow(TableName, Field_Name & "=" & Cmb_Name.Text.Trim & "")
                    End If
                ElseIf e.KeyCode = Keys.Delete Then
                    errormess = Me.SqlCommand("DELETE FROM " & TableName & "  WHERE " & Field_Name & "=N'" & Replace(Cmb_Name.Text.Trim, "'", "''") & "'")
                End If
                If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Delete Then
                    If FillCmb Then
                        ' The combo is reloaded from every column of the table, showing Field_Name
                        ' and carrying CriteriaName as each item's value. The selection is then
                        ' moved to the item matching the typed text.
                        errormess &= vbNewLine & Me.FillDxList(Cmb_Name, "SELECT * FROM " & TableName, Field_Name, CriteriaName)
                        Cmb_Name.SelectedIndex = Me.GetIndexOfItem(Cmb_Name, Cmb_Name.Text.Trim)
                    End If
                End If
            End If
            Return errormess
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Same flow as the overload above, taking a Windows Forms ComboBox and reloading it through
    ''' the same late-bound FillDxList call.
    ''' </summary>
    Public Function AddOrRemoveFromCmb(ByVal TableName As String, ByVal CriteriaName As String, ByVal Field_Name As String, ByVal Cmb_Name As ComboBox, ByVal e As Object, Optional ByVal FillCmb As Boolean = True) As String
        Try
            Dim errormess As String = ""
            If Cmb_Name.Text.Trim <> "" Then
                If e.KeyCode = Keys.Enter Then
                    If Not CheckRecordExsist("SELECT " & Field_Name & " FROM " & TableName & " WHERE " & Field_Name & "=N'" & Replace(Cmb_Name.Text.Trim, "'", "''") & "'") Then
                        errormess = Me.AddNewRow(TableName, Field_Name & "=" & Cmb_Name.Text.Trim & "")
                    End If
                ElseIf e.KeyCode = Keys.Delete Then
                    errormess = Me.SqlCommand("DELETE FROM " & TableName & "  WHERE " & Field_Name & "=N'" & Replace(Cmb_Name.Text.Trim, "'", "''") & "'")
                End If
                If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Delete Then
                    If FillCmb Then
                        errormess &= vbNewLine & Me.FillDxList(Cmb_Name, "SELECT * FROM " & TableName, Field_Name, CriteriaName)
                        Cmb_Name.SelectedIndex = Me.GetIndexOfItem(Cmb_Name, Cmb_Name.Text.Trim)
                    End If
                End If
            End If
            Return errormess
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Builds a tree up to six levels deep from tbl_tree. Each level's query keeps distinct rows
    ''' whose parent key, own key and name are all non-null, so a row lacking a level ends its
    ''' branch there.
    ''' </summary>
    Public Function Fill_XtraTreeList(ByVal TreeList As TreeList) As String
        Dim SQLConnection1 As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        If SQLConnection1.State = ConnectionState.Closed Then
            SQLConnection1.Open()
        End If
        Try
            Dim DS As New DataSet
            Dim ad1 As New SqlClient.SqlDataAdapter("SELECT DISTINCT num1, nam1, type1 FROM tbl_tree WHERE NOT(num1 IS NULL) AND NOT(nam1 IS NULL) ORDER BY num1", SQLConnection1)
            Dim ad2 As New SqlClient.SqlDataAdapter("SELECT DISTINCT num1, num2, nam2, type2 FROM tbl_tree WHERE NOT(num1 IS NULL) AND NOT(num2 IS NULL) AND NOT(nam2 IS NULL) ORDER BY num2", SQLConnection1)
            Dim ad3 As New SqlClient.SqlDataAdapter("SELECT DISTINCT num2, num3, nam3, type3 FROM tbl_tree WHERE NOT(num2 IS NULL) AND NOT(num3 IS NULL) AND NOT(nam3 IS NULL) ORDER BY num3", SQLConnection1)
            Dim ad4 As New SqlClient.SqlDataAdapter("SELECT DISTINCT num3, num4, nam4, type4 FROM tbl_tree WHERE NOT(num3 IS NULL) AND NOT(num4 IS NULL) AND NOT(nam4 IS NULL) ORDER BY num4", SQLConnection1)
            Dim ad5 As New SqlClient.SqlDataAdapter("SELECT DISTINCT num4, num5, nam5, type5 FROM tbl_tree WHERE NOT(num4 IS NULL) AND NOT(num5 IS NULL) AND NOT(nam5 IS NULL) ORDER BY num5", SQLConnection1)
            Dim ad6 As New SqlClient.SqlDataAdapter("SELECT DISTINCT num5, num6, nam6, type6 FROM tbl_tree WHERE NOT(num5 IS NULL) AND NOT(num6 IS NULL) AND NOT(nam6 IS NULL) ORDER BY num6", SQLConnection1)

            ' All six tables are filled one after another on the same open connection before any
            ' node is created.
            ad1.Fill(DS, "AD1")
            ad2.Fill(DS, "AD2")
            ad3.Fill(DS, "AD3")
            ad4.Fill(DS, "AD4")
            ad5.Fill(DS, "AD5")
            ad6.Fill(DS, "AD6")

            ' Each relation links a level's key column to the same column in the next level.
            ' Adding it also makes the parent column unique and requires every child key to exist
            ' in the parent table. If a num1 appears twice in AD1 with different names or types,
            ' or an AD2 row has a num1 with no named level-1 row, Add throws and its message is
            ' returned.
            DS.Relations.Add("A", DS.Tables("AD1").Columns("num1"), DS.Tables("AD2").Columns("num1"))
            DS.Relations.Add("B", DS.Tables("AD2").Columns("num2"), DS.Tables("AD3").Columns("num2"))
            DS.Relations.Add("C", DS.Tables("AD3").Columns("num3"), DS.Tables("AD4").Columns("num3"))
            DS.Relations.Add("D", DS.Tables("AD4").Columns("num4"), DS.Tables("AD5").Columns("num4"))
            DS.Relations.Add("E", DS.Tables("AD5").Columns("num5"), DS.Tables("AD6").Columns("num5"))

            ' Old nodes are cleared before the loop, so an exception partway through leaves a
            ' partly built tree.
            TreeList.Nodes.Clear()
            Dim nodes1 As TreeListNode = Nothing
            ' بداية نقل البيانات إلى الشجرة 
            For Each Row1 As DataRow In DS.Tables("AD1").Rows
                ' Passing Nothing as the parent makes each level-1 row a root node. The array
                ' fills the tree's columns in order: key, name, type, then a level tag from tree1
                ' to tree6.
                Dim nodes2 As TreeListNode = TreeList.AppendNode(New Object() {Row1("num1"), Row1("nam1"), Row1("type1"), "tree1"}, nodes1)
                ' GetChildRows follows relation A, so a level-2 row appears only under the level-1
                ' row with the same num1. For example, the root with num1 = 1 receives the AD2
                ' rows whose num1 is 1, such as num2 = 11 and 12.
                For Each Row2 As DataRow In Row1.GetChildRows("A")
                    Dim nodes3 As TreeListNode = TreeList.AppendNode(New Object() {Row2("num2"), Row2("nam2"), Row2("type2"), "tree2"}, nodes2)
                    For Each Row3 As DataRow In Row2.GetChildRows("B")
                        Dim nodes4 As TreeListNode = TreeList.AppendNode(New Object() {Row3("num3"), Row3("nam3"), Row3("type3"), "tree3"}, nodes3)
                        For Each Row4 As DataRow In Row3.GetChildRows("C")
                            Dim nodes5 As TreeListNode = TreeList.AppendNode(New Object() {Row4("num4"), Row4("nam4"), Row4("type4"), "tree4"}, nodes4)
                            For Each Row5 As DataRow In Row4.GetChildRows("D")
                                Dim nodes6 As TreeListNode = TreeList.AppendNode(New Object() {Row5("num5"), Row5("nam5"), Row5("type5"), "tree5"}, nodes5)
                                For Each Row6 As DataRow In Row5.GetChildRows("E")
                                    Dim nodes7 As TreeListNode = TreeList.AppendNode(New Object() {Row6("num6"), Row6("nam6"), Row6("type6"), "tree6"}, nodes6)
                                Next
                            Next
                        Next
                    Next
                Next
            Next
            ' نهاية القطاع 
            TreeList.EndUnboundLoad()

            Return "" ' تمت عملية التحميل بنجاح 
        Catch ex As Exception  ' معالج الخطأ 
            If SQLConnection1.State = ConnectionState.Open Then SQLConnection1.Close()
            Return ex.Message
        Finally
            SQLConnection1.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Same nested load for tbl_tree_cost, with four levels and no type column. Each node gets its
    ''' key, its name and a tag from tree_cost1 to tree_cost4.
    ''' </summary>
    Public Function Fill_XtraTreeCostList(ByVal TreeList As TreeList) As String
        Dim SQLConnection1 As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        If SQLConnection1.State = ConnectionState.Closed Then
            SQLConnection1.Open()
        End If
        Try
            Dim DS As New DataSet
            Dim ad1 As New SqlClient.SqlDataAdapter("SELECT DISTINCT cost_num1, cost_nam1 FROM tbl_tree_cost WHERE NOT(cost_num1 IS NULL) AND NOT(cost_nam1 IS NULL) ORDER BY cost_num1", SQLConnection1)
            Dim ad2 As New SqlClient.SqlDataAdapter("SELECT DISTINCT cost_num1, cost_num2, cost_nam2 FROM tbl_tree_cost WHERE NOT(cost_num1 IS NULL) AND NOT(cost_num2 IS NULL) AND NOT(cost_nam2 IS NULL) ORDER BY cost_num2", SQLConnection1)
            Dim ad3 As New SqlClient.SqlDataAdapter("SELECT DISTINCT cost_num2, cost_num3, cost_nam3 FROM tbl_tree_cost WHERE NOT(cost_num2 IS NULL) AND NOT(cost_num3 IS NULL) AND NOT(cost_nam3 IS NULL) ORDER BY cost_num3", SQLConnection1)
            Dim ad4 As New SqlClient.SqlDataAdapter("SELECT DISTINCT cost_num3, cost_num4, cost_nam4 FROM tbl_tree_cost WHERE NOT(cost_num3 IS NULL) AND NOT(cost_num4 IS NULL) AND NOT(cost_nam4 IS NULL) ORDER BY cost_num4", SQLConnection1)

            ad1.Fill(DS, "AD1")
            ad2.Fill(DS, "AD2")
            ad3.Fill(DS, "AD3")
            ad4.Fill(DS, "AD4")

            ' As in Fill_XtraTreeList, these relations require unique parent keys and existing
            ' child keys, or Add throws.
            DS.Relations.Add("A", DS.Tables("AD1").Columns("cost_num1"), DS.Tables("AD2").Columns("cost_num1"))
            DS.Relations.Add("B", DS.Tables("AD2").Columns("cost_num2"), DS.Tables("AD3").Columns("cost_num2"))
            DS.Relations.Add("C", DS.Tables("AD3").Columns("cost_num3"), DS.Tables("AD4").Columns("cost_num3"))

            TreeList.Nodes.Clear()
            Dim nodes1 As TreeListNode = Nothing
            ' بداية نقل البيانات إلى الشجرة 
            For Each Row1 As DataRow In DS.Tables("AD1").Rows
                Dim nodes2 As TreeListNode = TreeList.AppendNode(New Object() {Row1("cost_num1"), Row1("cost_nam1"), "tree_cost1"}, nodes1)
                For Each Row2 As DataRow In Row1.GetChildRows("A")
                    Dim nodes3 As TreeListNode = TreeList.AppendNode(New Object() {Row2("cost_num2"), Row2("cost_nam2"), "tree_cost2"}, nodes2)
                    For Each Row3 As DataRow In Row2.GetChildRows("B")
                        Dim nodes4 As TreeListNode = TreeList.AppendNode(New Object() {Row3("cost_num3"), Row3("cost_nam3"), "tree_cost3"}, nodes3)
                        For Each Row4 As DataRow In Row3.GetChildRows("C")
                            Dim nodes5 As TreeListNode = TreeList.AppendNode(New Object() {Row4("cost_num4"), Row4("cost_nam4"), "tree_cost4"}, nodes4)
                        Next
                    Next
                Next
            Next
            ' نهاية القطاع 
            TreeList.EndUnboundLoad()

            Return "" ' تمت عملية التحميل بنجاح 
        Catch ex As Exception  ' معالج الخطأ 
            If SQLConnection1.State = ConnectionState.Open Then SQLConnection1.Close()
            Return ex.Message
        Finally
            SQLConnection1.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the control itself on success but the exception message as a String on failure, so
    ''' callers must check what kind of object came back. With no rows, the control's autocomplete
    ''' settings are left as they were.
    ''' </summary>
    Public Function AutoCompleteDataCollection(ByVal QueryString As String, ByVal Control As Object, ByVal DisplayFieldName As String) As Object
        Dim SQLConnection1 As New SqlClient.SqlConnection(SQLconn.ConnectionString)
        If SQLConnection1.State = ConnectionState.Closed Then
            SQLConnection1.Open()
        End If
        Try
            Dim SQLDataSet1 As New SqlClient.SqlDataAdapter(QueryString, SQLConnection1)
            Dim DT As New DataTable
            SQLDataSet1.Fill(DT)
            If DT.Rows.Count > 0 Then
                Dim CustomSource As New AutoCompleteStringCollection
                For x As Integer = 0 To DT.Rows.Count - 1
                    ' Each value is converted to String by Add. A DBNull in DisplayFieldName fails
                    ' that conversion, and the whole call returns the message.
                    CustomSource.Add(DT.Rows(x)(DisplayFieldName))
                Next
                ' Control is late bound and needs AutoCompleteCustomSource, AutoCompleteMode and
                ' AutoCompleteSource, as a TextBox or ComboBox has.
                Control.AutoCompleteCustomSource = CustomSource
                Control.AutoCompleteMode = AutoCompleteMode.SuggestAppend
                Control.AutoCompleteSource = AutoCompleteSource.CustomSource
            End If
            Return Control
        Catch ex As Exception
            If SQLConnection1.State = ConnectionState.Open Then SQLConnection1.Close()
            Return ex.Message
        Finally
            SQLConnection1.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Backs up with Windows authentication, with the server and database names placed into the
    ''' connection string as given. Success returns a fixed text, not an empty string, so unlike the
    ''' fill methods the result cannot be checked for emptiness.
    ''' </summary>
    Public Function BackupDataBase(ByVal ServerName As String, ByVal DatabaseName As String, ByVal SavePath As String) As String
        Try
            Dim ConnectionOfBAckup As New SqlClient.SqlConnection
            ConnectionOfBAckup.ConnectionString = "server= " & ServerName & ";database= " & DatabaseName & ";integrated security=true"
            ' The name is escaped for a bracketed identifier, so Sales]2 becomes [Sales]]2], and
            ' quotes in the path are doubled for the string literal. The SQL Server service writes
            ' the file, so the path is resolved on the server's machine.
            Dim SqlQuery As New SqlClient.SqlCommand("backup DATABASE [" & Replace(DatabaseName, "]", "]]") & "] To DISK = '" & Replace(SavePath, "'", "''") & "'", ConnectionOfBAckup)
            ' Allows five minutes, 300 seconds, instead of the default 30 seconds.
            SqlQuery.CommandTimeout = 5 * 60
            ConnectionOfBAckup.Open()
            Try
                SqlQuery.ExecuteNonQuery()
            Finally
                ' Closing in Finally releases the connection whether the backup succeeds or
                ' throws, and the outer Catch then returns the message.
                ConnectionOfBAckup.Close()
            End Try
            Return "تمت عملية النسخ الإحتياطي بنجاح"
        Catch exBackup As Exception
            Return exBackup.Message
        End Try
    End Function
    ''' <summary>
    ''' SQL authentication variant. The builder places each value into the connection string, and
    ''' If(..., "") passes an empty string where an argument is Nothing.
    ''' </summary>
    Public Function BackupDataBase(ByVal ServerName As String, ByVal DatabaseName As String, ByVal UserID As String, ByVal UserPassword As String, ByVal SavePath As String) As String
        Try
            Dim ConnectionOfBAckup As New SqlClient.SqlConnection
            Dim csb As New SqlClient.SqlConnectionStringBuilder With {.DataSource = If(ServerName, ""), .InitialCatalog = If(DatabaseName, ""), .UserID = If(UserID, ""), .Password = If(UserPassword, "")}
            ConnectionOfBAckup.ConnectionString = csb.ConnectionString
            Dim SqlQuery As New SqlClient.SqlCommand("backup DATABASE [" & Replace(DatabaseName, "]", "]]") & "] To DISK = '" & Replace(SavePath, "'", "''") & "'", ConnectionOfBAckup)
            SqlQuery.CommandTimeout = 5 * 60
            ConnectionOfBAckup.Open()
            Try
                SqlQuery.ExecuteNonQuery()
            Finally
                ConnectionOfBAckup.Close()
            End Try
            Return "تمت عملية النسخ الإحتياطي بنجاح"
        Catch exBackup As Exception
            Return exBackup.Message
        End Try
    End Function
    Public Function BackupDataBase(ByVal Server As String, ByVal AccessPort As Integer, ByVal DatabaseName As String, ByVal UserID As String, ByVal UserPassword As String, ByVal SavePath As String) As String
        Try
            ' The port is appended after a comma, the host,port form SQL Server accepts, so server
            ' Srv with port 1433 gives Srv,1433.
            Dim csb As New SqlClient.SqlConnectionStringBuilder With {.DataSource = If(Server, "") & "," & AccessPort, .InitialCatalog = If(DatabaseName, ""), .UserID = If(UserID, ""), .Password = If(UserPassword, "")}
            ' A client without the NetworkLibrary keyword throws NotImplementedException; it speaks TCP anyway.
            Try : csb.NetworkLibrary = "DBMSSOCN" : Catch exLib As NotImplementedException : End Try
            Dim ConnectionOfBAckup As New SqlClient.SqlConnection(csb.ConnectionString)
            Dim SqlQuery As New SqlClient.SqlCommand("backup DATABASE [" & Replace(DatabaseName, "]", "]]") & "] To DISK = '" & Replace(SavePath, "'", "''") & "'", ConnectionOfBAckup)
            SqlQuery.CommandTimeout = 300
            ConnectionOfBAckup.Open()
            Try
                SqlQuery.ExecuteNonQuery()
            Finally
                ConnectionOfBAckup.Close()
            End Try
            Return "تمت عملية النسخ الإحتياطي بنجاح"
        Catch exBackup As Exception
            Return exBackup.Message
        End Try
    End Function

    ''' <summary>
    ''' Restores over an existing database using Windows authentication. The connection targets
    ''' master so this session holds no connection to the database being replaced. The order is
    ''' needed: single-user first to take exclusive access, then RESTORE, then multi-user again.
    ''' </summary>
    Public Function RestoreDataBase(ByVal ServerName As String, ByVal DatabaseName As String, ByVal BackupFilePath As String, ByVal DataBaseFolderPath As String) As String
        Dim RestoreCommand As New SqlClient.SqlCommand
        Dim RestoreConnection As New SqlClient.SqlConnection
        Try
            RestoreConnection.ConnectionString = "server= " & ServerName & ";database=master ;integrated security=true"
            RestoreConnection.Open()
            ' ROLLBACK IMMEDIATE rolls back other sessions' open transactions and disconnects
            ' them. The database must already exist, or this statement fails and the restore never
            ' runs.
            RestoreCommand = New SqlClient.SqlCommand("ALTER DATABASE [" & Replace(DatabaseName, "]", "]]") & "] SET SINGLE_USER WITH ROLLBACK IMMEDIATE", RestoreConnection)
            RestoreCommand.CommandTimeout = 5 * 60
            RestoreCommand.ExecuteNonQuery()
            ' MOVE expects the backup's logical file names to be DatabaseName and
            ' DatabaseName_log. For Shop and the folder D:\Data, the files go to D:\Data\Shop.mdf
            ' and D:\Data\Shop.ldf. REPLACE overwrites the existing database, and RECOVERY brings
            ' it online.
            RestoreCommand = New SqlClient.SqlCommand("RESTORE DATABASE [" & Replace(DatabaseName, "]", "]]") & "] FROM DISK = '" & Replace(BackupFilePath, "'", "''") & "' WITH Move '" & Replace(DatabaseName, "'", "''") & "' To '" & Replace(DataBaseFolderPath, "'", "''") & "\" & Replace(DatabaseName, "'", "''") & ".mdf' , Move '" & Replace(DatabaseName, "'", "''") & "_log' To '" & Replace(DataBaseFolderPath, "'", "''") & "\" & Replace(DatabaseName, "'", "''") & ".ldf' , REPLACE, RECOVERY ", RestoreConnection)
            RestoreCommand.CommandTimeout = 5 * 60
            RestoreCommand.ExecuteNonQuery()
            RestoreCommand = New SqlClient.SqlCommand("ALTER DATABASE [" & Replace(DatabaseName, "]", "]]") & "] SET MULTI_USER WITH ROLLBACK IMMEDIATE", RestoreConnection)
            RestoreCommand.CommandTimeout = 5 * 60
            RestoreCommand.ExecuteNonQuery()
            RestoreConnection.Close()
            Return "تمت عملية الإستعادة بنجاح"
        Catch exRestore As Exception
            ' On any failure the database is switched back to multi-user so it is not left limited
            ' to one session. If that also fails, the original error is still the one returned.
            Try
                RestoreCommand = New SqlClient.SqlCommand("ALTER DATABASE [" & Replace(DatabaseName, "]", "]]") & "] SET MULTI_USER WITH ROLLBACK IMMEDIATE", RestoreConnection)
                RestoreCommand.ExecuteNonQuery()
                RestoreConnection.Close()
                Return exRestore.Message
            Catch ex As Exception
                RestoreConnection.Close()
                Return exRestore.Message
            End Try
        End Try
    End Function
    ''' <summary>
    ''' Same three-step sequence using SQL authentication, with the connection built by
    ''' SqlConnectionStringBuilder and master as the initial catalog.
    ''' </summary>
    Public Function RestoreDataBase(ByVal ServerName As String, ByVal DatabaseName As String, ByVal UserID As String, ByVal UserPassword As String, ByVal BackupFilePath As String, ByVal DataBaseFolderPath As String) As String
        Dim RestoreCommand As New SqlClient.SqlCommand
        Dim RestoreConnection As New SqlClient.SqlConnection
        Try
            Dim csb As New SqlClient.SqlConnectionStringBuilder With {.DataSource = If(ServerName, ""), .InitialCatalog = "master", .UserID = If(UserID, ""), .Password = If(UserPassword, "")}
            RestoreConnection.ConnectionString = csb.ConnectionString
            RestoreConnection.Open()
            RestoreCommand = New SqlClient.SqlCommand("ALTER DATABASE [" & Replace(DatabaseName, "]", "]]") & "] SET SINGLE_USER WITH ROLLBACK IMMEDIATE", RestoreConnection)
            RestoreCommand.CommandTimeout = 5 * 60
            RestoreCommand.ExecuteNonQuery()
            RestoreCommand = New SqlClient.SqlCommand("RESTORE DATABASE [" & Replace(DatabaseName, "]", "]]") & "] FROM DISK = '" & Replace(BackupFilePath, "'", "''") & "' WITH Move '" & Replace(DatabaseName, "'", "''") & "' To '" & Replace(DataBaseFolderPath, "'", "''") & "\" & Replace(DatabaseName, "'", "''") & ".mdf' , Move '" & Replace(DatabaseName, "'", "''") & "_log' To '" & Replace(DataBaseFolderPath, "'", "''") & "\" & Replace(DatabaseName, "'", "''") & ".ldf' , REPLACE, RECOVERY ", RestoreConnection)
            RestoreCommand.CommandTimeout = 5 * 60
            RestoreCommand.ExecuteNonQuery()
            RestoreCommand = New SqlClient.SqlCommand("ALTER DATABASE [" & Replace(DatabaseName, "]", "]]") & "] SET MULTI_USER WITH ROLLBACK IMMEDIATE", RestoreConnection)
            RestoreCommand.CommandTimeout = 5 * 60
            RestoreCommand.ExecuteNonQuery()
            RestoreConnection.Close()
            Return "تمت عملية الإستعادة بنجاح"
        Catch exRestore As Exception
            Try
                RestoreCommand = New SqlClient.SqlCommand("ALTER DATABASE [" & Replace(DatabaseName, "]", "]]") & "] SET MULTI_USER WITH ROLLBACK IMMEDIATE", RestoreConnection)
                RestoreCommand.ExecuteNonQuery()
                RestoreConnection.Close()
                Return exRestore.Message
            Catch ex As Exception
                RestoreConnection.Close()
                Return exRestore.Message
            End Try
        End Try
    End Function

End Class
