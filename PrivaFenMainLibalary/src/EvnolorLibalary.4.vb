' Inserts a record into two related SQL Server tables under one transaction, returning an empty
' string on success and an error or duplicate message otherwise. The first table takes one new
' row, with each of its columns paired with the form control of the same name. The second table
' takes either such a row or one row per line of a DataGridView or DevExpress grid. Before each
' table is written, a SELECT on the given key field checks for an existing row and abandons the
' whole transaction if one is found. Option Strict Off is what lets the grid argument, typed
' Object, be used through late-bound calls.
Option Strict Off
Imports System.Data
Imports System.Data.OleDb
Imports System
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core
Imports System.Data.SqlClient
Imports System.Data.Common
Imports DevExpress.XtraGrid

Partial Public Class EvnolorLibalary

    '###########################################################################################################################################################################################################################################
    Public Function AddNewRowMultiTable(ByVal Tbl1Name As String, ByVal Tbl2Name As String, ByVal Field1 As String, ByVal Field2 As String,
                               ByVal Value1 As String, ByVal Value2 As String, ByVal Container As Windows.Forms.Control, Optional ByVal Field1_IS_String As Boolean = False,
                               Optional ByVal Field2_IS_String As Boolean = False, Optional ByVal LastTable_IS_DGV As Boolean = False, Optional GridView As Object = Nothing) As String
        Dim ComamndText As String = ""
        Dim DA As New SqlDataAdapter
        Dim DT As New DataTable
        Dim Con As New SqlConnection(SQLconn.ConnectionString)

        Dim selectCommand As New SqlCommand
        Dim DBTrans As SqlTransaction = Nothing
        Dim CMB As New SqlCommandBuilder
        Try
            If Con.State = ConnectionState.Closed Then Con.Open()
            ' Every later command joins this transaction, so a duplicate or error in the second
            ' table also undoes the insert already sent to the first.
            DBTrans = Con.BeginTransaction
            '======================================================================================1
            ComamndText = "SELECT * FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value1"
            selectCommand = New SqlCommand(ComamndText, Con)
            ' A command on a connection with a pending transaction must carry that transaction, or
            ' ADO.NET refuses to execute it.
            selectCommand.Transaction = DBTrans
            ' A Nothing value becomes an empty string, so the duplicate check then looks for rows
            ' whose field equals ''.
            selectCommand.Parameters.Add("@Value1", SqlDbType.NVarChar).Value = If(Value1, "")
            DA = New SqlDataAdapter(selectCommand)
            DT = New DataTable
            DA.Fill(DT)
            ' Any matching row counts as a duplicate. The rollback is wrapped so that a failure
            ' there cannot stop the duplicate message from being returned.
            If DT.Rows.Count > 0 Then
                Try
                    DBTrans.Rollback()
                Catch
                End Try
                Return "عذراً... هذا السجل موجود مسبقا"
            End If
            ' Dr is a member outside this method. It gets the new row before the controls are
            ' matched, and that same row is added to the table afterwards.
            Dr = DT.NewRow()
            Dim Lst As List(Of Windows.Forms.Control) = GetAllControls(Container)
            For Each clm As DataColumn In DT.Columns
                For Each ctrl As Windows.Forms.Control In Lst
                    ' Matching is by exact name, so only controls named the same as a column are
                    ' passed to the helper for that column.
                    If ctrl.Name = clm.ColumnName Then
                        GetValueFromControls(clm, ctrl)
                    End If
                Next
            Next
            DT.Rows.Add(Dr)
            ' The builder derives the INSERT from the SELECT's columns. Update sends only rows in
            ' the Added state, which here is the single new row.
            CMB = New SqlCommandBuilder(DA)
            DA.Update(DT)
            '======================================================================================2
            ComamndText = "SELECT * FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value2"
            If LastTable_IS_DGV = False Then
                selectCommand = New SqlCommand(ComamndText, Con)
                selectCommand.Transaction = DBTrans
                selectCommand.Parameters.Add("@Value2", SqlDbType.NVarChar).Value = If(Value2, "")
                DA = New SqlDataAdapter(selectCommand)
                DT = New DataTable
                DA.Fill(DT)
                If DT.Rows.Count > 0 Then
                    Try
                        DBTrans.Rollback()
                    Catch
                    End Try
                    Return "عذراً... هذا السجل موجود مسبقا"
                End If
                Dr = DT.NewRow()
                Dim Lst2 As List(Of Windows.Forms.Control) = GetAllControls(Container)
                For Each clm As DataColumn In DT.Columns
                    For Each ctrl As Windows.Forms.Control In Lst2
                        If ctrl.Name = clm.ColumnName Then
                            GetValueFromControls(clm, ctrl)
                        End If
                    Next
                Next
                DT.Rows.Add(Dr)
                CMB = New SqlCommandBuilder(DA)
                DA.Update(DT)
            ElseIf LastTable_IS_DGV = True Then
                selectCommand = New SqlCommand(ComamndText, Con)
                selectCommand.Transaction = DBTrans
                selectCommand.Parameters.Add("@Value2", SqlDbType.NVarChar).Value = If(Value2, "")
                DA = New SqlDataAdapter(selectCommand)
                DT = New DataTable
                DA.Fill(DT)
                If DT.Rows.Count > 0 Then
                    Try
                        DBTrans.Rollback()
                    Catch
                    End Try
                    Return "عذراً... هذا السجل موجود مسبقا"
                End If
                If TypeOf GridView Is Windows.Forms.DataGridView Then
                    Dim RowCout As Integer = GridView.Rows.Count - 1
                    For iRow As Integer = 0 To RowCout
                        ' The grid's trailing placeholder row is skipped. With three rows shown,
                        ' RowCout is 2, index 2 is the placeholder, and only indices 0 and 1 are
                        ' inserted.
                        If GridView.Rows(iRow).IsNewRow Then Continue For
                        Dr = DT.NewRow()
                        Dim Count As Integer = GridView.Columns.Count - 1
                        For i As Integer = 0 To Count
                            For Each clm As DataColumn In DT.Columns
                                ' A cell is mapped to a table column through its grid column's
                                ' DataPropertyName, but it is read by the grid column's Name.
                                If GridView.Columns(i).DataPropertyName = clm.ColumnName Then
                                    Dr.SetField(clm.ColumnName, GridView.Rows(iRow).Cells(GridView.Columns(i).Name).Value)
                                End If
                            Next
                        Next
                        DT.Rows.Add(Dr)
                        CMB = New SqlCommandBuilder(DA)
                        ' Update runs once per grid row. Rows sent by an earlier call were
                        ' accepted by that call, so each call inserts only the row just added.
                        DA.Update(DT)
                    Next
                ElseIf TypeOf GridView Is Views.Grid.GridView Then
                    Dim RowCout As Integer = GridView.RowCount - 1
                    ' Indices 0 to RowCount-1 are used as row handles, and unlike the DataGridView
                    ' branch no row is skipped.
                    For iRow As Integer = 0 To RowCout
                        Dr = DT.NewRow()
                        Dim Count As Integer = GridView.Columns.Count - 1
                        For i As Integer = 0 To Count
                            For Each clm As DataColumn In DT.Columns
                                If GridView.Columns(i).FieldName = clm.ColumnName Then
                                    ' Stores the underlying cell value, not the formatted display
                                    ' text.
                                    Dr.SetField(clm.ColumnName, GridView.GetRowCellValue(iRow, GridView.Columns(i)))
                                End If
                            Next
                        Next
                        DT.Rows.Add(Dr)
                        CMB = New SqlCommandBuilder(DA)
                        DA.Update(DT)
                    Next
                End If
            End If
            ' Commit is reached only if no duplicate was found and no exception was thrown.
            DBTrans.Commit()
            Return ""
        Catch ex As Exception
            ' The connection is closed before the rollback is tried. Errors from the rollback are
            ' swallowed, so the caller receives ex.Message.
            If Con.State = ConnectionState.Open Then
                Con.Close()
            End If
            Try
                DBTrans.Rollback()
            Catch
            End Try
            Return ex.Message
        Finally
            ' Dispose runs on every path, including the early duplicate returns.
            Con.Dispose()
        End Try
    End Function

End Class
