' Runs multi-table deletes, raw SQL commands and single-row reads against SQL Server. Each call
' opens its own connection from the connection string of the shared SQLconn, except the
' master-database calls, which build their own. The DeleteRowMultiTable overloads take 3 to 7
' triples of table, column and value, and run one DELETE per triple, in order, inside one
' transaction, so either every delete stays or none does. SqlCommand and SqlCommand_MasterDB run
' any non-query text with a 300-second timeout. The GetDataRow methods read rows, store the first
' one in the shared Dr field, and fill controls under Container from its columns. Success is
' reported as an empty string, and a failure caught inside each method's Try block is reported as
' the exception's message.
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class EvnolorLibalary

#Region "Delete "

    'DeleteRowMultiTable
    Public Function DeleteRowMultiTable(ByVal Tbl1Name As String,
                                        ByVal Tbl2Name As String, ByVal Tbl3Name As String,
                                        ByVal Field1 As String, ByVal Field2 As String, ByVal Field3 As String,
                                        ByVal Value1 As String, ByVal Value2 As String, ByVal Value3 As String,
                                        ByVal Container As Control, Optional ByVal Field1_IS_String As Boolean = False,
                                        Optional ByVal Field2_IS_String As Boolean = False, Optional ByVal Field3_IS_String As Boolean = False) As String

        ' Deletes matching rows from three tables as one unit, in the order table 1, 2, then 3,
        ' each on its own column and value. It returns "" after the commit, or the exception
        ' message after the work is undone. Deleting no rows is not an error.
        Dim intrestQuery As String = ""
        Dim Adapter As New SqlDataAdapter

        Dim DTT As New DataTable
        ' A fresh connection is built from SQLconn's connection string, so the shared SQLconn is
        ' neither opened nor held here. LocalConnection sets Persist Security Info=True, which
        ' keeps a SQL login's password in that string after SQLconn opens, so the copy can still
        ' log in.
        Dim SQLconn1 As New SqlConnection(SQLconn.ConnectionString)

        ' Open and BeginTransaction sit outside the Try, so a failure to connect or to start the
        ' transaction is thrown to the caller instead of being returned as a message.
        If SQLconn1.State = ConnectionState.Closed Then SQLconn1.Open()
        Dim IntrestCommand As New SqlCommand
        Dim TrSale As SqlTransaction

        ' TrSale is always assigned before the Try starts, so the handler below never sees it as
        ' Nothing.
        TrSale = SQLconn1.BeginTransaction()
        Dim commandBuilder As New SqlCommandBuilder


        Try
            ' The connection was opened above, so this check finds it open and does nothing.
            If SQLconn1.State = ConnectionState.Closed Then SQLconn1.Open()
            '----------- Table 1
            If Field1_IS_String = True Then
                ' With the string flag set, the value travels as the @Value1 parameter, so quotes
                ' inside it need no escaping, and Nothing is sent as an empty string.
                intrestQuery = "DELETE FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value1"
            Else
                ' Without the flag, Value1 is placed into the SQL text as it stands and must
                ' already be a valid SQL literal. For example, Tbl1Name "Orders", Field1 "ID" and
                ' Value1 "15" give "DELETE FROM Orders WHERE ID = 15". An empty Value1 leaves
                ' nothing after "=", so the statement fails and the whole transaction is rolled
                ' back.
                intrestQuery = "DELETE FROM " & Tbl1Name & " WHERE " & Field1 & " = " & Value1
            End If

            ' A new command is made for each table, so a parameter added for one step never
            ' carries into the next.
            IntrestCommand = New SqlCommand(intrestQuery, SQLconn1)
            ' SqlClient refuses to run a command on a connection with a pending local transaction
            ' unless the command's Transaction is set, so every step must assign it.
            IntrestCommand.Transaction = TrSale
            If Field1_IS_String = True Then IntrestCommand.Parameters.AddWithValue("@Value1", If(Value1, ""))
            ' The row count is kept but never checked. A DELETE that matches nothing gives 0, and
            ' the method carries on.
            Dim SQLint As Integer = IntrestCommand.ExecuteNonQuery()

            '----------- Table 2

            If Field2_IS_String = True Then
                intrestQuery = "DELETE FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value2"
            Else
                intrestQuery = "DELETE FROM " & Tbl2Name & " WHERE " & Field2 & " = " & Value2
            End If

            ' Each step has its own independent flag, so one table can be matched on a text key
            ' and another on a number within the same call.
            IntrestCommand = New SqlCommand(intrestQuery, SQLconn1)
            IntrestCommand.Transaction = TrSale
            If Field2_IS_String = True Then IntrestCommand.Parameters.AddWithValue("@Value2", If(Value2, ""))
            Dim SQLint1 As Integer = IntrestCommand.ExecuteNonQuery()

            '----------- Table 3
            If Field3_IS_String = True Then
                intrestQuery = "DELETE FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value3"
            Else
                intrestQuery = "DELETE FROM " & Tbl3Name & " WHERE " & Field3 & " = " & Value3
            End If

            IntrestCommand = New SqlCommand(intrestQuery, SQLconn1)
            IntrestCommand.Transaction = TrSale
            If Field3_IS_String = True Then IntrestCommand.Parameters.AddWithValue("@Value3", If(Value3, ""))
            Dim SQLint2 As Integer = IntrestCommand.ExecuteNonQuery()


            ' Commit is reached only when every DELETE succeeded. An exception in any step skips
            ' it and goes to the handler, so deletes that already ran are undone too.
            TrSale.Commit()
            Return ""

        Catch ex As Exception
            ' Closing the connection rolls back the pending transaction on the server, so the
            ' Rollback that follows can throw because the transaction is no longer usable. The
            ' empty handler keeps that second error from replacing the first one, whose message is
            ' returned.
            If SQLconn1.State = ConnectionState.Open Then SQLconn1.Close()
            Try
                TrSale.Rollback()
            Catch exx As Exception
            End Try
            ' The caller receives the SQL error text, for example a constraint conflict when a
            ' table is listed before rows in a later table that still reference it.
            Return ex.Message
        Finally
            ' Dispose runs on both paths, including after the Return that follows Commit.
            SQLconn1.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Follows the same steps as the three-table overload with a fourth DELETE added. Tbl4Name,
    ''' Field4, Value4 and Field4_IS_String make up the extra step, and the flag defaults to placing
    ''' the value directly into the text.
    ''' </summary>
    Public Function DeleteRowMultiTable(ByVal Tbl1Name As String, ByVal Tbl2Name As String, ByVal Tbl3Name As String, ByVal Tbl4Name As String,
                                        ByVal Field1 As String, ByVal Field2 As String, ByVal Field3 As String, ByVal Field4 As String,
                                        ByVal Value1 As String, ByVal Value2 As String, ByVal Value3 As String, ByVal Value4 As String,
                                        ByVal Container As Control, Optional ByVal Field1_IS_String As Boolean = False,
                                        Optional ByVal Field2_IS_String As Boolean = False, Optional ByVal Field3_IS_String As Boolean = False,
                                        Optional ByVal Field4_IS_String As Boolean = False) As String

        Dim intrestQuery As String = ""
        Dim Adapter As New SqlDataAdapter

        Dim DTT As New DataTable
        Dim SQLconn1 As New SqlConnection(SQLconn.ConnectionString)

        If SQLconn1.State = ConnectionState.Closed Then SQLconn1.Open()
        Dim IntrestCommand As New SqlCommand
        Dim TrSale As SqlTransaction

        TrSale = SQLconn1.BeginTransaction()
        Dim commandBuilder As New SqlCommandBuilder


        Try
            If SQLconn1.State = ConnectionState.Closed Then SQLconn1.Open()
            '----------- Table 1
            If Field1_IS_String = True Then
                intrestQuery = "DELETE FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value1"
            Else
                intrestQuery = "DELETE FROM " & Tbl1Name & " WHERE " & Field1 & " = " & Value1
            End If

            IntrestCommand = New SqlCommand(intrestQuery, SQLconn1)
            IntrestCommand.Transaction = TrSale
            If Field1_IS_String = True Then IntrestCommand.Parameters.AddWithValue("@Value1", If(Value1, ""))
            Dim SQLint As Integer = IntrestCommand.ExecuteNonQuery()

            '----------- Table 2

            If Field2_IS_String = True Then
                intrestQuery = "DELETE FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value2"
            Else
                intrestQuery = "DELETE FROM " & Tbl2Name & " WHERE " & Field2 & " = " & Value2
            End If

            IntrestCommand = New SqlCommand(intrestQuery, SQLconn1)
            IntrestCommand.Transaction = TrSale
            If Field2_IS_String = True Then IntrestCommand.Parameters.AddWithValue("@Value2", If(Value2, ""))
            Dim SQLint1 As Integer = IntrestCommand.ExecuteNonQuery()

            '----------- Table 3
            If Field3_IS_String = True Then
                intrestQuery = "DELETE FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value3"
            Else
                intrestQuery = "DELETE FROM " & Tbl3Name & " WHERE " & Field3 & " = " & Value3
            End If

            IntrestCommand = New SqlCommand(intrestQuery, SQLconn1)
            IntrestCommand.Transaction = TrSale
            If Field3_IS_String = True Then IntrestCommand.Parameters.AddWithValue("@Value3", If(Value3, ""))
            Dim SQLint2 As Integer = IntrestCommand.ExecuteNonQuery()


            '----------- Table 4
            If Field4_IS_String = True Then
                ' The fourth step runs last, so a failure here still undoes the first three
                ' deletes.
                intrestQuery = "DELETE FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value4"
            Else
                intrestQuery = "DELETE FROM " & Tbl4Name & " WHERE " & Field4 & " = " & Value4
            End If

            IntrestCommand = New SqlCommand(intrestQuery, SQLconn1)
            IntrestCommand.Transaction = TrSale
            If Field4_IS_String = True Then IntrestCommand.Parameters.AddWithValue("@Value4", If(Value4, ""))
            Dim SQLint3 As Integer = IntrestCommand.ExecuteNonQuery()

            ' Nothing is committed until this line, so another connection sees none of the four
            ' deletes before all of them have succeeded.
            TrSale.Commit()
            Return ""

        Catch ex As Exception
            If SQLconn1.State = ConnectionState.Open Then SQLconn1.Close()
            Try
                TrSale.Rollback()
            Catch exx As Exception
            End Try
            Return ex.Message
        Finally
            SQLconn1.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Five-table form of the same transaction. The optional flags follow Container, so a caller
    ''' who wants only Field5_IS_String set to True must pass the four flags before it, or use named
    ''' arguments.
    ''' </summary>
    Public Function DeleteRowMultiTable(ByVal Tbl1Name As String, ByVal Tbl2Name As String, ByVal Tbl3Name As String,
                                        ByVal Tbl4Name As String, ByVal Tbl5Name As String,
                                        ByVal Field1 As String, ByVal Field2 As String, ByVal Field3 As String,
                                        ByVal Field4 As String, ByVal Field5 As String,
                                        ByVal Value1 As String, ByVal Value2 As String, ByVal Value3 As String,
                                        ByVal Value4 As String, ByVal Value5 As String, ByVal Container As Control,
                                        Optional ByVal Field1_IS_String As Boolean = False,
                                        Optional ByVal Field2_IS_String As Boolean = False,
                                        Optional ByVal Field3_IS_String As Boolean = False,
                                        Optional ByVal Field4_IS_String As Boolean = False, Optional ByVal Field5_IS_String As Boolean = False) As String

        Dim intrestQuery As String = ""
        Dim Adapter As New SqlDataAdapter

        Dim DTT As New DataTable
        Dim SQLconn1 As New SqlConnection(SQLconn.ConnectionString)

        If SQLconn1.State = ConnectionState.Closed Then SQLconn1.Open()
        Dim IntrestCommand As New SqlCommand
        Dim TrSale As SqlTransaction

        TrSale = SQLconn1.BeginTransaction()
        Dim commandBuilder As New SqlCommandBuilder


        Try
            If SQLconn1.State = ConnectionState.Closed Then SQLconn1.Open()
            '----------- Table 1
            If Field1_IS_String = True Then
                intrestQuery = "DELETE FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value1"
            Else
                intrestQuery = "DELETE FROM " & Tbl1Name & " WHERE " & Field1 & " = " & Value1
            End If

            IntrestCommand = New SqlCommand(intrestQuery, SQLconn1)
            IntrestCommand.Transaction = TrSale
            If Field1_IS_String = True Then IntrestCommand.Parameters.AddWithValue("@Value1", If(Value1, ""))
            Dim SQLint As Integer = IntrestCommand.ExecuteNonQuery()

            '----------- Table 2

            If Field2_IS_String = True Then
                intrestQuery = "DELETE FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value2"
            Else
                intrestQuery = "DELETE FROM " & Tbl2Name & " WHERE " & Field2 & " = " & Value2
            End If

            IntrestCommand = New SqlCommand(intrestQuery, SQLconn1)
            IntrestCommand.Transaction = TrSale
            If Field2_IS_String = True Then IntrestCommand.Parameters.AddWithValue("@Value2", If(Value2, ""))
            Dim SQLint1 As Integer = IntrestCommand.ExecuteNonQuery()

            '----------- Table 3
            If Field3_IS_String = True Then
                intrestQuery = "DELETE FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value3"
            Else
                intrestQuery = "DELETE FROM " & Tbl3Name & " WHERE " & Field3 & " = " & Value3
            End If

            IntrestCommand = New SqlCommand(intrestQuery, SQLconn1)
            IntrestCommand.Transaction = TrSale
            If Field3_IS_String = True Then IntrestCommand.Parameters.AddWithValue("@Value3", If(Value3, ""))
            Dim SQLint2 As Integer = IntrestCommand.ExecuteNonQuery()


            '----------- Table 4
            If Field4_IS_String = True Then
                intrestQuery = "DELETE FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value4"
            Else
                intrestQuery = "DELETE FROM " & Tbl4Name & " WHERE " & Field4 & " = " & Value4
            End If

            IntrestCommand = New SqlCommand(intrestQuery, SQLconn1)
            IntrestCommand.Transaction = TrSale
            If Field4_IS_String = True Then IntrestCommand.Parameters.AddWithValue("@Value4", If(Value4, ""))
            Dim SQLint3 As Integer = IntrestCommand.ExecuteNonQuery()


            '----------- Table 5
            If Field5_IS_String = True Then
                ' Field5_IS_String changes only this step, and the earlier flags are unaffected.
                intrestQuery = "DELETE FROM " & Tbl5Name & " WHERE " & Field5 & " = @Value5"
            Else
                intrestQuery = "DELETE FROM " & Tbl5Name & " WHERE " & Field5 & " = " & Value5
            End If

            IntrestCommand = New SqlCommand(intrestQuery, SQLconn1)
            IntrestCommand.Transaction = TrSale
            If Field5_IS_String = True Then IntrestCommand.Parameters.AddWithValue("@Value5", If(Value5, ""))
            Dim SQLint4 As Integer = IntrestCommand.ExecuteNonQuery()

            ' All five deletes become permanent together here.
            TrSale.Commit()
            Return ""

        Catch ex As Exception
            If SQLconn1.State = ConnectionState.Open Then SQLconn1.Close()
            Try
                TrSale.Rollback()
            Catch exx As Exception
            End Try
            Return ex.Message
        Finally
            SQLconn1.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Six-table form with the same order of steps, the same transaction and the same return values
    ''' as the smaller overloads.
    ''' </summary>
    Public Function DeleteRowMultiTable(ByVal Tbl1Name As String, ByVal Tbl2Name As String, ByVal Tbl3Name As String,
                                        ByVal Tbl4Name As String, ByVal Tbl5Name As String, ByVal Tbl6Name As String,
                                        ByVal Field1 As String, ByVal Field2 As String, ByVal Field3 As String,
                                        ByVal Field4 As String, ByVal Field5 As String, ByVal Field6 As String,
                                        ByVal Value1 As String, ByVal Value2 As String, ByVal Value3 As String,
                                        ByVal Value4 As String, ByVal Value5 As String, ByVal Value6 As String,
                                        ByVal Container As Control, Optional ByVal Field1_IS_String As Boolean = False,
                                        Optional ByVal Field2_IS_String As Boolean = False,
                                        Optional ByVal Field3_IS_String As Boolean = False,
                                        Optional ByVal Field4_IS_String As Boolean = False,
                                        Optional ByVal Field5_IS_String As Boolean = False,
                                        Optional ByVal Field6_IS_String As Boolean = False) As String

        Dim intrestQuery As String = ""
        Dim Adapter As New SqlDataAdapter

        Dim DTT As New DataTable
        Dim SQLconn1 As New SqlConnection(SQLconn.ConnectionString)

        If SQLconn1.State = ConnectionState.Closed Then SQLconn1.Open()
        Dim IntrestCommand As New SqlCommand
        Dim TrSale As SqlTransaction

        TrSale = SQLconn1.BeginTransaction()
        Dim commandBuilder As New SqlCommandBuilder


        Try
            If SQLconn1.State = ConnectionState.Closed Then SQLconn1.Open()
            '----------- Table 1
            If Field1_IS_String = True Then
                intrestQuery = "DELETE FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value1"
            Else
                intrestQuery = "DELETE FROM " & Tbl1Name & " WHERE " & Field1 & " = " & Value1
            End If

            IntrestCommand = New SqlCommand(intrestQuery, SQLconn1)
            IntrestCommand.Transaction = TrSale
            If Field1_IS_String = True Then IntrestCommand.Parameters.AddWithValue("@Value1", If(Value1, ""))
            Dim SQLint As Integer = IntrestCommand.ExecuteNonQuery()

            '----------- Table 2

            If Field2_IS_String = True Then
                intrestQuery = "DELETE FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value2"
            Else
                intrestQuery = "DELETE FROM " & Tbl2Name & " WHERE " & Field2 & " = " & Value2
            End If

            IntrestCommand = New SqlCommand(intrestQuery, SQLconn1)
            IntrestCommand.Transaction = TrSale
            If Field2_IS_String = True Then IntrestCommand.Parameters.AddWithValue("@Value2", If(Value2, ""))
            Dim SQLint1 As Integer = IntrestCommand.ExecuteNonQuery()

            '----------- Table 3
            If Field3_IS_String = True Then
                intrestQuery = "DELETE FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value3"
            Else
                intrestQuery = "DELETE FROM " & Tbl3Name & " WHERE " & Field3 & " = " & Value3
            End If

            IntrestCommand = New SqlCommand(intrestQuery, SQLconn1)
            IntrestCommand.Transaction = TrSale
            If Field3_IS_String = True Then IntrestCommand.Parameters.AddWithValue("@Value3", If(Value3, ""))
            Dim SQLint2 As Integer = IntrestCommand.ExecuteNonQuery()


            '----------- Table 4
            If Field4_IS_String = True Then
                intrestQuery = "DELETE FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value4"
            Else
                intrestQuery = "DELETE FROM " & Tbl4Name & " WHERE " & Field4 & " = " & Value4
            End If

            IntrestCommand = New SqlCommand(intrestQuery, SQLconn1)
            IntrestCommand.Transaction = TrSale
            If Field4_IS_String = True Then IntrestCommand.Parameters.AddWithValue("@Value4", If(Value4, ""))
            Dim SQLint3 As Integer = IntrestCommand.ExecuteNonQuery()


            '----------- Table 5
            If Field5_IS_String = True Then
                intrestQuery = "DELETE FROM " & Tbl5Name & " WHERE " & Field5 & " = @Value5"
            Else
                intrestQuery = "DELETE FROM " & Tbl5Name & " WHERE " & Field5 & " = " & Value5
            End If

            IntrestCommand = New SqlCommand(intrestQuery, SQLconn1)
            IntrestCommand.Transaction = TrSale
            If Field5_IS_String = True Then IntrestCommand.Parameters.AddWithValue("@Value5", If(Value5, ""))
            Dim SQLint4 As Integer = IntrestCommand.ExecuteNonQuery()


            '----------- Table 6
            If Field6_IS_String = True Then
                ' The sixth step uses @Value6, so its parameter name never clashes with those of
                ' earlier commands, which are separate objects in any case.
                intrestQuery = "DELETE FROM " & Tbl6Name & " WHERE " & Field6 & " = @Value6"
            Else
                intrestQuery = "DELETE FROM " & Tbl6Name & " WHERE " & Field6 & " = " & Value6
            End If

            IntrestCommand = New SqlCommand(intrestQuery, SQLconn1)
            IntrestCommand.Transaction = TrSale
            If Field6_IS_String = True Then IntrestCommand.Parameters.AddWithValue("@Value6", If(Value6, ""))
            Dim SQLint5 As Integer = IntrestCommand.ExecuteNonQuery()

            TrSale.Commit()
            Return ""

        Catch ex As Exception
            If SQLconn1.State = ConnectionState.Open Then SQLconn1.Close()
            Try
                TrSale.Rollback()
            Catch exx As Exception
            End Try
            Return ex.Message
        Finally
            SQLconn1.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Seven-table form. Arguments are grouped by kind and not by step: seven table names, then
    ''' seven columns, then seven values. The Nth name, Nth column and Nth value together make step
    ''' N, so shifting one argument misaligns every later step.
    ''' </summary>
    Public Function DeleteRowMultiTable(ByVal Tbl1Name As String, ByVal Tbl2Name As String, ByVal Tbl3Name As String, ByVal Tbl4Name As String, ByVal Tbl5Name As String, ByVal Tbl6Name As String, ByVal Tbl7Name As String,
                                        ByVal Field1 As String, ByVal Field2 As String, ByVal Field3 As String, ByVal Field4 As String, ByVal Field5 As String, ByVal Field6 As String, ByVal Field7 As String,
                                        ByVal Value1 As String, ByVal Value2 As String, ByVal Value3 As String, ByVal Value4 As String, ByVal Value5 As String, ByVal Value6 As String, ByVal Value7 As String,
                                        ByVal Container As Control,
                                        Optional ByVal Field1_IS_String As Boolean = False,
                                        Optional ByVal Field2_IS_String As Boolean = False, Optional ByVal Field3_IS_String As Boolean = False,
                                        Optional ByVal Field4_IS_String As Boolean = False, Optional ByVal Field5_IS_String As Boolean = False,
                                        Optional ByVal Field6_IS_String As Boolean = False, Optional ByVal Field7_IS_String As Boolean = False) As String

        Dim intrestQuery As String = ""
        Dim Adapter As New SqlDataAdapter

        Dim DTT As New DataTable
        Dim SQLconn1 As New SqlConnection(SQLconn.ConnectionString)

        If SQLconn1.State = ConnectionState.Closed Then SQLconn1.Open()
        Dim IntrestCommand As New SqlCommand
        Dim TrSale As SqlTransaction

        TrSale = SQLconn1.BeginTransaction()
        Dim commandBuilder As New SqlCommandBuilder


        Try
            If SQLconn1.State = ConnectionState.Closed Then SQLconn1.Open()
            '----------- Table 1
            If Field1_IS_String = True Then
                intrestQuery = "DELETE FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value1"
            Else
                intrestQuery = "DELETE FROM " & Tbl1Name & " WHERE " & Field1 & " = " & Value1
            End If

            IntrestCommand = New SqlCommand(intrestQuery, SQLconn1)
            IntrestCommand.Transaction = TrSale
            If Field1_IS_String = True Then IntrestCommand.Parameters.AddWithValue("@Value1", If(Value1, ""))
            Dim SQLint As Integer = IntrestCommand.ExecuteNonQuery()

            '----------- Table 2

            If Field2_IS_String = True Then
                intrestQuery = "DELETE FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value2"
            Else
                intrestQuery = "DELETE FROM " & Tbl2Name & " WHERE " & Field2 & " = " & Value2
            End If

            IntrestCommand = New SqlCommand(intrestQuery, SQLconn1)
            IntrestCommand.Transaction = TrSale
            If Field2_IS_String = True Then IntrestCommand.Parameters.AddWithValue("@Value2", If(Value2, ""))
            Dim SQLint1 As Integer = IntrestCommand.ExecuteNonQuery()

            '----------- Table 3
            If Field3_IS_String = True Then
                intrestQuery = "DELETE FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value3"
            Else
                intrestQuery = "DELETE FROM " & Tbl3Name & " WHERE " & Field3 & " = " & Value3
            End If

            IntrestCommand = New SqlCommand(intrestQuery, SQLconn1)
            IntrestCommand.Transaction = TrSale
            If Field3_IS_String = True Then IntrestCommand.Parameters.AddWithValue("@Value3", If(Value3, ""))
            Dim SQLint2 As Integer = IntrestCommand.ExecuteNonQuery()


            '----------- Table 4
            If Field4_IS_String = True Then
                intrestQuery = "DELETE FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value4"
            Else
                intrestQuery = "DELETE FROM " & Tbl4Name & " WHERE " & Field4 & " = " & Value4
            End If

            IntrestCommand = New SqlCommand(intrestQuery, SQLconn1)
            IntrestCommand.Transaction = TrSale
            If Field4_IS_String = True Then IntrestCommand.Parameters.AddWithValue("@Value4", If(Value4, ""))
            Dim SQLint3 As Integer = IntrestCommand.ExecuteNonQuery()


            '----------- Table 5
            If Field5_IS_String = True Then
                intrestQuery = "DELETE FROM " & Tbl5Name & " WHERE " & Field5 & " = @Value5"
            Else
                intrestQuery = "DELETE FROM " & Tbl5Name & " WHERE " & Field5 & " = " & Value5
            End If

            IntrestCommand = New SqlCommand(intrestQuery, SQLconn1)
            IntrestCommand.Transaction = TrSale
            If Field5_IS_String = True Then IntrestCommand.Parameters.AddWithValue("@Value5", If(Value5, ""))
            Dim SQLint4 As Integer = IntrestCommand.ExecuteNonQuery()


            '----------- Table 6
            If Field6_IS_String = True Then
                intrestQuery = "DELETE FROM " & Tbl6Name & " WHERE " & Field6 & " = @Value6"
            Else
                intrestQuery = "DELETE FROM " & Tbl6Name & " WHERE " & Field6 & " = " & Value6
            End If

            IntrestCommand = New SqlCommand(intrestQuery, SQLconn1)
            IntrestCommand.Transaction = TrSale
            If Field6_IS_String = True Then IntrestCommand.Parameters.AddWithValue("@Value6", If(Value6, ""))
            Dim SQLint5 As Integer = IntrestCommand.ExecuteNonQuery()

            '----------- Table 7
            If Field7_IS_String = True Then
                intrestQuery = "DELETE FROM " & Tbl7Name & " WHERE " & Field7 & " = @Value7"
            Else
                intrestQuery = "DELETE FROM " & Tbl7Name & " WHERE " & Field7 & " = " & Value7
            End If

            IntrestCommand = New SqlCommand(intrestQuery, SQLconn1)
            IntrestCommand.Transaction = TrSale
            If Field7_IS_String = True Then IntrestCommand.Parameters.AddWithValue("@Value7", If(Value7, ""))
            ' The last DELETE runs inside the same transaction as the six before it, so an error
            ' here still rolls all seven back.
            Dim SQLint6 As Integer = IntrestCommand.ExecuteNonQuery()

            TrSale.Commit()
            Return ""

        Catch ex As Exception
            If SQLconn1.State = ConnectionState.Open Then SQLconn1.Close()
            Try
                ' Called after Close, so an exception here is expected and discarded, and the
                ' original message is returned.
                TrSale.Rollback()
            Catch exx As Exception
            End Try
            Return ex.Message
        Finally
            SQLconn1.Dispose()
        End Try

    End Function

#End Region


#Region "Sql Comand "
    ''' <summary>
    ''' Runs any statement or batch text, with no parameters and no transaction, on a fresh
    ''' connection built from SQLconn's string. It returns "" whatever the affected row count is, or
    ''' the error message.
    ''' </summary>
    Public Function SqlCommand(ByVal QueryString As String) As String
        Dim SQLconn1 As New SqlConnection(SQLconn.ConnectionString)


        ' As in the delete methods, Open runs before the Try, so a connection failure reaches the
        ' caller as an exception.
        If SQLconn1.State = ConnectionState.Closed Then SQLconn1.Open()


        Try
            If SQLconn1.State = ConnectionState.Closed Then SQLconn1.Open()
            Dim SQLcmd As New SqlCommand(QueryString, SQLconn1)
            ' This timeout is 300 seconds, against SqlClient's 30-second default, so long batches
            ' are not cut off early.
            SQLcmd.CommandTimeout = 300
            Dim SQLint As Integer = SQLcmd.ExecuteNonQuery()
            Return ""
        Catch ex As Exception
            If SQLconn1.State = ConnectionState.Open Then SQLconn1.Close()
            Return ex.Message
        Finally
            SQLconn1.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Connects to the master database of ServerName with a SQL login instead of using SQLconn. It
    ''' runs the text once and returns "" or the error message.
    ''' </summary>
    Public Function SqlCommand_MasterDB(ByVal QueryString As String, ByVal ServerName As String, ByVal UserID As String, ByVal UserPassword As String) As String

        Try

            Dim Command As New SqlCommand

            ' Open is inside the Try here, so login and network failures come back as a message.
            ' Using disposes the connection on the Return inside it and on any exception.
            Using SQLConnTemp As New SqlConnection
            SQLConnTemp.ConnectionString = "server= " & ServerName & ";database=master ;user id=" & UserID & ";password=" & UserPassword
            SQLConnTemp.Open()


            Dim SQLcmd As New SqlCommand(QueryString, SQLConnTemp)
            SQLcmd.CommandTimeout = 300
            Dim SQLint As Integer = SQLcmd.ExecuteNonQuery()
            Return ""
            End Using
        Catch ex As Exception
            Return ex.Message

        End Try

    End Function
    ''' <summary>
    ''' Variant with a port. The server is written as "host,port", so Server "db1" with AccessPort
    ''' 1433 gives "server=db1,1433", and Network Library=DBMSSOCN selects TCP/IP.
    ''' </summary>
    Public Function SqlCommand_MasterDB(ByVal QueryString As String, ByVal Server As String, ByVal AccessPort As Integer, ByVal UserID As String, ByVal UserPassword As String) As String

        Try

            Dim Command As New SqlCommand

            Using SQLConnTemp As New SqlConnection
            SQLConnTemp.ConnectionString = "server=" & Server & "," & AccessPort & ";Network Library=DBMSSOCN;Initial Catalog=master ;User ID=" & UserID & ";Password=" & UserPassword & ";"
            SQLConnTemp.Open()


            Dim SQLcmd As New SqlCommand(QueryString, SQLConnTemp)
            SQLcmd.CommandTimeout = 300
            Dim SQLint As Integer = SQLcmd.ExecuteNonQuery()
            Return ""
            End Using
        Catch ex As Exception
            Return ex.Message

        End Try

    End Function
