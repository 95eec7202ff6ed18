' Saves edits to one record spread over three tables, inside a single SQL Server transaction. Each
' table is read by a key field and value. Every column is paired with the control of the same name
' under Container and handed to GetValueFromControls, and the adapter then writes the table back
' through a command builder. The third table can instead be rebuilt from a grid: its matching rows
' are deleted and each grid row is inserted. An empty string means everything was committed, a
' missing record returns a not-found message, and an exception returns its message.
#Region "Setup"
Imports System.Data.SqlClient
Imports DevExpress.XtraGrid
#End Region

Partial Public Class EvnolorLibalary
#Region "functions to generate my projects"
    ''' <summary>
    ''' GridView is typed Object, so its Rows, Columns, RowCount and GetRowCellValue calls are bound
    ''' at run time and only work for the two grid types tested below.
    ''' </summary>
    Public Function UpdateRowMultiTable(ByVal Tbl1Name As String, ByVal Tbl2Name As String, ByVal Tbl3Name As String, ByVal Field1 As String, ByVal Field2 As String, ByVal Field3 As String, ByVal Value1 As String, ByVal Value2 As String, ByVal Value3 As String, ByVal Container As Windows.Forms.Control, Optional ByVal Field1_IS_String As Boolean = False, Optional ByVal Field2_IS_String As Boolean = False, Optional ByVal Field3_IS_String As Boolean = False, Optional ByVal LastTable_IS_DGV As Boolean = False, Optional ByVal GridView As Object = Nothing) As String
        Dim SqlQry As String = ""
        Dim Da As New SqlDataAdapter
        Dim Dt As New DataTable
        Dim Conn As New SqlConnection(SQLconn.ConnectionString)
        Dim Cmd As New SqlCommand
        Dim Tran As SqlTransaction = Nothing
        Dim Builder As New SqlCommandBuilder
        Try
            If Conn.State = ConnectionState.Closed Then Conn.Open()
            ' The transaction starts before the first read so that all three tables are committed
            ' or rolled back together.
            Tran = Conn.BeginTransaction
            '=====================================
            '=========== for first table ==========
            '=====================================
            SqlQry = "SELECT * FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value1"
            ' Cmd.Transaction has to be set because a command on a connection with a pending
            ' transaction must be enlisted in it.
            Cmd = New SqlCommand(SqlQry, Conn) : Cmd.Parameters.AddWithValue("@Value1", Value1) : Cmd.Transaction = Tran : Da = New SqlDataAdapter(Cmd) : Dt = New DataTable : Da.Fill(Dt)
            ' With zero rows the transaction is rolled back and the not-found message is returned,
            ' so none of the writes made so far survive.
            If Dt.Rows.Count = 0 Then
                Try : Tran.Rollback() : Catch : End Try
                Return "عذراً... هذا السجل غير موجود"
            End If
            ' Only the first row is paired with controls. Any other rows with the same key stay
            ' unchanged, and Update sends nothing for them.
            Me.Dr = Dt.Rows(0)
            Dim CtrlList As List(Of Control) = GetAllControls(Container)
            For Each Col As DataColumn In Dt.Columns
                For Each ctrl As Control In CtrlList
                    ' Every column is checked against every control, so the cost grows as columns
                    ' times controls.
                    If ctrl.Name = Col.ColumnName Then GetValueFromControls(Col, ctrl)
                Next
            Next
            ' The command builder derives UPDATE, INSERT and DELETE statements from the adapter's
            ' SELECT. It copies that command's connection and transaction, so the write joins
            ' Tran.
            Builder = New SqlCommandBuilder(Da)
            Da.Update(Dt)
            '=====================================
            '=========== for Second table =========
            '=====================================
            SqlQry = "SELECT * FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value2"
            Cmd = New SqlCommand(SqlQry, Conn) : Cmd.Parameters.AddWithValue("@Value2", Value2) : Cmd.Transaction = Tran : Da = New SqlDataAdapter(Cmd) : Dt = New DataTable : Da.Fill(Dt)
            If Dt.Rows.Count = 0 Then
                Try : Tran.Rollback() : Catch : End Try
                Return "عذراً... هذا السجل غير موجود"
            End If
            Me.Dr = Dt.Rows(0)
            Dim CtrlList2 As List(Of Control) = GetAllControls(Container)
            For Each Col As DataColumn In Dt.Columns
                For Each ctrl As Control In CtrlList2
                    If ctrl.Name = Col.ColumnName Then GetValueFromControls(Col, ctrl)
                Next
            Next
            Builder = New SqlCommandBuilder(Da)
            Da.Update(Dt)
            '=====================================
            '=========== for Third table =========
            '=====================================
            SqlQry = "SELECT * FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value3"
            '========================== Not DGV ==========================
            If LastTable_IS_DGV = False Then
                Cmd = New SqlCommand(SqlQry, Conn) : Cmd.Parameters.AddWithValue("@Value3", Value3) : Cmd.Transaction = Tran : Da = New SqlDataAdapter(Cmd) : Dt = New DataTable : Da.Fill(Dt)
                If Dt.Rows.Count = 0 Then
                    Try : Tran.Rollback() : Catch : End Try
                    Return "عذراً... هذا السجل غير موجود"
                End If
                Me.Dr = Dt.Rows(0)
                Dim CtrlList3 As List(Of Control) = GetAllControls(Container)
                For Each Col As DataColumn In Dt.Columns
                    For Each ctrl As Control In CtrlList3
                        If ctrl.Name = Col.ColumnName Then GetValueFromControls(Col, ctrl)
                    Next
                Next
                Builder = New SqlCommandBuilder(Da)
                Da.Update(Dt)
                '========================== Yes DGV & GridView is DataGridView ==========================
            ElseIf LastTable_IS_DGV = True Then
                ' This read only confirms that at least one detail row exists. If none exists,
                ' nothing is deleted and the not-found message is returned.
                Cmd = New SqlCommand(SqlQry, Conn) : Cmd.Parameters.AddWithValue("@Value3", Value3) : Cmd.Transaction = Tran : Da = New SqlDataAdapter(Cmd) : Dt = New DataTable : Da.Fill(Dt)
                If Dt.Rows.Count = 0 Then
                    Try : Tran.Rollback() : Catch : End Try
                    Return "عذراً... هذا السجل غير موجود"
                End If
                Dim DelQry As String = ""
                ' For example, with three stored rows for Value3 and a grid holding two data rows,
                ' all three rows are deleted here and two are inserted below.
                DelQry = "DELETE FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value3"
                Cmd = New SqlCommand(DelQry, Conn) : Cmd.Parameters.AddWithValue("@Value3", Value3) : Cmd.Transaction = Tran : Cmd.ExecuteNonQuery()
                If TypeOf GridView Is DataGridView Then
                    For row As Integer = 0 To GridView.Rows.Count - 1
                        ' The DataGridView keeps an empty placeholder row for new entries, and
                        ' skipping it avoids inserting a blank record.
                        If GridView.Rows(row).IsNewRow Then Continue For
                        Me.Dr = Dt.NewRow
                        For coll As Integer = 0 To GridView.Columns.Count - 1
                            For Each Col As DataColumn In Dt.Columns
                                Dim GVCol = GridView.Columns(coll)
                                If GVCol.DataPropertyName = Col.ColumnName Then
                                    ' The column is matched by DataPropertyName, but the cell is
                                    ' looked up by the grid column's Name. A table column with no
                                    ' matching grid column keeps its default value.
                                    Me.Dr.SetField(Col.ColumnName, GridView.Rows(row).Cells(GridView.Columns(coll).Name).Value)
                                End If
                            Next
                        Next
                        Dt.Rows.Add(Me.Dr)
                        Builder = New SqlCommandBuilder(Da)
                        ' Update runs once per grid row. Rows written earlier are already
                        ' accepted, and the rows filled before the delete are unchanged, so each
                        ' call inserts only the row just added.
                        Da.Update(Dt)
                    Next
                ElseIf TypeOf GridView Is Views.Grid.GridView Then
                    ' Unlike the DataGridView branch, there is no placeholder check here. The loop
                    ' index is passed to GetRowCellValue as the row handle.
                    For row As Integer = 0 To GridView.RowCount - 1
                        Me.Dr = Dt.NewRow
                        For coll As Integer = 0 To GridView.Columns.Count - 1
                            For Each Col As DataColumn In Dt.Columns
                                Dim GVCol = GridView.Columns(coll)
                                If GVCol.FieldName = Col.ColumnName Then
                                    ' Stores the underlying cell value, not the formatted display
                                    ' text.
                                    Me.Dr.SetField(Col.ColumnName, GridView.GetRowCellValue(row, GridView.Columns(coll)))
                                End If
                            Next
                        Next
                        Dt.Rows.Add(Me.Dr)
                        Builder = New SqlCommandBuilder(Da)
                        Da.Update(Dt)
                    Next
                End If
                '========================== Yes DGV & GridView is GridView ==========================
            End If
            ' The commit is reached only after all three tables succeed. With an unrecognised
            ' GridView type, the delete is still committed even though no rows are inserted.
            Tran.Commit()
            Return ""
        Catch ex As Exception
            If Conn.State = ConnectionState.Open Then Conn.Close()
            Try : Tran.Rollback() : Catch : End Try
            ' The caller receives the exception text instead of an empty string. The rollback is
            ' wrapped in its own Try so a failed rollback cannot hide the original message.
            Return ex.Message
        Finally
            ' Dispose runs on every return path, including the early not-found returns, so the
            ' connection is always released.
            Conn.Dispose()
        End Try
    End Function
#End Region
End Class
