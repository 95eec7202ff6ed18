' Shared data-access helpers for the manufacturing batch service, and every one runs on a
' caller-supplied SqlConnection and SqlTransaction. Command builds parameterized SqlCommands from
' alternating name/value pairs, and Query, Scalar and Execute run them. InsertValues,
' UpdateMovement and InsertJournal build on those to write rows. The typed DataRow readers return
' a fallback or Nothing when a column is absent or null. WriterScope sets two session-context
' flags for the life of a write and then puts back whatever values they held before.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Linq
Imports System.Text.RegularExpressions

Partial Public NotInheritable Class SilaManufacturingBatchService

    ''' <summary>
    ''' Takes the largest positive UnitKmia among the item's units; for units of 1, 12 and 24 it
    ''' returns 24. When the item has no positive unit, MAX yields NULL and the function returns 1.
    ''' </summary>
    Private Shared Function MaxFactor(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal item As Long) As Decimal
        Dim value = Scalar(con, tx, "SELECT MAX(UnitKmia) FROM dbo.TblUnity WHERE ItemID=@item AND UnitKmia>0", "@item", item)
        If value IsNot Nothing AndAlso value IsNot DBNull.Value Then Return Convert.ToDecimal(value)
        Return 1D
    End Function

    ''' <summary>
    ''' The amount is rounded to 3 places first, so 0.0004 becomes 0 and no row is written, while
    ''' any rounded negative throws. A debit fills ma and Currma, and a credit fills da and Currda.
    ''' CurrSarf is fixed at 1, so the currency and local columns always carry the same figure.
    ''' </summary>
    Private Shared Sub InsertJournal(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal invoice As Long, ByVal sheet As Long, ByVal qaid As Long, ByVal tree As Long, ByVal center As Long, ByVal currency As Long, ByVal amount As Decimal, ByVal debit As Boolean, ByVal note As String)
        amount = Money(amount)
        If amount = 0D Then Return
        If amount < 0D Then Throw New InvalidOperationException("تكلفة المخزون لا يمكن أن تكون سالبة.")
        Execute(con, tx, "INSERT dbo.TblQaid(QaidID,DocumentType,DocumentID,TreeID,TreeCostID,CurrID,CurrSarf,Currma,Currda,ma,da,DocumentWait,Del,Note) VALUES(@qaid,@sheet,@invoice,@tree,@center,@curr,1,@ma,@da,@ma,@da,0,0,@note)",
            "@qaid", qaid, "@sheet", sheet, "@invoice", invoice, "@tree", tree, "@center", center, "@curr", currency, "@ma", If(debit, amount, 0D), "@da", If(debit, 0D, amount), "@note", If(note, ""))
    End Sub

    ''' <summary>
    ''' The guard requires the transaction to belong to this exact open connection, so that every
    ''' later call joins one atomic unit of work.
    ''' </summary>
    Private Shared Sub RequireTransaction(ByVal con As SqlConnection, ByVal tx As SqlTransaction)
        If con Is Nothing OrElse con.State <> ConnectionState.Open OrElse tx Is Nothing OrElse tx.Connection IsNot con Then Throw New InvalidOperationException("يلزم اتصال ومعاملة مذكرة التصنيع نفسها.")
    End Sub

    ''' <summary>
    ''' Money is rounded to 3 decimals with midpoint away from zero: 2.0005 becomes 2.001 and
    ''' -2.0005 becomes -2.001.
    ''' </summary>
    Private Shared Function Money(ByVal value As Decimal) As Decimal
        Return Decimal.Round(value, 3, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Unit costs keep 6 decimals, finer than Money, so that quantity times cost loses little
    ''' before the final 3-place rounding.
    ''' </summary>
    Private Shared Function UnitCost(ByVal value As Decimal) As Decimal
        Return Decimal.Round(value, 6, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' A missing column and a DB null both return the fallback, which lets one reader serve result
    ''' sets of different shapes; the value is converted with the invariant culture.
    ''' </summary>
    Private Shared Function N(ByVal row As DataRow, ByVal name As String, Optional ByVal fallback As Decimal = 0D) As Decimal
        If Not row.Table.Columns.Contains(name) OrElse row.IsNull(name) Then Return fallback
        Return Convert.ToDecimal(row(name), CultureInfo.InvariantCulture)
    End Function

    Private Shared Function S(ByVal row As DataRow, ByVal name As String, Optional ByVal fallback As String = "") As String
        If Not row.Table.Columns.Contains(name) OrElse row.IsNull(name) Then Return fallback
        Return Convert.ToString(row(name))
    End Function

    ''' <summary>
    ''' Only the date part is kept, so 10:30 on a day compares equal to midnight of that same day.
    ''' </summary>
    Private Shared Function D(ByVal row As DataRow, ByVal name As String) As Date?
        If Not row.Table.Columns.Contains(name) OrElse row.IsNull(name) Then Return Nothing
        Return Convert.ToDateTime(row(name), CultureInfo.InvariantCulture).Date
    End Function

    Private Shared Function ND(ByVal row As DataRow, ByVal name As String) As Decimal?
        If Not row.Table.Columns.Contains(name) OrElse row.IsNull(name) Then Return Nothing
        Return Convert.ToDecimal(row(name), CultureInfo.InvariantCulture)
    End Function

    Private Shared Function NL(ByVal row As DataRow, ByVal name As String) As Long?
        If Not row.Table.Columns.Contains(name) OrElse row.IsNull(name) Then Return Nothing
        Return Convert.ToInt64(row(name), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The values array alternates parameter name and value, and a Nothing value is sent as DBNull.
    ''' A Decimal value gets a fixed precision of 28 and scale of 8, instead of a precision inferred
    ''' from each value.
    ''' </summary>
    Private Shared Function Command(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal sql As String, ByVal values() As Object) As SqlCommand
        Dim cmd = New SqlCommand(sql, con, tx) With {.CommandTimeout = 120}
        For i = 0 To values.Length - 1 Step 2
            Dim value As Object = If(values(i + 1), DBNull.Value)
            Dim parameter = cmd.Parameters.AddWithValue(CStr(values(i)), value)
            If TypeOf value Is Decimal Then parameter.SqlDbType = SqlDbType.Decimal : parameter.Precision = 28 : parameter.Scale = 8
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' The adapter fills the table inside the caller's transaction, because the command already
    ''' carries that transaction.
    ''' </summary>
    Private Shared Function Query(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
        Dim data = New DataTable()
        Using cmd = Command(con, tx, sql, values)
            Using adapter = New SqlDataAdapter(cmd)
                adapter.Fill(data)
            End Using
        End Using
        Return data
    End Function

    Private Shared Function Scalar(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Using cmd = Command(con, tx, sql, values)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Shared Sub Execute(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal sql As String, ByVal ParamArray values() As Object)
        Using cmd = Command(con, tx, sql, values)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Function InsertValues(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal table As String, ByVal values As IDictionary(Of String, Object), ByVal identity As String) As Long
        Dim columns = New List(Of String)()
        Dim tokens = New List(Of String)()
        Dim args = New List(Of Object)()
        For Each pair In values
            If Not Regex.IsMatch(pair.Key, "^[A-Za-z][A-Za-z0-9_]*$") Then Throw New ArgumentException("اسم حقل غير صالح.")
            Dim token = "@p" & tokens.Count.ToString(CultureInfo.InvariantCulture)
            columns.Add("[" & pair.Key & "]") : tokens.Add(token) : args.Add(token) : args.Add(pair.Value)
        Next
        Return Convert.ToInt64(Scalar(con, tx, "DECLARE @ids TABLE(ID bigint); INSERT dbo.[" & table & "](" & String.Join(",", columns) & ") OUTPUT INSERTED.[" & identity & "] INTO @ids VALUES(" & String.Join(",", tokens) & "); SELECT ID FROM @ids", args.ToArray()))
    End Function

    ''' <summary>
    ''' The FatoraID and DocumentType keys are skipped, so a row's owning document can't be moved.
    ''' The WHERE clause also matches on the output flag, with output rows having IsEntajRow=1 and a
    ''' NULL counting as 0. Unless exactly one row is updated, THROW 51071 raises an error, which
    ''' reaches the caller as a SqlException.
    ''' </summary>
    Private Shared Sub UpdateMovement(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal invoice As Long, ByVal sheet As Long, ByVal line As Long, ByVal values As IDictionary(Of String, Object), ByVal output As Boolean)
        Dim assignments = New List(Of String)()
        Dim args = New List(Of Object)()
        For Each pair In values
            If pair.Key = "FatoraID" OrElse pair.Key = "DocumentType" Then Continue For
            Dim token = "@p" & assignments.Count.ToString(CultureInfo.InvariantCulture)
            assignments.Add("[" & pair.Key & "]=" & token) : args.Add(token) : args.Add(pair.Value)
        Next
        args.AddRange(New Object() {"@invoice", invoice, "@sheet", sheet, "@line", line})
        Execute(con, tx, "UPDATE dbo.TblFatoraHaraka SET " & String.Join(",", assignments) & " WHERE IDNumber=@line AND FatoraID=@invoice AND DocumentType=@sheet AND " & If(output, "ISNULL(IsEntajRow,0)=1", "ISNULL(IsEntajRow,0)<>1") & "; IF @@ROWCOUNT<>1 THROW 51071,N'حركة التصنيع تغيرت أو لا تخص المذكرة.',1;", args.ToArray())
    End Sub

    ''' <summary>
    ''' WriterScope remembers the prior session-context values of both writer keys, then sets both
    ''' keys to 1. It is meant to wrap a write in a Using block, so that Dispose puts the prior
    ''' values back.
    ''' </summary>
    Private NotInheritable Class WriterScope
        Implements IDisposable
        Private ReadOnly _connection As SqlConnection
        Private ReadOnly _transaction As SqlTransaction
        Private ReadOnly _previous As Object
        Private ReadOnly _previousJoint As Object
        Private _disposed As Boolean
        Public Sub New(ByVal con As SqlConnection, ByVal tx As SqlTransaction)
            _connection = con : _transaction = tx : _previous = Scalar(con, tx, "SELECT SESSION_CONTEXT(N'VelratoManufacturingBatchWriter')")
            _previousJoint = Scalar(con, tx, "SELECT SESSION_CONTEXT(N'VelratoManufacturingJointWriter')")
            Execute(con, tx, "EXEC sys.sp_set_session_context @key=N'VelratoManufacturingBatchWriter',@value=1")
            Execute(con, tx, "EXEC sys.sp_set_session_context @key=N'VelratoManufacturingJointWriter',@value=1")
        End Sub
        ''' <summary>
        ''' A second Dispose call does nothing, and nothing is restored once the connection is
        ''' closed. If the transaction has finished, or its Connection check throws, the restore
        ''' commands run with no transaction.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If _disposed Then Return
            _disposed = True
            If _connection.State = ConnectionState.Open Then
                Dim scopedTransaction As SqlTransaction = Nothing
                Try
                    If _transaction.Connection Is _connection Then scopedTransaction = _transaction
                Catch ex As InvalidOperationException
                    scopedTransaction = Nothing
                End Try
                ' A missing earlier value is written back as NULL, which leaves the key unset as
                ' it was before the scope began.
                Execute(_connection, scopedTransaction, "EXEC sys.sp_set_session_context @key=N'VelratoManufacturingBatchWriter',@value=@value", "@value", If(_previous Is Nothing OrElse _previous Is DBNull.Value, DBNull.Value, _previous))
                Execute(_connection, scopedTransaction, "EXEC sys.sp_set_session_context @key=N'VelratoManufacturingJointWriter',@value=@value", "@value", If(_previousJoint Is Nothing OrElse _previousJoint Is DBNull.Value, DBNull.Value, _previousJoint))
            End If
        End Sub
    End Class
End Class