#End Region


#Region "GetData By Filter"
    ''' <summary>
    ''' Reads TableName rows whose CriteriaName equals CriteriaValue and uses the first one. If
    ''' several rows match, only the first in the order SQL Server returns them is used.
    ''' </summary>
    Public Function GetDataRowByTabelName(ByVal TableName As String, ByVal CriteriaName As String, ByVal CriteriaValue As String, ByVal Container As Control, Optional ByVal Criteria_IS_String As Boolean = False) As String
        Dim SQLconn1 As New SqlConnection(SQLconn.ConnectionString)
        ' Open is outside the Try, so a failed connection is thrown to the caller instead of
        ' returned as a message.
        If SQLconn1.State = ConnectionState.Closed Then SQLconn1.Open()
        Try
            Dim sqlquery As String = ""
            If Criteria_IS_String = True Then
                sqlquery = "SELECT * FROM " & TableName & " WHERE " & CriteriaName & " = @CriteriaValue"
            Else
                ' A numeric criterion is placed into the text as it stands, as in the delete
                ' methods, so CriteriaValue "15" gives "WHERE col = 15".
                sqlquery = "SELECT * FROM " & TableName & " WHERE " & CriteriaName & " = " & CriteriaValue
            End If

            Dim SQLAdapter As New SqlDataAdapter(sqlquery, SQLconn1)
            ' The parameter goes on the adapter's SelectCommand because Fill runs that command.
            If Criteria_IS_String = True Then SQLAdapter.SelectCommand.Parameters.AddWithValue("@CriteriaValue", If(CriteriaValue, ""))
            Dim DTT As New DataTable
            ' The connection is already open, so Fill uses it and leaves it open, and the Finally
            ' block disposes it.
            SQLAdapter.Fill(DTT)
            If DTT.Rows.Count = 0 Then
                ' No match returns the message "Sorry... this record does not exist" instead of
                ' "", and in that case neither Dr nor the controls are changed.
                Return "عذراً... هذا السجل غير موجود"
            End If
            ' Dr is a class field, so this row stays available to other members after the return
            ' and is replaced by the next successful read.
            Dr = DTT.Rows(0)

            ' The control lookup is built only after Dr is set, and only when a row was found.
            Dim lookup As Dictionary(Of String, List(Of Control)) = GetControlLookup(Container)
            ApplyFieldValuesToControls(DTT.Columns, lookup, "")

            Return ""
        Catch ex As Exception
            If SQLconn1.State = ConnectionState.Open Then SQLconn1.Close()
            Return ex.Message
        Finally
            SQLconn1.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Convenience form for callers that do not need the row. It discards the copy made by the
    ''' three-argument overload.
    ''' </summary>
    Public Function GetDataRowByQuery(ByVal QueryString As String, ByVal Container As Control) As String
        Dim capturedRow As DataRow = Nothing
        Return GetDataRowByQuery(QueryString, Container, capturedRow)
    End Function
    Public Function GetDataRowByQuery(ByVal QueryString As String, ByVal Container As Control, ByRef capturedRow As DataRow) As String
        ' Cleared first, so the caller gets Nothing on no match or on any exception inside the
        ' Try.
        capturedRow = Nothing

        Dim SQLconn1 As New SqlConnection(SQLconn.ConnectionString)
        If SQLconn1.State = ConnectionState.Closed Then SQLconn1.Open()
        Try
            Dim SQLAdapter As New SqlDataAdapter(QueryString, SQLconn1)
            Dim DTT As New DataTable
            ' QueryString runs as given, with no parameters. If it returns several rows, only the
            ' first is used.
            SQLAdapter.Fill(DTT)
            If DTT.Rows.Count = 0 Then
                Return "عذراً... هذا السجل غير موجود"
            End If
            ' The shared Dr points at the row in DTT, while the controls and capturedRow use the
            ' copy made below.
            Dr = DTT.Rows(0)

            ' Clone copies only the schema, and ImportRow adds a copy of row 0, which gives a
            ' one-row table separate from DTT. That row is the one passed to each control and
            ' returned to the caller.
            Dim DTT1 As DataTable = DTT.Clone
            DTT1.ImportRow(DTT.Rows(0))

            ' Every column is compared with every control, so the work grows with columns times
            ' controls. Each control whose Name equals the column name receives that column's
            ' value, and columns with no such control are skipped.
            Dim Controls As List(Of Control) = GetAllControls(Container)
            For Each Column As DataColumn In DTT.Columns
                For Each Controle As Control In Controls
                    If Controle.Name = Column.ColumnName Then
                        ' If this call throws for one control, the loops stop, capturedRow stays
                        ' Nothing and the message is returned, but controls already filled keep
                        ' their new values.
                        GetValueFromfield(Column, Controle, "StopFatoraCostSale", DTT1.Rows(0))
                    End If
                Next
            Next

            ' Assign the row data to the output parameter
            capturedRow = DTT1.Rows(0)


            ' At this point capturedRow holds the copied row and Dr holds DTT's first row, so both
            ' reflect the same data.
            Return ""
        Catch ex As Exception
            If SQLconn1.State = ConnectionState.Open Then SQLconn1.Close()
            Return ex.Message
        Finally
            SQLconn1.Dispose()
        End Try
    End Function


#End Region

End Class
