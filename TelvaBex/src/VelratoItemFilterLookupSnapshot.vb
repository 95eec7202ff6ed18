''' <summary>
''' Bundles two lists, one of group lookups and one of classification lookups, behind settable
''' properties that store and return the list references themselves, so a caller that changes a
''' returned list changes the snapshot. Both lists start as Nothing until set, and nothing here
''' keeps the two lists consistent.
''' </summary>
Public NotInheritable Class VelratoItemFilterLookupSnapshot

    Private _Groups As System.Collections.Generic.List(Of VelratoItemFilterGroupLookup)
    Private _Classifications As System.Collections.Generic.List(Of VelratoItemFilterClassificationLookup)

    Public Property Groups() As System.Collections.Generic.List(Of VelratoItemFilterGroupLookup)
        Get
            Return Me._Groups
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of VelratoItemFilterGroupLookup))
            Me._Groups = value
        End Set
    End Property

    Public Property Classifications() As System.Collections.Generic.List(Of VelratoItemFilterClassificationLookup)
        Get
            Return Me._Classifications
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of VelratoItemFilterClassificationLookup))
            Me._Classifications = value
        End Set
    End Property

End Class
