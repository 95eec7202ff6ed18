' Shared helpers for the fiscal-year closing service: they run parameterised SQL on a caller's
' connection and transaction, build parameters, and convert loosely typed database values. Every
' command uses a 240-second timeout. The converters parse with the invariant culture and fall back
' to 0, empty text or False on null, DBNull or unparsable input.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaFiscalYearClosingService
   ''' <summary>
   ''' The command is enlisted in the given transaction, so it commits or rolls back with the
   ''' caller's other work.
   ''' </summary>
   Private Shared Sub NonQuery(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray parameters As SqlParameter())
      Using command As New SqlCommand(sql, connection, transaction)
         command.CommandTimeout = 240
         If parameters IsNot Nothing Then command.Parameters.AddRange(parameters)
         command.ExecuteNonQuery()
      End Using
   End Sub

   ''' <summary>
   ''' Returns a new DataTable filled from the query, run in the same transaction.
   ''' </summary>
   Private Shared Function Table(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray parameters As SqlParameter()) As DataTable
      Using command As New SqlCommand(sql, connection, transaction)
         command.CommandTimeout = 240
         If parameters IsNot Nothing Then command.Parameters.AddRange(parameters)
         Using adapter As New SqlDataAdapter(command)
            Dim data As New DataTable
            adapter.Fill(data)
            Return data
         End Using
      End Using
   End Function

   ''' <summary>
   ''' A size of 0 means no explicit size. Nothing becomes DBNull so SQL receives NULL.
   ''' </summary>
   Private Shared Function Parameter(name As String, type As SqlDbType, value As Object, Optional size As Integer = 0) As SqlParameter
      Dim result As SqlParameter
      If size = 0 Then result = New SqlParameter(name, type) Else result = New SqlParameter(name, type, size)
      result.Value = If(value Is Nothing, CObj(DBNull.Value), value)
      Return result
   End Function

   ''' <summary>
   ''' Blank or whitespace text becomes NULL; other text is trimmed, so "  ABC " is sent as "ABC".
   ''' </summary>
   Private Shared Function NullableTextParameter(name As String, value As String, size As Integer) As SqlParameter
      Return Parameter(name, SqlDbType.NVarChar, If(String.IsNullOrWhiteSpace(value), CObj(DBNull.Value), value.Trim), size)
   End Function

   ''' <summary>
   ''' Precision 28 and scale 9 fix the sent type. The value passes through ToDecimal, so null or
   ''' unparsable input sends 0.
   ''' </summary>
   Private Shared Function DecimalParameter(name As String, value As Object) As SqlParameter
      Return New SqlParameter(name, SqlDbType.Decimal) With {.Precision = 28, .Scale = 9, .Value = ToDecimal(value)}
   End Function

   ''' <summary>
   ''' A failed parse leaves the result at 0; for example, "12.5" gives 0 because Long parsing
   ''' rejects a fraction.
   ''' </summary>
   Private Shared Function ToLong(value As Object) As Long
      If value Is Nothing OrElse value Is DBNull.Value Then Return 0
      Dim result As Long
      Long.TryParse(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture), result)
      Return result
   End Function

   Private Shared Function ToDecimal(value As Object) As Decimal
      If value Is Nothing OrElse value Is DBNull.Value Then Return 0D
      Dim result As Decimal
      ' NumberStyles.Any with the invariant culture accepts signs, grouping and exponents, so
      ' "1,234.5" gives 1234.5.
      Decimal.TryParse(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, result)
      Return result
   End Function

   Private Shared Function ToText(value As Object) As String
      If value Is Nothing OrElse value Is DBNull.Value Then Return ""
      Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
   End Function

   ''' <summary>
   ''' Booleans pass through. Integer text is True when nonzero, so "2" is True and "0" is False;
   ''' otherwise "True" or "false" text parses, and anything else is False.
   ''' </summary>
   Private Shared Function ToBoolean(value As Object) As Boolean
      If value Is Nothing OrElse value Is DBNull.Value Then Return False
      If TypeOf value Is Boolean Then Return DirectCast(value, Boolean)
      Dim numberValue As Integer
      If Integer.TryParse(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture), numberValue) Then Return numberValue <> 0
      Dim boolValue As Boolean
      Boolean.TryParse(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture), boolValue)
      Return boolValue
   End Function

   ''' <summary>
   ''' Any conversion failure yields 0 instead of throwing.
   ''' </summary>
   Private Shared Function CurrentUserID() As Long
      Try
         Return Convert.ToInt64(User)
      Catch
         Return 0
      End Try
   End Function

End Class
