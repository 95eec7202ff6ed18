Option Strict On

Imports System.Data.SqlClient

Partial Friend NotInheritable Class SilaInvoiceDraftTools

    ''' <summary>
    ''' The tables a captured header writer writes, in this order: the header, then its companion row.
    ''' </summary>
    Private Shared ReadOnly HeaderWriterTables As String() = {"TblFatora", "TblFatorat"}

    ''' <summary>
    ''' Runs a captured header write. First, in a serializable transaction of its own, the current
    ''' header is locked and ValidateHeaderWrite checks it against the captured header, the actor's
    ''' authority and the desired values (store moves included). Then write runs once per table the
    ''' header writer covers, each time with its own copy of desired without operational fields.
    ''' Returns the first failure text (a refused check, an error, or a write's own text), or ""
    ''' when every write returned "".
    ''' </summary>
    Default Friend ReadOnly Property Item(
            write As Func(Of String, Dictionary(Of String, Object), String),
            desired As IDictionary(Of String, Object)) As String
        Get
            Try
                Using connection As New SqlConnection(_source)
                    connection.Open()
                    Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                        ' The company row is locked before the header, in the order Execute uses.
                        SilaPermissionPriorPolicyStore.LockCompanyForRead(connection, transaction)
                        Dim header = ReadTable(connection, transaction,
                            "SELECT * FROM dbo.TblFatora WITH(UPDLOCK,HOLDLOCK) " &
                            "WHERE FatoraID=@invoice AND DocumentType=@sheet")
                        If header.Rows.Count <> 1 Then _
                            Throw New DBConcurrencyException("أعد تحميل المستند قبل الحفظ.")
                        ValidateHeaderWrite(connection, transaction, header.Rows(0), desired)
                        transaction.Commit()
                    End Using
                End Using
                For Each table As String In HeaderWriterTables
                    Dim targetValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                    For Each pair In desired
                        If Not IsOperationalHeaderField(pair.Key) Then targetValues(pair.Key) = pair.Value
                    Next
                    Dim result = write(table, targetValues)
                    If Not String.IsNullOrEmpty(result) Then Return result
                Next
                Return ""
            Catch ex As Exception
                Return ex.Message
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Marks the named columns of values as fixed integers: each value there that is not Nothing or
    ''' DBNull becomes a SqlParameter of type sqlType (a SqlDbType number) holding it as an Int32,
    ''' which CreateLegacyUpdateCommand sends with that type instead of the column's.
    ''' </summary>
    Friend Shared Sub AddFixedIntegerValues(values As IDictionary(Of String, Object),
                                           sqlType As PrivaFen.MainLibalary.SqlType,
                                           ParamArray columns As String())
        For Each column As String In columns
            Dim value As Object = Nothing
            If Not values.TryGetValue(column, value) OrElse value Is Nothing OrElse
                    Convert.IsDBNull(value) OrElse TypeOf value Is SqlParameter Then Continue For
            values(column) = New SqlParameter(column, CType(CInt(sqlType), SqlDbType)) With {
                .Value = Convert.ToInt32(value, Globalization.CultureInfo.InvariantCulture)}
        Next
    End Sub
End Class
