' Declares two plain data rows for manufacturing expense: a journal line with debit, credit,
' source and currency fields, and a row pairing a batch contribution with product and raw material
' labels.
Partial Public NotInheritable Class SilaInventoryValuationReplayService

End Class

#Region " Manufacturing expense"

    Public NotInheritable Class SilaManufacturingExpenseJournalRow
        Public Property Role As Integer
        Public Property OutputLineID As Long
        Public Property SourceKind As String
        Public Property SourceLineID As Long
        Public Property TreeID As Long
        Public Property CenterID As Long
        Public Property CurrencyID As Long
        ''' <summary>
        ''' Defaults to 1, so a row whose rate is never set converts one-to-one.
        ''' </summary>
        Public Property ExchangeRate As Decimal = 1D
        Public Property Debit As Decimal
        Public Property Credit As Decimal
        ''' <summary>
        ''' Nullable, so an unset currency credit stays distinct from zero.
        ''' </summary>
        Public Property CurrencyCredit As Decimal?
    End Class

    Public NotInheritable Class SilaManufacturingContributionUiRow
        Public Property Contribution As VelratoManufacturingBatchContribution
        Public Property Product As String
        Public Property RawMaterial As String
        ''' <summary>
        ''' Reads through to Contribution on each access, so Contribution must be assigned first or
        ''' this throws a NullReferenceException.
        ''' </summary>
        Public ReadOnly Property PlannedQuantity As Decimal
            Get
                Return Contribution.PlannedBaseQuantity
            End Get
        End Property

        ''' <summary>
        ''' Stored apart from the contribution and starts at zero.
        ''' </summary>
        Public Property ActualQuantity As Decimal
    End Class

#End Region
