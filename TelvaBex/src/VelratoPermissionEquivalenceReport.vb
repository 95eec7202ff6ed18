''' <summary>
''' Holds the result of comparing legacy and new permission settings: each difference records one
''' permission on one target where the legacy and new allowed values are compared, and the report
''' collects those rows with its counts and any error.
''' </summary>
Public NotInheritable Class VelratoPermissionEquivalenceDifference
    Public Property TargetType As String = String.Empty
    Public Property TargetID As Long
    Public Property TargetName As String = String.Empty
    Public Property PermissionKey As String = String.Empty
    Public Property FullCaption As String = String.Empty
    Public Property LegacyFields As String = String.Empty
    Public Property LegacyAllowed As Boolean
    Public Property NewAllowed As Boolean
    Public Property Description As String = String.Empty
End Class

Public NotInheritable Class VelratoPermissionEquivalenceReport
    Public Property GroupsChecked As Integer
    Public Property GroupsNotConfigured As Integer
    Public Property PermissionsChecked As Integer
    Public Property RecentShadowDifferences As Integer
    Public ReadOnly Property IsClean As Boolean
        Get
            ' Only the error text and difference rows decide this; the counters play no part.
            Return ErrorMessage = String.Empty AndAlso Differences.Count = 0
        End Get
    End Property
    ''' <summary>
    ''' Starts empty, so a new report reads as clean.
    ''' </summary>
    Public Property Differences As New List(Of VelratoPermissionEquivalenceDifference)
    Public Property ErrorMessage As String = String.Empty
End Class
