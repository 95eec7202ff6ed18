Imports System.Text
Imports Newtonsoft.Json.Linq

''' <summary>
''' The reference.location pointer in a company's folder: the server and database of its
''' verified reference copy. Its presence is what marks a copy as usable.
''' </summary>
Public NotInheritable Class SilaReferenceLocation
    Public Const FileName As String = "reference.location"

    Public ReadOnly Property Server As String
    Public ReadOnly Property Database As String

    Private Sub New(server As String, database As String)
        Me.Server = server
        Me.Database = database
    End Sub

    ''' <summary>Windows authentication to the copy's database.</summary>
    Public Function ConnectionString() As String
        Return (New SqlClient.SqlConnectionStringBuilder With {
            .DataSource = Server, .InitialCatalog = Database, .IntegratedSecurity = True,
            .ConnectTimeout = 15, .ApplicationName = "SilaReference"}).ConnectionString
    End Function

    ''' <summary>The pointer in the folder, or Nothing when it is missing, unreadable or incomplete.</summary>
    Public Shared Function Read(folder As String) As SilaReferenceLocation
        Try
            Dim target = IO.Path.Combine(folder, FileName)
            If Not IO.File.Exists(target) Then Return Nothing
            Dim inner As JObject = JObject.Parse(IO.File.ReadAllText(target, New UTF8Encoding(False, True)))
            If inner.Value(Of Long)("v") <> 1 Then Return Nothing
            Dim server = inner.Value(Of String)("server")
            Dim database = inner.Value(Of String)("database")
            If String.IsNullOrWhiteSpace(server) OrElse String.IsNullOrWhiteSpace(database) Then Return Nothing
            Return New SilaReferenceLocation(server, database)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return Nothing
        End Try
    End Function

    ''' <summary>Writes the pointer under a temporary name and moves it into place.</summary>
    Public Shared Sub Write(folder As String, server As String, database As String)
        Dim inner As New JObject()
        inner("v") = New JValue(1L)
        inner("server") = New JValue(server)
        inner("database") = New JValue(database)
        Dim target = IO.Path.Combine(folder, FileName)
        Dim temp = target & "." & Guid.NewGuid().ToString("N") & ".tmp"
        IO.File.WriteAllText(temp, inner.ToString(Newtonsoft.Json.Formatting.None), New UTF8Encoding(False))
        Try
            If IO.File.Exists(target) Then IO.File.Delete(target)
            IO.File.Move(temp, target)
        Finally
            If IO.File.Exists(temp) Then IO.File.Delete(temp)
        End Try
    End Sub

    ''' <summary>Deletes the pointer; True when no pointer is left.</summary>
    Public Shared Function Remove(folder As String) As Boolean
        Dim target = IO.Path.Combine(folder, FileName)
        Try
            If IO.File.Exists(target) Then IO.File.Delete(target)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
        End Try
        Return Not IO.File.Exists(target)
    End Function

    ''' <summary>Whether the server names this computer (a loopback alias or the machine name, any instance).</summary>
    Public Shared Function IsLocalServer(server As String) As Boolean
        Return SilaBranchOutboxHost.IsServerPc(New SqlClient.SqlConnectionStringBuilder With {.DataSource = If(server, String.Empty)}.ConnectionString)
    End Function
End Class
