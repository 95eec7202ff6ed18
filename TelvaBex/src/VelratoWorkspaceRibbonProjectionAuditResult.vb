''' <summary>
''' Captures validation failures found while projecting ribbon definitions
''' into the command spine. Empty arrays indicate a complete projection.
''' </summary>
Public NotInheritable Class VelratoWorkspaceRibbonProjectionAuditResult
    Public Property MissingCommands As String() = Array.Empty(Of String)()

    Public Property DuplicateCommands As String() = Array.Empty(Of String)()

    Public Property DuplicateModuleKeys As String() = Array.Empty(Of String)()

    Public ReadOnly Property IsValid As Boolean
        Get
            Return MissingCommands.Length = 0 AndAlso
                   DuplicateCommands.Length = 0 AndAlso
                   DuplicateModuleKeys.Length = 0
        End Get
    End Property

    ''' <summary>
    ''' Issues come back in a fixed order: missing commands, then duplicate commands, then duplicate
    ''' module keys. Each property must stay non-null, or IsValid and ToIssues throw.
    ''' </summary>
    Public Function ToIssues() As String()
        Dim issues As New List(Of String)()
        issues.AddRange(MissingCommands)
        issues.AddRange(DuplicateCommands)
        issues.AddRange(DuplicateModuleKeys)
        Return issues.ToArray()
    End Function
End Class
