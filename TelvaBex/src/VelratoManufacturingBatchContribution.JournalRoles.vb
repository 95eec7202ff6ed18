Partial Public NotInheritable Class VelratoManufacturingBatchContribution

    ''' <summary>The store the raw line is drawn from (RawStoreID).</summary>
    Public ReadOnly Property StoreID As Long
        Get
            Return RawStoreID
        End Get
    End Property

    ''' <summary>
    ''' The journal roles the contribution's cost feeds, as bits: 1 when it is assigned to an output
    ''' (its cost is part of that output's stock leg), 2 when it draws a raw line from a store (its
    ''' cost leaves that store's stock leg). A raw line from a store assigned to an output gives 3.
    ''' </summary>
    Public ReadOnly Property RoleMask As Integer
        Get
            Return If(OutputLineID > 0L, 1, 0) Or If(RawLineID > 0L AndAlso RawStoreID > 0L, 2, 0)
        End Get
    End Property

End Class
