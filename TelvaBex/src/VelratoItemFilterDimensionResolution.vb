''' <summary>
''' Holds a plain, mutable record that pairs a group side and a classification side, each with a
''' nullable Long ID, a name string and a Boolean flag, read and written through pass-through
''' properties with no checks. Nothing is computed here: callers fill the fields and others read
''' them, so no link between them is enforced, and a flag can be True while its ID is Nothing. On a
''' new instance both IDs and names start as Nothing and both flags as False, so an unset ID reads
''' HasValue False.
''' </summary>
Public NotInheritable Class VelratoItemFilterDimensionResolution

    Private _FilterGroupID As System.Nullable(Of Long)
    Private _FilterClassificationID As System.Nullable(Of Long)
    Private _GroupName As String
    Private _ClassificationName As String
    Private _WasGroupCreated As Boolean
    Private _WasClassificationCreated As Boolean

    Public Property FilterGroupID() As System.Nullable(Of Long)
        Get
            Return Me._FilterGroupID
        End Get
        Set(ByVal value As System.Nullable(Of Long))
            Me._FilterGroupID = value
        End Set
    End Property

    Public Property FilterClassificationID() As System.Nullable(Of Long)
        Get
            Return Me._FilterClassificationID
        End Get
        Set(ByVal value As System.Nullable(Of Long))
            Me._FilterClassificationID = value
        End Set
    End Property

    Public Property GroupName() As String
        Get
            Return Me._GroupName
        End Get
        Set(ByVal value As String)
            Me._GroupName = value
        End Set
    End Property

    Public Property ClassificationName() As String
        Get
            Return Me._ClassificationName
        End Get
        Set(ByVal value As String)
            Me._ClassificationName = value
        End Set
    End Property

    Public Property WasGroupCreated() As Boolean
        Get
            Return Me._WasGroupCreated
        End Get
        Set(ByVal value As Boolean)
            Me._WasGroupCreated = value
        End Set
    End Property

    Public Property WasClassificationCreated() As Boolean
        Get
            Return Me._WasClassificationCreated
        End Get
        Set(ByVal value As Boolean)
            Me._WasClassificationCreated = value
        End Set
    End Property

End Class
