Partial Public Class FrmZaldaTorClient
    ''' <summary>What a problem bundle is built from: the problem's details, the staged files, the last support failure and the environment.</summary>
    Private NotInheritable Class ProblemBundleRequest
        Public Property Info As ZaldaTorProblemInfo
        Public Property StagedFiles As List(Of KeyValuePair(Of String, Byte()))
        Public Property LastFailure As SilaFailureRecord
        ''' <summary>True when the failure's trace goes into the bundle.</summary>
        Public Property IncludeLastFailure As Boolean
        Public Property OutputRoot As String
        Public Property EnvironmentSnapshot As ZaldaTorEnvironmentSnapshotRequest
    End Class

    ''' <summary>The exported bundle: where it was written, its name and bytes, and whether it may be attached.</summary>
    Private NotInheritable Class ProblemBundleResult
        Public Property BundlePath As String = ""
        Public Property BundleName As String = ""
        Public Property Content As Byte()
        Public Property HasTrace As Boolean
        Public Property ReadyToAttach As Boolean
    End Class
End Class
