Partial Friend NotInheritable Class VelratoInventoryValuationChange

    ''' <summary>
    ''' A raw stock row of a manufacturing memo: form type 14, not an output (IsEntajRow not 1) and
    ''' not of tree type 4, the rows a legacy memo's raw store leg adds at their stored cost.
    ''' </summary>
    Public ReadOnly Property IsStockEntajLegacy As Boolean
        Get
            Return RowLong("FormType") = SilaDocumentTypes.Manufacturing AndAlso RowLong("IsEntajRow") <> 1L AndAlso RowLong("TreeType") <> 4L
        End Get
    End Property

    ''' <summary>The store of the changed row.</summary>
    Public ReadOnly Property StoreID As Long
        Get
            Return RowLong("StoreID")
        End Get
    End Property

    ' A missing row or column or a null value reads as 0.
    Private Function RowLong(name As String) As Long
        If Row Is Nothing OrElse Not Row.Table.Columns.Contains(name) OrElse Row.IsNull(name) Then Return 0L
        Return Convert.ToInt64(Convert.ToDecimal(Row(name), Globalization.CultureInfo.InvariantCulture))
    End Function

End Class
