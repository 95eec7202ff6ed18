' Extends the multi-table record loader to six tables. The first table must match or the not-found
' message is returned. Tables two to five fill same-named controls under Container when they
' match, and the sixth does the same or, with LastTable_IS_DGV, fills GridControl. All queries run
' on one connection opened for the call and disposed in the Finally, and each matched row passes
' through the class field Dr before GetValueFromfield is called. The returned string is empty on
' success and otherwise carries a message.
Imports System.Data.SqlClient

Partial Public Class EvnolorLibalary
    ''' <summary>
    ''' Declared without an access modifier, which for a class member means Public, so it overloads
    ''' the public four- and five-table versions. The connection is opened before the Try, so a
    ''' connection error reaches the caller as an exception.
    ''' </summary>
    Function GetDataRowMultiTable(ByVal Tbl1Name As String, ByVal Tbl2Name As String, ByVal Tbl3Name As String, ByVal Tbl4Name As String, ByVal Tbl5Name As String, ByVal Tbl6Name As String, ByVal Field1 As String, ByVal Field2 As String, ByVal Field3 As String, ByVal Field4 As String, ByVal Field5 As String, ByVal Field6 As String, ByVal Value1 As String, Value2 As String, Value3 As String, Value4 As String, Value5 As String, Value6 As String, ByVal Container As Control, Optional ByVal Field1_IS_String As Boolean = False, Optional ByVal Field2_IS_String As Boolean = False, Optional ByVal Field3_IS_String As Boolean = False, Optional ByVal Field4_IS_String As Boolean = False, Optional ByVal Field5_IS_String As Boolean = False, Optional ByVal Field6_IS_String As Boolean = False, Optional LastTable_IS_DGV As Boolean = False, Optional ByVal GridControl As Object = Nothing) As String
        Dim conSite As New SqlConnection(SQLconn.ConnectionString)
        If conSite.State = ConnectionState.Closed Then
            conSite.Open()
        End If
        Try
            Dim qry As String = ""
            ' The flag chooses between two identical statements, so matching depends only on how
            ' the server compares the string parameter with the column.
            If Field1_IS_String Then
                qry = "SELECT * FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value1"
            Else
                qry = "SELECT * FROM " & Tbl1Name & " WHERE " & Field1 & " = @Value1"
            End If

            Dim Adapt As New SqlDataAdapter(qry, conSite)
            Adapt.SelectCommand.Parameters.AddWithValue("@Value1", If(Value1, ""))
            Dim DT As New DataTable
            Adapt.Fill(DT)
            ' Unlike the secondary tables, an empty primary result ends the call with the
            ' not-found message before Dr or any control is touched.
            If DT.Rows.Count = 0 Then Return "عذراً... هذا السجل غير موجود"
            Dr = DT.Rows(0)

            ' ConLst is rebuilt before each later table, so controls are looked up from Container
            ' again each time.
            Dim ConLst As List(Of Control) = GetAllControls(Container)
            For Each col As DataColumn In DT.Columns
                For Each ccc As Control In ConLst
                    ' Each control whose Name equals the column name gets the call. A control that
                    ' matches columns in several tables receives the later table's column last.
                    If ccc.Name = col.ColumnName Then GetValueFromfield(col, ccc, "", Nothing)
                Next
            Next

            If Field2_IS_String Then
                qry = "SELECT * FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value2"
            Else
                qry = "SELECT * FROM " & Tbl2Name & " WHERE " & Field2 & " = @Value2"
            End If
            Adapt = New SqlDataAdapter(qry, conSite)
            Adapt.SelectCommand.Parameters.AddWithValue("@Value2", If(Value2, ""))
            DT = New DataTable
            Adapt.Fill(DT)
            ' Example: if table two returns no rows, the controls filled from table one stay as
            ' they are, and table three is still queried.
            If DT.Rows.Count > 0 Then
                Dr = DT.Rows(0)

                ConLst = GetAllControls(Container)
                For Each col As DataColumn In DT.Columns
                    For Each ccc As Control In ConLst
                        If ccc.Name = col.ColumnName Then GetValueFromfield(col, ccc, "", Nothing)
                    Next
                Next
            End If

            If Field3_IS_String Then
                qry = "SELECT * FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value3"
            Else
                qry = "SELECT * FROM " & Tbl3Name & " WHERE " & Field3 & " = @Value3"
            End If
            Adapt = New SqlDataAdapter(qry, conSite)
            Adapt.SelectCommand.Parameters.AddWithValue("@Value3", If(Value3, ""))
            DT = New DataTable
            Adapt.Fill(DT)
            If DT.Rows.Count > 0 Then
                Dr = DT.Rows(0)

                ConLst = GetAllControls(Container)
                For Each col As DataColumn In DT.Columns
                    For Each ccc As Control In ConLst
                        If ccc.Name = col.ColumnName Then GetValueFromfield(col, ccc, "", Nothing)
                    Next
                Next
            End If

            If Field4_IS_String Then
                qry = "SELECT * FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value4"
            Else
                qry = "SELECT * FROM " & Tbl4Name & " WHERE " & Field4 & " = @Value4"
            End If
            Adapt = New SqlDataAdapter(qry, conSite)
            Adapt.SelectCommand.Parameters.AddWithValue("@Value4", If(Value4, ""))
            DT = New DataTable
            Adapt.Fill(DT)
            If DT.Rows.Count > 0 Then
                Dr = DT.Rows(0)

                ConLst = GetAllControls(Container)
                For Each col As DataColumn In DT.Columns
                    For Each ccc As Control In ConLst
                        If ccc.Name = col.ColumnName Then GetValueFromfield(col, ccc, "", Nothing)
                    Next
                Next
            End If

            If Field5_IS_String Then
                qry = "SELECT * FROM " & Tbl5Name & " WHERE " & Field5 & " = @Value5"
            Else
                qry = "SELECT * FROM " & Tbl5Name & " WHERE " & Field5 & " = @Value5"
            End If
            Adapt = New SqlDataAdapter(qry, conSite)
            Adapt.SelectCommand.Parameters.AddWithValue("@Value5", If(Value5, ""))
            DT = New DataTable
            Adapt.Fill(DT)
            If DT.Rows.Count > 0 Then
                Dr = DT.Rows(0)

                ConLst = GetAllControls(Container)
                For Each col As DataColumn In DT.Columns
                    For Each ccc As Control In ConLst
                        If ccc.Name = col.ColumnName Then GetValueFromfield(col, ccc, "", Nothing)
                    Next
                Next
            End If

            If Field6_IS_String Then
                qry = "SELECT * FROM " & Tbl6Name & " WHERE " & Field6 & " = @Value6"
            Else
                qry = "SELECT * FROM " & Tbl6Name & " WHERE " & Field6 & " = @Value6"
            End If

            ' Only the sixth table can be routed to a grid. When LastTable_IS_DGV is False, it is
            ' handled exactly like tables two to five.
            If LastTable_IS_DGV = False Then
                Adapt = New SqlDataAdapter(qry, conSite)
                Adapt.SelectCommand.Parameters.AddWithValue("@Value6", If(Value6, ""))
                DT = New DataTable
                Adapt.Fill(DT)
                If DT.Rows.Count > 0 Then
                    Dr = DT.Rows(0)

                    ConLst = GetAllControls(Container)
                    For Each col As DataColumn In DT.Columns
                        For Each ccc As Control In ConLst
                            If ccc.Name = col.ColumnName Then GetValueFromfield(col, ccc, "", Nothing)
                        Next
                    Next
                End If
            ElseIf LastTable_IS_DGV = True Then
                Adapt = New SqlDataAdapter(qry, conSite)
                Adapt.SelectCommand.Parameters.AddWithValue("@Value6", If(Value6, ""))
                DT = New DataTable
                Adapt.Fill(DT)
                ' TypeOf on the Object parameter picks the grid kind at run time. For a
                ' DataGridView, existing rows are cleared and rebuilt one per result row, and only
                ' non-null values are copied, into columns whose DataPropertyName equals a result
                ' column.
                If TypeOf (GridControl) Is DataGridView Then
                    GridControl.Rows.Clear()
                    If DT.Rows.Count > 0 Then
                        For i As Integer = 0 To DT.Rows.Count - 1
                            Dr = DT.Rows(i)
                            GridControl.Rows.Add()
                            For j As Integer = 0 To GridControl.Columns.Count - 1
                                For Each col As DataColumn In DT.Columns
                                    If GridControl.Columns(j).DataPropertyName = col.ColumnName And IsDBNull(Dr(col.ColumnName)) = False Then
                                        GridControl.Rows(i).Cells(GridControl.Columns(j).Name).Value = Dr(col.ColumnName)
                                    End If
                                Next
                            Next
                        Next
                    End If
                ElseIf TypeOf (GridControl) Is DevExpress.XtraGrid.Views.Grid.GridView Then
                    ' A DevExpress GridView receives the DataTable itself instead of copied rows.
                    GridControl.DataSource = DT
                End If
            End If

            Return ""
        Catch ex As Exception
            ' Any exception after Open, including a bad table or field name, comes back as its
            ' message. Tables read before the failure have already reached the form.
            Return ex.Message()
        Finally
            ' Runs on every return path once the Try is entered, including the early not-found
            ' return.
            conSite.Dispose()
        End Try
    End Function
End Class
