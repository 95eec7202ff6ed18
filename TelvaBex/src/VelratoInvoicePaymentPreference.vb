' Stores and loads a per-invoice payment preference (whether to show the payment form, the cash
' and card split, the card account, the currency and the net amount) in a SQL Server table keyed
' by invoice and document type. Read and Save each open their own connection and first call
' TableReady to confirm the table exists. They do nothing and return nothing when the table is
' absent or when the connection string is blank or an ID is not positive. A found table is
' remembered per server and database, shared by every caller, so later calls skip the check.
' Matches tests whether a loaded preference still fits a currency and net total.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization

Public NotInheritable Class VelratoInvoicePaymentPreference
    ''' <summary>
    ''' Holds "server|database" keys whose table was already found. A missing table is never added,
    ''' so it is checked again on every call until it appears.
    ''' </summary>
    Private Shared ReadOnly PresentTables As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly PresentGate As New Object
    Public Property ShowPaymentForm As Boolean
    Public Property CashAmount As Decimal
    Public Property CardAmount As Decimal
    Public Property CardAccountID As Long
    Public Property CurrencyID As Long
    Public Property NetAmount As Decimal

    Public Function Matches(currency As Long, net As Decimal) As Boolean
        ' Compares net at three decimals, the scale Save writes, so 10.0004 matches 10.000.
        ' Currency 0, which Read gives for a null CurrencyID, never matches. Cash plus card may be
        ' below the stored net but not above it: with net 100, cash 60 and card 50 fails.
        Return currency > 0 AndAlso currency = CurrencyID AndAlso Decimal.Round(net, 3) = Decimal.Round(NetAmount, 3) AndAlso
               CashAmount >= 0 AndAlso CardAmount >= 0 AndAlso CashAmount + CardAmount <= NetAmount
    End Function

    Private Shared Function TableReady(connection As SqlConnection) As Boolean
        Dim key = Convert.ToString(connection.DataSource, CultureInfo.InvariantCulture) & "|" & Convert.ToString(connection.Database, CultureInfo.InvariantCulture)
        SyncLock PresentGate
            If PresentTables.Contains(key) Then Return True
        End SyncLock
        ' The lock covers only set access and the query runs outside it. Two threads may both
        ' check; adding the same key twice leaves the set unchanged.
        Using command As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.TblInvoicePaymentPreference',N'U') IS NULL THEN 0 ELSE 1 END", connection)
            If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) <> 1 Then Return False
        End Using
        SyncLock PresentGate
            PresentTables.Add(key)
        End SyncLock
        Return True
    End Function

    Public Shared Function Read(connectionString As String, invoice As Long, sheet As Long) As VelratoInvoicePaymentPreference
        If String.IsNullOrWhiteSpace(connectionString) OrElse invoice <= 0 OrElse sheet <= 0 Then Return Nothing
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            If Not TableReady(connection) Then Return Nothing
            ' Rows with a set Del flag count as absent. If several rows match, only the first one
            ' read is used.
            Using command As New SqlCommand("SELECT ShowPaymentForm,CashAmount,CardAmount,CardAccountID,CurrencyID,NetAmount FROM dbo.TblInvoicePaymentPreference WHERE FatoraID=@invoice AND DocumentType=@sheet AND ISNULL(Del,0)=0", connection)
                command.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
                command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
                Using reader = command.ExecuteReader()
                    If Not reader.Read() Then Return Nothing
                    ' Null columns become false or zero rather than failing the conversion.
                    Return New VelratoInvoicePaymentPreference With {
                        .ShowPaymentForm = Not reader.IsDBNull(0) AndAlso Convert.ToBoolean(reader(0), CultureInfo.InvariantCulture),
                        .CashAmount = If(reader.IsDBNull(1), 0D, Convert.ToDecimal(reader(1), CultureInfo.InvariantCulture)),
                        .CardAmount = If(reader.IsDBNull(2), 0D, Convert.ToDecimal(reader(2), CultureInfo.InvariantCulture)),
                        .CardAccountID = If(reader.IsDBNull(3), 0L, Convert.ToInt64(reader(3), CultureInfo.InvariantCulture)),
                        .CurrencyID = If(reader.IsDBNull(4), 0L, Convert.ToInt64(reader(4), CultureInfo.InvariantCulture)),
                        .NetAmount = If(reader.IsDBNull(5), 0D, Convert.ToDecimal(reader(5), CultureInfo.InvariantCulture))}
                End Using
            End Using
        End Using
    End Function

    Public Shared Sub Save(connectionString As String, invoice As Long, sheet As Long, value As VelratoInvoicePaymentPreference, actor As Long)
        If String.IsNullOrWhiteSpace(connectionString) OrElse invoice <= 0 OrElse sheet <= 0 OrElse value Is Nothing Then Return
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            If Not TableReady(connection) Then Return
            ' Updates first and inserts only when no row matched. An update also revives a
            ' soft-deleted row by setting Del back to 0. Updates fill the Edit columns and inserts
            ' fill the Save columns.
            Using command As New SqlCommand("UPDATE dbo.TblInvoicePaymentPreference SET ShowPaymentForm=@show,CashAmount=@cash,CardAmount=@card,CardAccountID=@cardAccount,CurrencyID=@currency,NetAmount=@net,EditUser=@actor,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time,GETDATE()),Del=0 WHERE FatoraID=@invoice AND DocumentType=@sheet; IF @@ROWCOUNT=0 INSERT dbo.TblInvoicePaymentPreference(FatoraID,DocumentType,ShowPaymentForm,CashAmount,CardAmount,CardAccountID,CurrencyID,NetAmount,SaveUser,SaveDate,SaveTime,Del) VALUES(@invoice,@sheet,@show,@cash,@card,@cardAccount,@currency,@net,@actor,CONVERT(date,GETDATE()),CONVERT(time,GETDATE()),0);", connection)
                command.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
                command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
                command.Parameters.Add("@show", SqlDbType.Bit).Value = value.ShowPaymentForm
                AddMoney(command, "@cash", value.CashAmount)
                AddMoney(command, "@card", value.CardAmount)
                AddMoney(command, "@net", value.NetAmount)
                command.Parameters.Add("@cardAccount", SqlDbType.BigInt).Value = value.CardAccountID
                command.Parameters.Add("@currency", SqlDbType.BigInt).Value = value.CurrencyID
                command.Parameters.Add("@actor", SqlDbType.BigInt).Value = actor
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Shared Sub AddMoney(command As SqlCommand, name As String, amount As Decimal)
        Dim parameter = command.Parameters.Add(name, SqlDbType.Decimal)
        parameter.Precision = 18
        parameter.Scale = 3
        ' Sends the amount as decimal(18,3), rounding midpoints away from zero, so 2.0005 is sent
        ' as 2.001.
        parameter.Value = Decimal.Round(amount, 3, MidpointRounding.AwayFromZero)
    End Sub
End Class
