Imports System.Collections.Generic
Imports System.Data.SqlClient

''' <summary>
''' Column value types for parameterised writes. The numbers are those of System.Data.SqlDbType,
''' so a value converts to SqlDbType as it is (8 is Int).
''' </summary>
Public Enum SqlType
    Int = 8
End Enum

''' <summary>
''' Helpers for callers that queue SQL commands and run them together in one transaction.
''' </summary>
Public NotInheritable Class OsamaLibalary

    ''' <summary>
    ''' The text a write reports when it did not commit because the document changed or the
    ''' transaction failed.
    ''' </summary>
    Public Const DBConcurrencyMessage As String = "تغير المستند في جلسة أخرى أو تعذر حفظه؛ أعد تحميله ثم احفظ مرة أخرى."

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Adds one command per non-blank statement, in order, all on one new (closed) connection to
    ''' connectionString. The runner sets the connection and transaction it uses; Dispose releases
    ''' both the commands and their connections.
    ''' </summary>
    Public Shared Sub AddCommand(commands As List(Of SqlCommand), statements As IEnumerable(Of String), connectionString As String)
        If commands Is Nothing Then Throw New ArgumentNullException("commands")
        If statements Is Nothing Then Return
        Dim connection As SqlConnection = Nothing
        For Each statement As String In statements
            If String.IsNullOrWhiteSpace(statement) Then Continue For
            If connection Is Nothing Then connection = New SqlConnection(connectionString)
            commands.Add(New SqlCommand(statement, connection))
        Next
    End Sub

    ''' <summary>
    ''' Disposes every command and each connection they hold, then empties the list.
    ''' </summary>
    Public Shared Sub Dispose(commands As List(Of SqlCommand))
        If commands Is Nothing Then Return
        Dim connections As New HashSet(Of SqlConnection)()
        For Each command As SqlCommand In commands
            If command Is Nothing Then Continue For
            If command.Connection IsNot Nothing Then connections.Add(command.Connection)
            command.Dispose()
        Next
        For Each connection As SqlConnection In connections
            connection.Dispose()
        Next
        commands.Clear()
    End Sub
End Class
