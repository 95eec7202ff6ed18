' Looks up the most recent sale price per unit for one item, customer tree node and currency.
' BuildLastSaleUnitPriceSql returns the query text and creates its five parameters in a fixed
' order. TryGetLastSaleUnitPrice fills those parameters by index, runs the query on a connection
' it opens and closes itself, and converts the single value to a Decimal. Nothing is shared
' between calls.
Option Strict On

Imports System.Data.SqlClient
Imports System.Globalization

Public NotInheritable Class VelratoFatoraLastSalePrice

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The parameters are returned in a fixed order: item, tree, currency, excluded document ID,
    ''' excluded document type. Callers set their values by position, so reordering this array
    ''' silently swaps the filters.
    ''' </summary>
    Public Shared Function BuildLastSaleUnitPriceSql(ByRef parameters() As SqlParameter) As String
        parameters = {
            New SqlParameter("@VelratoLastSaleItemID", System.Data.SqlDbType.BigInt),
            New SqlParameter("@VelratoLastSaleTreeID", System.Data.SqlDbType.BigInt),
            New SqlParameter("@VelratoLastSaleCurrID", System.Data.SqlDbType.BigInt),
            New SqlParameter("@VelratoLastSaleExcludeFatoraID", System.Data.SqlDbType.BigInt),
            New SqlParameter("@VelratoLastSaleExcludeDocumentType", System.Data.SqlDbType.BigInt)
        }

        ' The price is CurrSar when it is non-zero, otherwise Sar divided by CurrSarf (1 when
        ' CurrSarf is zero or null), then divided by UnitKmia (1 when zero or null). For example,
        ' with CurrSar 0, Sar 300, CurrSarf 3.75 and UnitKmia 4, the price is 300/3.75 = 80, then
        ' 80/4 = 20. Ties on date go to the highest FatoraID and then the highest IDNumber.
        Return "SELECT TOP(1) " &
               "ISNULL(NULLIF(a.CurrSar, 0), a.Sar / ISNULL(NULLIF(a.CurrSarf, 0), 1)) / " &
               "ISNULL(NULLIF(a.UnitKmia, 0), 1) AS LastSaleUnitPrice " &
               "FROM dbo.TblFatoraHaraka a " &
               "JOIN dbo.TblFatora b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) " &
               "JOIN dbo.TblSheet s ON a.DocumentType=s.SheetID " &
               "WHERE a.ItemID=@VelratoLastSaleItemID " &
               "AND b.TreeID=@VelratoLastSaleTreeID " &
               "AND a.CurrID=@VelratoLastSaleCurrID " &
               "AND s.DocumentType=1 " &
               "AND (b.FatoraType IS NULL OR b.FatoraType<>2) " &
               "AND b.DocumentWait<>1 " &
               "AND b.Del<>1 " &
               "AND NOT (a.FatoraID=@VelratoLastSaleExcludeFatoraID AND a.DocumentType=@VelratoLastSaleExcludeDocumentType) " &
               "ORDER BY b.DocumentDate DESC, b.FatoraID DESC, a.IDNumber DESC"
    End Function

    Public Shared Function TryGetLastSaleUnitPrice(connectionString As String,
                                                   itemID As Long,
                                                   customerTreeID As Long,
                                                   currencyID As Long,
                                                   Optional excludeFatoraID As Long = 0,
                                                   Optional excludeDocumentType As Long = 0) As Decimal?
        ' Non-positive IDs return Nothing without opening a connection.
        If itemID <= 0 OrElse customerTreeID <= 0 OrElse currencyID <= 0 Then Return Nothing

        Dim parameters() As SqlParameter = Nothing
        Dim sql As String = BuildLastSaleUnitPriceSql(parameters)
        parameters(0).Value = itemID
        parameters(1).Value = customerTreeID
        parameters(2).Value = currencyID
        ' With the default zeros, the only line excluded is one whose FatoraID and DocumentType
        ' are both 0.
        parameters(3).Value = excludeFatoraID
        parameters(4).Value = excludeDocumentType

        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using command As New SqlCommand(sql, connection)
                command.CommandTimeout = 30
                command.Parameters.AddRange(parameters)
                ' ExecuteScalar yields Nothing when no row matches, so "no earlier sale" and "NULL
                ' price" both return Nothing.
                Dim value As Object = command.ExecuteScalar()
                If value Is Nothing OrElse value Is DBNull.Value Then Return Nothing

                Dim result As Decimal
                ' The value is converted to invariant text and parsed back. Any value that does
                ' not parse as a number returns Nothing instead of throwing.
                If Decimal.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture),
                                   NumberStyles.Any,
                                   CultureInfo.InvariantCulture,
                                   result) Then
                    Return result
                End If
                Return Nothing
            End Using
        End Using
    End Function

End Class
