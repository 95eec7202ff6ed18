' Reads and writes serial-number rows in dbo.TblSerialNumber for invoice lines in SQL Server. Form
' type numbers divide documents into a pay side and a shra side. HasSide gates saving, and
' SaveForLine writes one row per serial with a quantity of 1 in the matching side column.
' ExistingInInvoice and Balances both pass their serial lists through Chunks, which cleans the
' values and groups them 400 at a time. AddTextParameters then turns each group into an IN list of
' named parameters. ExistingInInvoice and SaveForLine run inside the caller's transaction, while
' Balances uses the connection without one.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Linq

Public NotInheritable Class VelratoSerialNumberEntry
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The pay set {1,4,5,14,15,17} and the shra set {2,3,6,13,16,18} share no value, so a form
    ''' type sits on at most one side.
    ''' </summary>
    Public Shared Function IsPayDocument(formType As Long) As Boolean
        Return formType = 1 OrElse formType = 4 OrElse formType = 5 OrElse formType = 17 OrElse
               formType = 14 OrElse formType = 15
    End Function

    Public Shared Function IsShraDocument(formType As Long) As Boolean
        Return formType = 2 OrElse formType = 3 OrElse formType = 6 OrElse formType = 13 OrElse
               formType = 18 OrElse formType = 16
    End Function

    Public Shared Function HasSide(formType As Long) As Boolean
        Return IsPayDocument(formType) OrElse IsShraDocument(formType)
    End Function

    Public Shared Function ExistingInInvoice(connection As SqlConnection, transaction As SqlTransaction, sheetID As Long,
                                             fatoraID As Long, serials As IEnumerable(Of String)) As HashSet(Of String)
        Dim result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' A fatoraID of zero or less runs no query and returns an empty set.
        If fatoraID <= 0 Then Return result

        ' Each chunk builds a fresh command, so the parameter names restart at @s0 and a command
        ' holds at most 400 of them plus @Fatora and @Sheet.
        For Each chunk In Chunks(serials)
            Using command As New SqlCommand() With {.Connection = connection, .Transaction = transaction}
                command.Parameters.Add("@Fatora", SqlDbType.BigInt).Value = fatoraID
                command.Parameters.Add("@Sheet", SqlDbType.BigInt).Value = sheetID
                command.CommandText = "SELECT SerialNumber FROM dbo.TblSerialNumber " &
                                      "WHERE FatoraID=@Fatora AND DocumentType=@Sheet AND SerialNumber IN (" &
                                      AddTextParameters(command, chunk) & ")"
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        If Not reader.IsDBNull(0) Then
                            ' Stored values are trimmed, and the set ignores case, so callers can
                            ' test trimmed input with Contains directly.
                            result.Add(Convert.ToString(reader.GetValue(0), CultureInfo.InvariantCulture).Trim())
                        End If
                    End While
                End Using
            End Using
        Next

        Return result
    End Function

    ''' <summary>
    ''' Computes each serial's balance as the sum of shra quantities minus the sum of pay
    ''' quantities. Rows on sheets whose DocumentType is 5, 17, 13 or 18 are skipped, as are stopped
    ''' sheets and waiting or deleted invoices. For example, a serial received once and issued once
    ''' yields 0. A serial with no qualifying rows is absent from the result rather than mapped to
    ''' 0.
    ''' </summary>
    Public Shared Function Balances(connection As SqlConnection, itemID As Long,
                                    serials As IEnumerable(Of String)) As Dictionary(Of String, Decimal)
        Dim result As New Dictionary(Of String, Decimal)(StringComparer.OrdinalIgnoreCase)

        For Each chunk In Chunks(serials)
            Using command As New SqlCommand() With {.Connection = connection}
                command.Parameters.Add("@Item", SqlDbType.BigInt).Value = itemID
                command.CommandText = "SELECT sn.SerialNumber,SUM(ISNULL(sn.SerialKmiaShra,0))-" &
                                      "SUM(ISNULL(sn.SerialKmiaPay,0)) " &
                                      "FROM dbo.TblSerialNumber sn " &
                                      "JOIN dbo.TblFatoraHaraka y ON (sn.FatoraID=y.FatoraID AND " &
                                      "sn.DocumentType=y.DocumentType AND sn.ItemIDNumber=y.IDNumber) " &
                                      "JOIN dbo.TblFatora z ON (y.FatoraID=z.FatoraID AND y.DocumentType=z.DocumentType) " &
                                      "JOIN dbo.TblSheet s ON y.DocumentType=s.SheetID " &
                                      "WHERE y.ItemID=@Item AND s.DocumentType NOT IN (5,17,13,18) " &
                                      "AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(z.DocumentWait,0)<>1 " &
                                      "AND ISNULL(z.Del,0)<>1 AND sn.SerialNumber IN (" &
                                      AddTextParameters(command, chunk) & ") GROUP BY sn.SerialNumber"
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        If Not reader.IsDBNull(0) Then
                            ' Assignment is used instead of Add, so a key that repeats after
                            ' trimming overwrites the earlier value instead of throwing.
                            result(Convert.ToString(reader.GetValue(0), CultureInfo.InvariantCulture).Trim()) =
                                If(reader.IsDBNull(1), 0D,
                                   Convert.ToDecimal(reader.GetValue(1), CultureInfo.InvariantCulture))
                        End If
                    End While
                End Using
            End Using
        Next

        Return result
    End Function

    Public Shared Function SaveForLine(connection As SqlConnection, transaction As SqlTransaction,
                                       sheetID As Long, fatoraID As Long, lineIDNumber As Long,
                                       itemID As Long, formType As Long,
                                       serials As IEnumerable(Of String)) As Integer
        ' Both checks run before any insert, so an unsupported form type or an unsaved line writes
        ' nothing.
        If Not HasSide(formType) Then Throw New InvalidOperationException("هذا المستند لا يحفظ أرقامًا تسلسلية.")
        If lineIDNumber <= 0 OrElse fatoraID <= 0 OrElse itemID <= 0 Then
            Throw New InvalidOperationException("سطر الفاتورة غير محفوظ.")
        End If

        ' For example, formType 2 gives pay 0 and shra 1, so each row records one unit on the shra
        ' side.
        Dim pay As Integer = If(IsPayDocument(formType), 1, 0)
        Dim shra As Integer = If(IsShraDocument(formType), 1, 0)
        Dim inserted As Integer = 0
        ' This loop trims values and skips blanks but does not remove duplicates, so a repeated
        ' serial gets one row per occurrence.
        For Each rawSerial As String In serials
            Dim serial As String = If(rawSerial, "").Trim()
            If serial = "" Then Continue For
            ' OUTPUT INTO a table variable, followed by SELECT, returns the new SerialID.
            ' ExecuteScalar reads that ID, and a missing ID throws, leaving the rollback to the
            ' caller's transaction.
            Using command As New SqlCommand(
                    "DECLARE @Inserted TABLE(ID bigint); " &
                    "INSERT dbo.TblSerialNumber(ItemIDNumber,SerialItemID,DocumentType,FatoraID,SerialNumber," &
                    "SerialKmiaShra,SerialKmiaPay) OUTPUT INSERTED.SerialID INTO @Inserted " &
                    "VALUES(@Line,@Item,@Sheet,@Fatora,@Serial,@Shra,@Pay); SELECT ID FROM @Inserted;",
                    connection, transaction)
                command.Parameters.Add("@Line", SqlDbType.BigInt).Value = lineIDNumber
                command.Parameters.Add("@Item", SqlDbType.BigInt).Value = itemID
                command.Parameters.Add("@Sheet", SqlDbType.BigInt).Value = sheetID
                command.Parameters.Add("@Fatora", SqlDbType.BigInt).Value = fatoraID
                command.Parameters.Add("@Serial", SqlDbType.NVarChar, 4000).Value = serial
                command.Parameters.Add("@Shra", SqlDbType.Decimal).Value = CDec(shra)
                command.Parameters.Add("@Pay", SqlDbType.Decimal).Value = CDec(pay)
                Dim insertedID As Object = command.ExecuteScalar()
                If insertedID Is Nothing OrElse insertedID Is DBNull.Value Then
                    Throw New InvalidOperationException("لم يرجع رقم السجل للرقم التسلسلي " & serial & ".")
                End If
                inserted += 1
            End Using
        Next
        Return inserted
    End Function

    Private Shared Function AddTextParameters(command As SqlCommand, values As IEnumerable(Of String)) As String
        Dim names As New List(Of String)()
        For Each value As String In values
            Dim parameterName As String = "@s" & names.Count.ToString(CultureInfo.InvariantCulture)
            command.Parameters.Add(parameterName, SqlDbType.NVarChar, 4000).Value = value
            names.Add(parameterName)
        Next
        Return String.Join(",", names.ToArray())
    End Function

    ''' <summary>
    ''' Null input becomes empty. Values are trimmed, blanks dropped, and duplicates removed
    ''' regardless of case before grouping. For example, 950 distinct serials give chunks of 400,
    ''' 400 and 150, while zero serials yields no chunk and so runs no query.
    ''' </summary>
    Private Shared Iterator Function Chunks(values As IEnumerable(Of String)) As IEnumerable(Of List(Of String))
        Dim distinct = (If(values, Enumerable.Empty(Of String)()) _
            .Select(Function(v As String) If(v, "").Trim()) _
            .Where(Function(v As String) v <> "") _
            .Distinct(StringComparer.OrdinalIgnoreCase)).ToList()

        For i As Integer = 0 To distinct.Count - 1 Step 400
            Yield distinct.Skip(i).Take(400).ToList()
        Next
    End Function
End Class
