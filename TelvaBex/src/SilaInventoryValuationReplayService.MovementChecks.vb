Partial Public NotInheritable Class SilaInventoryValuationReplayService
    Partial Private NotInheritable Class EffectiveQuantityChange
        ''' <summary>
        ''' True when the changed movement falls inside a count taken on countDate at
        ''' countMovementID: it is dated earlier, or on the same day with an event order at or
        ''' before the count movement (the order the replay inserts count corrections in).
        ''' </summary>
        Public Function IsEffectiveOn(countDate As Date, countMovementID As Long) As Boolean
            If Row Is Nothing OrElse Not Row.Table.Columns.Contains("DocumentDate") OrElse Row.IsNull("DocumentDate") Then Return False
            Dim movementDate = CDate(Row("DocumentDate")).Date
            Return movementDate < countDate.Date OrElse (movementDate = countDate.Date AndAlso SourceEventOrder(Row) <= countMovementID)
        End Function
    End Class

    ''' <summary>
    ''' True when a ledger movement changes its item card: a stocked item (not a service, type 1)
    ''' that moves a quantity in or out.
    ''' </summary>
    Private Shared Function MovementCardImpacted(row As DataRow) As Boolean
        Return row IsNot Nothing AndAlso L(row, "ItemType") <> 1 AndAlso (N(row, "KmiaShra") <> 0D OrElse N(row, "KmiaPay") <> 0D)
    End Function
End Class
