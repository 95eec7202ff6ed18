''' <summary>Value reading the deal board's pieces call on snapshot rows.</summary>
Partial Public Class FrmCrmDeals

    ''' <summary>A key read from a data row: Nothing and DBNull read as 0.</summary>
    Private Shared Function AsLong(ByVal value As Object) As Long
        If value Is Nothing OrElse IsDBNull(value) Then Return 0
        Return Convert.ToInt64(value, Globalization.CultureInfo.InvariantCulture)
    End Function

End Class
