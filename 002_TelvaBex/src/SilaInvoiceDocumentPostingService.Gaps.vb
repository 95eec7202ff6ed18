Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class SilaInvoiceDocumentPostingService
    ' Inserts one row from the column/value pairs and returns its identity. OUTPUT goes INTO a
    ' table variable because SQL Server rejects a plain OUTPUT clause on a table with triggers.
    Private Shared Function InsertValues(con As SqlConnection, tx As SqlTransaction, table As String, values As IDictionary(Of String, Object), identity As String) As Long
        Return Convert.ToInt64(Scalar(con, tx, InsertSql(table, values, identity, False), InsertArgs(values)), CultureInfo.InvariantCulture)
    End Function

    ' As InsertValues, but exactly one row must be written, or error 51000 aborts the save.
    Private Shared Function InsertValuesExact(con As SqlConnection, tx As SqlTransaction, table As String, values As IDictionary(Of String, Object), identity As String) As Long
        Return Convert.ToInt64(Scalar(con, tx, InsertSql(table, values, identity, True), InsertArgs(values)), CultureInfo.InvariantCulture)
    End Function

    Private Shared Function InsertSql(table As String, values As IDictionary(Of String, Object), identity As String, exact As Boolean) As String
        Dim columns As New List(Of String), tokens As New List(Of String)
        For Each pair In values
            columns.Add("[" & pair.Key.Replace("]", "]]") & "]")
            tokens.Add("@p" & tokens.Count.ToString(CultureInfo.InvariantCulture))
        Next
        Return "DECLARE @ids TABLE(ID bigint); INSERT dbo.[" & table.Replace("]", "]]") & "](" & String.Join(",", columns) & ") OUTPUT INSERTED.[" & identity.Replace("]", "]]") & "] INTO @ids VALUES(" & String.Join(",", tokens) & ");" &
            If(exact, " IF (SELECT COUNT(*) FROM @ids)<>1 THROW 51000,N'تغير المستند أثناء الحفظ.',1;", "") & " SELECT TOP(1) ID FROM @ids"
    End Function

    Private Shared Function InsertArgs(values As IDictionary(Of String, Object)) As Object()
        Dim args As New List(Of Object)
        For Each pair In values
            args.Add("@p" & (args.Count \ 2).ToString(CultureInfo.InvariantCulture)) : args.Add(pair.Value)
        Next
        Return args.ToArray()
    End Function

    ' A payload missing any named column is refused before anything is written.
    Private Shared Sub RequireEffectiveColumns(table As DataTable, columns As IEnumerable(Of String))
        For Each name In columns
            If table Is Nothing OrElse Not table.Columns.Contains(name) Then Throw New InvalidOperationException("مقترح التصحيح غير مكتمل.")
        Next
    End Sub
End Class
