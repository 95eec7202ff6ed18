' Builds a text message about a shift's pending documents by running a parameterized query and
' formatting the resulting table. The public function skips the query for a zero shift id, then
' hands SQL from BuildShiftPendingDocumentsSql to a helper that opens its own connection and
' copies the reader into a DataTable.
Imports System.Data.SqlClient

Partial Public Module SilaShiftService

    Public Async Function BuildShiftPendingDocumentsMessageAsync(shiftID As Long) As Task(Of String)
        ' A shift id that converts to zero returns an empty message without touching the database.
        If OBJ.ToDec(shiftID, Nothing) = 0 Then
            Return ""
        End If

        Try
            ' The placeholder name passed here must match the "@ShiftID" parameter the helper
            ' binds.
            Dim pendingDocsTable As DataTable = Await ExecuteShiftDataTableAsync(BuildShiftPendingDocumentsSql("@ShiftID"), shiftID).ConfigureAwait(False)
            Return FormatShiftPendingDocumentsMessage(pendingDocsTable)
        Catch ex As Exception
            ' Any failure is logged and passed on to the caller, so it is not mistaken for
            ' having no pending documents.
            Trace.WriteLine("Shift pending audit failed. ShiftID=" & shiftID.ToString() & "; " & ex.ToString())
            Throw
        End Try
    End Function

    Private Async Function ExecuteShiftDataTableAsync(sql As String, shiftID As Long) As Task(Of DataTable)
        Dim resultTable As New DataTable
        Dim connString As String = OBJ.SQLconn.ConnectionString

        ' Only the connection string is reused, so this query runs on its own connection, separate
        ' from OBJ.SQLconn.
        Using shiftConn As New SqlConnection(connString)
            Await shiftConn.OpenAsync().ConfigureAwait(False)
            Using shiftCmd As New SqlCommand(sql, shiftConn)
                shiftCmd.CommandTimeout = 120
                shiftCmd.Parameters.Add("@ShiftID", SqlDbType.BigInt).Value = shiftID
                Using dr As SqlDataReader = Await shiftCmd.ExecuteReaderAsync().ConfigureAwait(False)
                    ' Columns come from the reader's schema before any row is read, so each value
                    ' array lines up with the column order and types.
                    For i As Integer = 0 To dr.FieldCount - 1
                        resultTable.Columns.Add(dr.GetName(i), dr.GetFieldType(i))
                    Next

                    While Await dr.ReadAsync().ConfigureAwait(False)
                        Dim values(dr.FieldCount - 1) As Object
                        dr.GetValues(values)
                        resultTable.Rows.Add(values)
                    End While
                End Using
            End Using
        End Using

        ' With no matching rows, the table still has its columns but holds no rows.
        Return resultTable
    End Function

End Module
