Imports System.Data.SqlClient

' Members callers read on the data access: the awaited forms of its reads and writes run the same
' call on a pool thread, so the form stays responsive while the database answers.
Partial Public Class SilaDataAccess

    Public Function GetDataTableAsync(ByVal query As String) As Task(Of DataTable)
        Return Task.Run(Function() GetDataTable(query))
    End Function

    Public Function SqlCommandAsync(ByVal query As String) As Task(Of String)
        Return Task.Run(Function() SqlCommand(query))
    End Function

    Public Function CheckRecordExsistAsync(ByVal query As String) As Task(Of Boolean)
        Return Task.Run(Function() CheckRecordExsist(query))
    End Function

    ' The fields are copied before the work leaves the caller's thread.
    Public Function UpdateFieldRowAsync(ByVal tableName As String, ByVal criteriaName As String, ByVal criteriaValue As String, ByVal values As IEnumerable(Of KeyValuePair(Of String, Object))) As Task(Of String)
        Dim captured = PrivaFen.MainLibalary.EvnolorLibalary.SnapshotFieldValues(values)
        Return Task.Run(Function() UpdateFieldRow(tableName, criteriaName, criteriaValue, captured))
    End Function

    ' One table per query, in the order given, read over one connection of its own.
    Public Function GetDataSet(ByVal connectionString As String, ByVal queries As IEnumerable(Of String)) As DataSet
        Dim result As New DataSet()
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            For Each query As String In queries
                Using adapter As New SqlDataAdapter(query, connection)
                    adapter.SelectCommand.CommandTimeout = 0
                    Dim table As New DataTable()
                    adapter.Fill(table)
                    result.Tables.Add(table)
                End Using
            Next
        End Using
        Return result
    End Function

    ' Inserts a row holding only its SaveUser and reads back the identity that insert made, in one
    ' statement, so no other user's row can be taken for it. A failure comes back as the message.
    Public Function AddIdentityRowAsync(ByVal tableName As String, ByVal identityColumn As String, ByVal saveUser As Long) As Task(Of VelratoIdentityInsertResult)
        If SilaCompanyLinkState.Blocks(SQLconn) Then
            Return Task.FromResult(New VelratoIdentityInsertResult() With {.Identity = 0L, .ErrorMessage = "انقطع الاتصال بالشركة. اضغط على سطر الحالة للعمل على الفرع.", .UsedAtomicIdentity = False})
        End If
        Dim connectionString As String = SQLconn.ConnectionString
        Return Task.Run(Function()
                            Try
                                Using connection As New SqlConnection(connectionString),
                                      command As New System.Data.SqlClient.SqlCommand("INSERT INTO " & tableName & " (SaveUser) VALUES (@SaveUser); SELECT CAST(SCOPE_IDENTITY() AS bigint) AS [" & identityColumn & "]", connection)
                                    command.Parameters.AddWithValue("@SaveUser", saveUser)
                                    connection.Open()
                                    Dim identity As Object = command.ExecuteScalar()
                                    Return New VelratoIdentityInsertResult() With {.Identity = If(identity Is Nothing OrElse IsDBNull(identity), 0L, CLng(identity)), .ErrorMessage = "", .UsedAtomicIdentity = True}
                                End Using
                            Catch ex As Exception
                                Return New VelratoIdentityInsertResult() With {.Identity = 0L, .ErrorMessage = ex.Message, .UsedAtomicIdentity = False}
                            End Try
                        End Function)
    End Function

    Public Sub Msg(ByVal message As String, ByVal title As String)
        DevExpress.XtraEditors.XtraMessageBox.Show(message, title)
    End Sub

End Class
