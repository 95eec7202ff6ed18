''' <summary>
''' The system attributes used to narrow the guide topic list to the
''' current install. An unset value (or an empty <see cref="Product"/>)
''' matches everything. A topic with an empty target list on a given axis
''' applies regardless of the matching value.
''' </summary>
Public NotInheritable Class VelratoGuideAudience

    ''' <summary>Integration system type; a negative value matches every system type.</summary>
    Public Property SystemType As Integer = -1

    ''' <summary>Installed product key, compared case-insensitively.</summary>
    Public Property Product As String = String.Empty

    ''' <summary>When True, topics are included regardless of status and system attributes.</summary>
    Public Property ShowAll As Boolean

    ''' <summary>
    ''' Predicate answering whether the user may open a given bar. Null (the
    ''' default) leaves the narrowing to the system attributes and readiness alone.
    ''' </summary>
    Public Property BarAllowed As Func(Of String, Boolean)

End Class
