''' <summary>
''' One company's offline scope/product cache.
''' </summary>
Public NotInheritable Class SilaOfflineLicenceFacts
    ''' <summary>
    ''' Grouped route.
    ''' </summary>
    Public Const RouteGrouped As String = "grouped"

    ''' <summary>
    ''' Legacy route.
    ''' </summary>
    Public Const RouteLegacy As String = "legacy"

    ''' <summary>
    ''' Cloud route.
    ''' </summary>
    Public Const RouteCloud As String = "cloud"

    Public Property Route As String = String.Empty
    Public Property BusinessId As Guid
    Public Property AssociationId As Guid
    Public Property Product As String = String.Empty

    ''' <summary>True when this cache knows enough to run this company.</summary>
    Public Function IsComplete() As Boolean
        ' A blank product makes the cache incomplete whatever the route.
        If String.IsNullOrWhiteSpace(Product) Then Return False

        Select Case Route
            ' The grouped route needs both ids set; an empty Guid counts as unknown.
            Case RouteGrouped
                Return BusinessId <> Guid.Empty AndAlso
                       AssociationId <> Guid.Empty
            ' Legacy and cloud need only the product; the ids are not checked.
            Case RouteLegacy, RouteCloud
                Return True
            ' An empty or unrecognised route, including the default empty string, is never
            ' complete.
            Case Else
                Return False
        End Select
    End Function
End Class
