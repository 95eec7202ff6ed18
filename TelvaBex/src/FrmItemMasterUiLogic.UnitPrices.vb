Imports System.Data.SqlClient

Partial Public NotInheritable Class FrmItemMasterUiLogic
    ''' <summary>
    ''' Reads the sale price the item update stored and copies it to the default unit, as the
    ''' other price paths of the item card do; the stored price is returned.
    ''' </summary>
    Public Shared Function RefreshSalePrice(connection As SqlConnection, transaction As SqlTransaction, itemID As Long) As Decimal
        Dim basePrice As Decimal = 0D
        Using read As New SqlCommand("SELECT ISNULL(ItemSar,0) FROM dbo.TblItem WHERE ItemID=@itm", connection, transaction)
            read.Parameters.Add("@itm", SqlDbType.BigInt).Value = itemID
            Dim value As Object = read.ExecuteScalar()
            If value IsNot Nothing AndAlso Not IsDBNull(value) Then basePrice = Convert.ToDecimal(value)
        End Using
        Using update As New SqlCommand("UPDATE dbo.TblUnity SET UnitSar=@sar WHERE ItemID=@itm AND UnitDefult=1", connection, transaction)
            update.Parameters.Add("@sar", SqlDbType.Decimal).Value = basePrice
            update.Parameters.Add("@itm", SqlDbType.BigInt).Value = itemID
            update.ExecuteNonQuery()
        End Using
        Return basePrice
    End Function

    ''' <summary>
    ''' Prices every extra unit of the item as its quantity of base units (UnitKmia) times the
    ''' new base price, rounded to a whole number like the grid's unit cascade; the default unit
    ''' (flag or base unit name) keeps the base price itself.
    ''' </summary>
    Public Shared Sub CascadeBasePriceToUnits(connection As SqlConnection, transaction As SqlTransaction, itemID As Long, baseUnitName As String, newBasePrice As Decimal)
        Const sql As String = "UPDATE dbo.TblUnity SET UnitSar=ROUND(ISNULL(UnitKmia,1)*@sar,0) " &
                              "WHERE ItemID=@itm AND ISNULL(UnitDefult,0)<>1 AND ISNULL(UnitName,N'')<>@base"
        Using update As New SqlCommand(sql, connection, transaction)
            update.Parameters.Add("@sar", SqlDbType.Decimal).Value = newBasePrice
            update.Parameters.Add("@itm", SqlDbType.BigInt).Value = itemID
            update.Parameters.Add("@base", SqlDbType.NVarChar, 4000).Value = If(baseUnitName, "").Trim()
            update.ExecuteNonQuery()
        End Using
    End Sub
End Class
