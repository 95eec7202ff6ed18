' Reserves the next code from a numbered item-code series and checks manually entered codes for
' format and uniqueness. Both public methods require an open connection plus a transaction on that
' same connection, which ValidateDatabaseContext checks. Every command runs inside that
' transaction, so the locks taken here last until the caller commits or rolls back.
' ReserveNextCode locks the series row, skips numbers whose formatted code already exists in
' TblItem, and stores the number after the one it used. ValidateManualCode passes format checks to
' SilaItemMasterCore, then adds a duplicate lookup that can ignore the item being edited.
Option Strict On

Imports System.Data.SqlClient
Imports System.Globalization

Public NotInheritable Class VelratoItemCodeService

    Private Sub New()
    End Sub

    Public Shared Function ReserveNextCode(seriesId As Long,
                                           connection As SqlConnection,
                                           transaction As SqlTransaction) As String
        ValidateDatabaseContext(connection, transaction)
        If seriesId <= 0 Then Throw New ArgumentOutOfRangeException(NameOf(seriesId))

        Dim prefix As String
        Dim suffix As String
        Dim digitCount As Integer
        Dim nextNumber As Long

        ' UPDLOCK with HOLDLOCK keeps the series row locked until the transaction ends. A second
        ' caller reserving from the same series therefore waits rather than reading the same
        ' NextNumber.
        Using command As New SqlCommand("SELECT Prefix,Suffix,DigitCount,NextNumber FROM dbo.TblItemCodeSeries WITH (UPDLOCK,HOLDLOCK) WHERE SeriesID=@SeriesID",
                                        connection,
                                        transaction)
            command.Parameters.Add("@SeriesID", SqlDbType.BigInt).Value = seriesId
            Using reader As SqlDataReader = command.ExecuteReader(CommandBehavior.SingleRow)
                If Not reader.Read() Then
                    Throw New InvalidOperationException("ITEM_CODE_SERIES_NOT_FOUND")
                End If
                prefix = If(reader.IsDBNull(0), "", reader.GetString(0))
                suffix = If(reader.IsDBNull(1), "", reader.GetString(1))
                ' Convert.ToInt32 and Convert.ToInt64 throw on a NULL DigitCount or NextNumber, so
                ' both columns must hold values.
                digitCount = Convert.ToInt32(reader.GetValue(2), CultureInfo.InvariantCulture)
                nextNumber = Convert.ToInt64(reader.GetValue(3), CultureInfo.InvariantCulture)
            End Using
        End Using

        Dim code As String
        ' The loop advances past numbers whose code is already taken. For example, if NextNumber
        ' is 41 and the codes for 41 and 42 exist, the code for 43 is returned and 44 is stored.
        Do
            code = SilaItemMasterCore.FormatSeriesCode(prefix, nextNumber, digitCount, suffix)
            If Not ItemCodeExists(code, connection, transaction) Then Exit Do
            ' The check runs before the increment so the Long can never overflow while skipping
            ' taken codes.
            If nextNumber = Long.MaxValue Then
                Throw New OverflowException("The item-code series has reached its maximum number.")
            End If
            nextNumber += 1
        Loop

        ' A free number equal to Long.MaxValue is also rejected, because storing nextNumber + 1
        ' below would overflow.
        If nextNumber = Long.MaxValue Then
            Throw New OverflowException("The item-code series has reached its maximum number.")
        End If

        Using command As New SqlCommand("UPDATE dbo.TblItemCodeSeries SET NextNumber=@NextNumber WHERE SeriesID=@SeriesID",
                                        connection,
                                        transaction)
            command.Parameters.Add("@NextNumber", SqlDbType.BigInt).Value = nextNumber + 1
            command.Parameters.Add("@SeriesID", SqlDbType.BigInt).Value = seriesId
            ' Anything other than exactly one updated row throws. The caller's transaction is then
            ' left to roll back, so the reserved number is not lost.
            If command.ExecuteNonQuery() <> 1 Then
                Throw New DBConcurrencyException("ITEM_CODE_SERIES_NOT_UPDATED")
            End If
        End Using

        Return code
    End Function

    ''' <summary>
    ''' Passing itemId lets an existing item keep its own code without being reported as a duplicate
    ''' of itself.
    ''' </summary>
    Public Shared Function ValidateManualCode(code As String,
                                              connection As SqlConnection,
                                              transaction As SqlTransaction,
                                              Optional itemId As Long? = Nothing) As VelratoItemCodeValidationResult
        ValidateDatabaseContext(connection, transaction)
        Dim validation As VelratoItemCodeValidationResult = SilaItemMasterCore.ValidateItemCode(code)
        ' A format failure is returned unchanged and no query is run.
        If Not validation.IsValid Then Return validation

        ' When several items share the code, the lowest ItemID is reported as the conflict.
        Using command As New SqlCommand("SELECT TOP(1) ItemID FROM dbo.TblItem WHERE ItemCode=@ItemCode AND (@ItemID IS NULL OR ItemID<>@ItemID) ORDER BY ItemID",
                                        connection,
                                        transaction)
            command.Parameters.Add("@ItemCode", SqlDbType.NVarChar, 50).Value = validation.NormalizedCode
            ' DBNull makes "@ItemID IS NULL" true, so no item is excluded from the duplicate
            ' search.
            command.Parameters.Add("@ItemID", SqlDbType.BigInt).Value = If(itemId.HasValue, CType(itemId.Value, Object), DBNull.Value)
            Dim result As Object = command.ExecuteScalar()
            If result IsNot Nothing AndAlso result IsNot DBNull.Value Then
                Return VelratoItemCodeValidationResult.Failure(SilaItemCodeValidationStatus.Duplicate,
                                                            validation.NormalizedCode,
                                                            "ITEM_CODE_DUPLICATE",
                                                            Convert.ToInt64(result, CultureInfo.InvariantCulture))
            End If
        End Using

        Return validation
    End Function

    Private Shared Function ItemCodeExists(code As String,
                                           connection As SqlConnection,
                                           transaction As SqlTransaction) As Boolean
        ' HOLDLOCK keeps a lock on the searched key, so another transaction cannot insert this
        ' code between the check and the caller's commit.
        Using command As New SqlCommand("SELECT TOP(1) 1 FROM dbo.TblItem WITH (UPDLOCK,HOLDLOCK) WHERE ItemCode=@ItemCode",
                                        connection,
                                        transaction)
            command.Parameters.Add("@ItemCode", SqlDbType.NVarChar, 50).Value = code
            Dim result As Object = command.ExecuteScalar()
            Return result IsNot Nothing AndAlso result IsNot DBNull.Value
        End Using
    End Function

    Private Shared Sub ValidateDatabaseContext(connection As SqlConnection, transaction As SqlTransaction)
        If connection Is Nothing Then Throw New ArgumentNullException(NameOf(connection))
        If transaction Is Nothing Then Throw New ArgumentNullException(NameOf(transaction))
        If connection.State <> ConnectionState.Open Then
            Throw New InvalidOperationException("The supplied SQL connection must be open.")
        End If
        ' The transaction must be bound to this exact connection instance; an equivalent
        ' connection object is not accepted.
        If transaction.Connection Is Nothing OrElse Not ReferenceEquals(transaction.Connection, connection) Then
            Throw New InvalidOperationException("The supplied SQL transaction must belong to the supplied connection.")
        End If
    End Sub

End Class
