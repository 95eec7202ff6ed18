' Replaces records across six tables in one SQL Server transaction. For each table it deletes the
' rows whose given field equals the given value, then inserts new rows built from data on screen.
' Tables one to five each get one new row, filled from the controls under Container whose names
' match the table's column names; the sixth can instead take one row per grid row when
' LastTable_IS_DGV is set. For each table a data adapter reads the column layout and a command
' builder turns the added rows into INSERT statements, and nothing is committed until all six
' tables succeed.
#Region "Imports"
Option Explicit On
Imports PrivaFen.MainLibalary.EvnolorLibalary
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.DatePicker
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.ComponentModel
Imports System.Net.Mime.MediaTypeNames
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Management
Imports System.Net.Sockets
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports System.Windows.Forms
Imports System.ComponentModel.Design.ObjectSelectorEditor
Imports System.ComponentModel.Design
#End Region
Partial Public Class EvnolorLibalary

    Public Function AddRowDeleteMultiTable(ByVal Tbl1Name As String, ByVal Tbl2Name As String, ByVal Tbl3Name As String, ByVal Tbl4Name As String, ByVal Tbl5Name As String, ByVal Tbl6Name As String, ByVal Field1 As String, ByVal Field2 As String, ByVal Field3 As String, ByVal Field4 As String, ByVal Field5 As String, ByVal Field6 As String, ByVal Value1 As String, ByVal Value2 As String, ByVal Value3 As String, ByVal Value4 As String, ByVal Value5 As String, ByVal Value6 As String, ByVal Container As Control, Optional ByVal Field1_IS_String As Boolean = False, Optional ByVal Field2_IS_String As Boolean = False, Optional ByVal Field3_IS_String As Boolean = False, Optional ByVal Field4_IS_String As Boolean = False, Optional ByVal Field5_IS_String As Boolean = False, Optional ByVal Field6_IS_String As Boolean = False, Optional ByVal LastTable_IS_DGV As Boolean = False, Optional ByVal GridView As Object = Nothing) As String
        Dim Quer As String = ""
        Dim Da As New SqlClient.SqlDataAdapter
        Dim Dt As New DataTable
        ' A new connection is made from the connection string of the class's SQLconn member. It is
        ' opened below and disposed in Finally whatever the outcome.
        Dim sqlconn As New SqlClient.SqlConnection(Me.SQLconn.ConnectionString)
        Dim sqlcomm As New SqlClient.SqlCommand
        ' Every command below must be given this transaction, because SqlClient rejects a
        ' command on a connection with a pending local transaction unless it is enlisted. Open
        ' and BeginTransaction sit inside the Try, so a failure here is returned as a message.
        Dim Tran As SqlClient.SqlTransaction = Nothing
        Dim sqlbuild As New SqlClient.SqlCommandBuilder
        Dim Message As String
        Try
            If sqlconn.State = ConnectionState.Closed Then sqlconn.Open()
            Tran = sqlconn.BeginTransaction
            'First Table-----------------------------------------------------------------------------------
            Quer = "SELECT * FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value"
            sqlcomm = New SqlClient.SqlCommand(Quer, sqlconn)
            sqlcomm.Transaction = Tran
            ' A Nothing value is replaced by "", so the query then matches only rows whose field
            ' holds an empty string, not rows where it is NULL.
            sqlcomm.Parameters.AddWithValue("@Value", If(Value1, ""))
            Da = New SqlClient.SqlDataAdapter(sqlcomm)
            Dt = New DataTable()
            ' Fill loads the matching rows and the column layout. The loaded rows stay Unchanged,
            ' so the later Update does not write them back; the table serves as a template for the
            ' new row.
            Da.Fill(Dt)
            ' The delete runs after the read and inside the same transaction, so the old rows are
            ' gone before the replacement is inserted, and they come back if anything later fails.
            Quer = "DELETE FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value"
            sqlcomm = New SqlClient.SqlCommand(Quer, sqlconn)
            sqlcomm.Transaction = Tran
            sqlcomm.Parameters.AddWithValue("@Value", If(Value1, ""))
            sqlcomm.ExecuteNonQuery()
            ' Dr is not declared in this method but belongs to the class, so the row being built
            ' is reachable from other members of the class, including GetValueFromControls, while
            ' the loop below runs.
            Dr = Dt.NewRow()
            Dim ControlList As List(Of Control) = GetAllControls(Container)
            ' A column is paired with each control whose Name equals the column name. A column
            ' with no such control keeps its default, which Fill leaves as DBNull, so a NOT NULL
            ' column without a control makes the insert fail and rolls back every table.
            For Each Col As DataColumn In Dt.Columns
                For Each Ctrl As Control In ControlList
                    If Ctrl.Name = Col.ColumnName Then
                        GetValueFromControls(Col, Ctrl)
                    End If
                Next
            Next
            Dt.Rows.Add(Dr)
            ' The builder attaches to Da and derives the INSERT from the SELECT's columns. It has
            ' to exist before Update is called.
            sqlbuild = New SqlClient.SqlCommandBuilder(Da)
            ' Only the one added row has changes, so Update issues a single INSERT for this table.
            Da.Update(Dt)
            'Second Table-----------------------------------------------------------------------------------
            Quer = "SELECT * FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value"
            ' Tables two to five repeat the same read, delete, build and insert steps with their
            ' own name, field and value. Each needs a fresh adapter and DataTable because the
            ' column layout differs from table to table.
            sqlcomm = New SqlClient.SqlCommand(Quer, sqlconn)
            sqlcomm.Transaction = Tran
            sqlcomm.Parameters.AddWithValue("@Value", If(Value2, ""))
            Da = New SqlClient.SqlDataAdapter(sqlcomm)
            Dt = New DataTable()
            Da.Fill(Dt)
            Quer = "DELETE FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value"
            sqlcomm = New SqlClient.SqlCommand(Quer, sqlconn)
            sqlcomm.Transaction = Tran
            sqlcomm.Parameters.AddWithValue("@Value", If(Value2, ""))
            sqlcomm.ExecuteNonQuery()
            Dr = Dt.NewRow()
            Dim ControlList2 As List(Of Control) = GetAllControls(Container)
            For Each Col As DataColumn In Dt.Columns
                For Each Ctrl As Control In ControlList2
                    If Ctrl.Name = Col.ColumnName Then
                        GetValueFromControls(Col, Ctrl)
                    End If
                Next
            Next
            Dt.Rows.Add(Dr)
            sqlbuild = New SqlClient.SqlCommandBuilder(Da)
            Da.Update(Dt)
            'Third Table-----------------------------------------------------------------------------------
            Quer = "SELECT * FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value"
            sqlcomm = New SqlClient.SqlCommand(Quer, sqlconn)
            sqlcomm.Transaction = Tran
            sqlcomm.Parameters.AddWithValue("@Value", If(Value3, ""))
            Da = New SqlClient.SqlDataAdapter(sqlcomm)
            Dt = New DataTable()
            Da.Fill(Dt)
            Quer = "DELETE FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value"
            sqlcomm = New SqlClient.SqlCommand(Quer, sqlconn)
            sqlcomm.Transaction = Tran
            sqlcomm.Parameters.AddWithValue("@Value", If(Value3, ""))
            sqlcomm.ExecuteNonQuery()
            Dr = Dt.NewRow()
            Dim ControlList3 As List(Of Control) = GetAllControls(Container)
            For Each Col As DataColumn In Dt.Columns
                For Each Ctrl As Control In ControlList3
                    If Ctrl.Name = Col.ColumnName Then
                        GetValueFromControls(Col, Ctrl)
                    End If
                Next
            Next
            Dt.Rows.Add(Dr)
            sqlbuild = New SqlClient.SqlCommandBuilder(Da)
            Da.Update(Dt)
            'Fourth Table-----------------------------------------------------------------------------------
            Quer = "SELECT * FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value"
            sqlcomm = New SqlClient.SqlCommand(Quer, sqlconn)
            sqlcomm.Transaction = Tran
            sqlcomm.Parameters.AddWithValue("@Value", If(Value4, ""))
            Da = New SqlClient.SqlDataAdapter(sqlcomm)
            Dt = New DataTable()
            Da.Fill(Dt)
            Quer = "DELETE FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value"
            sqlcomm = New SqlClient.SqlCommand(Quer, sqlconn)
            sqlcomm.Transaction = Tran
            sqlcomm.Parameters.AddWithValue("@Value", If(Value4, ""))
            sqlcomm.ExecuteNonQuery()
            Dr = Dt.NewRow()
            Dim ControlList4 As List(Of Control) = GetAllControls(Container)
            For Each Col As DataColumn In Dt.Columns
                For Each Ctrl As Control In ControlList4
                    If Ctrl.Name = Col.ColumnName Then
                        GetValueFromControls(Col, Ctrl)
                    End If
                Next
            Next
            Dt.Rows.Add(Dr)
            sqlbuild = New SqlClient.SqlCommandBuilder(Da)
            Da.Update(Dt)
            'Fifth Table-----------------------------------------------------------------------------------
            Quer = "SELECT * FROM " & Tbl5Name & " WHERE " & Field5 & " = @Value"
            sqlcomm = New SqlClient.SqlCommand(Quer, sqlconn)
            sqlcomm.Transaction = Tran
            sqlcomm.Parameters.AddWithValue("@Value", If(Value5, ""))
            Da = New SqlClient.SqlDataAdapter(sqlcomm)
            Dt = New DataTable()
            Da.Fill(Dt)
            Quer = "DELETE FROM " & Tbl5Name & " WHERE " & Field5 & " = @Value"
            sqlcomm = New SqlClient.SqlCommand(Quer, sqlconn)
            sqlcomm.Transaction = Tran
            sqlcomm.Parameters.AddWithValue("@Value", If(Value5, ""))
            sqlcomm.ExecuteNonQuery()
            Dr = Dt.NewRow()
            Dim ControlList5 As List(Of Control) = GetAllControls(Container)
            For Each Col As DataColumn In Dt.Columns
                For Each Ctrl As Control In ControlList5
                    If Ctrl.Name = Col.ColumnName Then
                        GetValueFromControls(Col, Ctrl)
                    End If
                Next
            Next
            Dt.Rows.Add(Dr)
            sqlbuild = New SqlClient.SqlCommandBuilder(Da)
            ' An error in any table so far, including this one, jumps to the Catch before Commit,
            ' so the deletes and inserts of the earlier tables are undone along with it.
            Da.Update(Dt)
            'Last Table-----------------------------------------------------------------------------------
            Quer = "SELECT * FROM " & Tbl6Name & " WHERE " & Field6 & " = @Value"
            ' The sixth table is read and cleared in both branches; only the source of its new
            ' rows differs.
            If LastTable_IS_DGV = False Then
                sqlcomm = New SqlClient.SqlCommand(Quer, sqlconn)
                sqlcomm.Transaction = Tran
                sqlcomm.Parameters.AddWithValue("@Value", If(Value6, ""))
                Da = New SqlClient.SqlDataAdapter(sqlcomm)
                Dt = New DataTable()
                Da.Fill(Dt)
                Quer = "DELETE FROM " & Tbl6Name & " WHERE " & Field6 & " = @Value"
                sqlcomm = New SqlClient.SqlCommand(Quer, sqlconn)
                sqlcomm.Transaction = Tran
                sqlcomm.Parameters.AddWithValue("@Value", If(Value6, ""))
                sqlcomm.ExecuteNonQuery()
                Dr = Dt.NewRow()
                Dim ControlList6 As List(Of Control) = GetAllControls(Container)
                For Each Col As DataColumn In Dt.Columns
                    For Each Ctrl As Control In ControlList6
                        If Ctrl.Name = Col.ColumnName Then
                            GetValueFromControls(Col, Ctrl)
                        End If
                    Next
                Next
                Dt.Rows.Add(Dr)
                sqlbuild = New SqlClient.SqlCommandBuilder(Da)
                Da.Update(Dt)
            ElseIf LastTable_IS_DGV = True Then
                ' With LastTable_IS_DGV set, GridView supplies the rows to insert. If GridView is
                ' Nothing or neither grid type, the matching rows are still deleted but no rows
                ' are inserted.
                sqlcomm = New SqlClient.SqlCommand(Quer, sqlconn)
                sqlcomm.Transaction = Tran
                sqlcomm.Parameters.AddWithValue("@Value", If(Value6, ""))
                Da = New SqlClient.SqlDataAdapter(sqlcomm)
                Dt = New DataTable()
                Da.Fill(Dt)
                Quer = "DELETE FROM " & Tbl6Name & " WHERE " & Field6 & " = @Value"
                sqlcomm = New SqlClient.SqlCommand(Quer, sqlconn)
                sqlcomm.Transaction = Tran
                sqlcomm.Parameters.AddWithValue("@Value", If(Value6, ""))
                sqlcomm.ExecuteNonQuery()
                ' GridView is typed Object, so the member calls below are resolved at run time
                ' against the actual grid type.
                If TypeOf GridView Is DataGridView Then
                    For i As Integer = 0 To GridView.Rows.Count - 1
                        ' The placeholder row that a DataGridView shows for entering a new record
                        ' is skipped.
                        If GridView.Rows(i).IsNewRow Then Continue For
                        Dr = Dt.NewRow()
                        For ii As Integer = 0 To GridView.Columns.Count - 1
                            For Each Col As DataColumn In Dt.Columns
                                ' Grid columns are matched to table columns by DataPropertyName,
                                ' but the cell is read by the grid column's Name.
                                If GridView.Columns(ii).DataPropertyName = Col.ColumnName Then
                                    Dr.SetField(Col.ColumnName, GridView.Rows(i).Cells(GridView.Columns(ii).Name).Value)
                                End If
                            Next
                        Next
                        Dt.Rows.Add(Dr)
                        sqlbuild = New SqlClient.SqlCommandBuilder(Da)
                        ' Update runs once per grid row. After each successful Update the added
                        ' row becomes Unchanged, so the next call inserts only the newest row and
                        ' each grid row is written once. For example, three data rows give three
                        ' Updates with one INSERT each.
                        Da.Update(Dt)
                    Next
                ElseIf TypeOf GridView Is DevExpress.XtraGrid.Views.Grid.GridView Then
                    ' In the DevExpress view, i runs from 0 to RowCount - 1 and is passed to
                    ' GetRowCellValue as the row handle. Columns are matched by FieldName.
                    For i As Integer = 0 To GridView.RowCount - 1
                        Dr = Dt.NewRow()
                        For ii As Integer = 0 To GridView.Columns.Count - 1
                            For Each Col As DataColumn In Dt.Columns
                                If GridView.Columns(ii).FieldName = Col.ColumnName Then
                                    ' The cell value is stored, so it must convert to the
                                    ' DataColumn's type. Otherwise SetField throws and every
                                    ' table rolls back.
                                    Dr.SetField(Col.ColumnName, GridView.GetRowCellValue(i, GridView.Columns(ii)))
                                End If
                            Next
                        Next
                        Dt.Rows.Add(Dr)
                        sqlbuild = New SqlClient.SqlCommandBuilder(Da)
                        Da.Update(Dt)
                    Next
                End If
            End If
            ' Commit is reached only after all six tables have been written, so either all the
            ' deletes and inserts are committed together or none are.
            Tran.Commit()
            Message = ""
        Catch ex As Exception
            ' Close rolls back the pending transaction, so the work is undone either way. Errors
            ' from Rollback are swallowed, including the case where Tran is still Nothing because
            ' Open or BeginTransaction failed.
            If sqlconn.State = ConnectionState.Open Then sqlconn.Close()
            Try
                Tran.Rollback()
            Catch : End Try
            Message = ex.Message
        Finally
            sqlconn.Dispose()
        End Try
        ' An empty string signals success to the caller; any other text is the message of the
        ' exception that stopped the work.
        Return Message
    End Function

End Class
