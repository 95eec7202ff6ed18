Partial Public NotInheritable Class VelratoCanonicalTerms

    ''' <summary>
    ''' The same test as the list form, for callers that name the keywords one by one.
    ''' </summary>
    Public Shared Function ContainsAny(ByVal source As String, ByVal ParamArray keywords As String()) As Boolean
        Return ContainsAny(source, DirectCast(keywords, IEnumerable(Of String)))
    End Function

End Class
