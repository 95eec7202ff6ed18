Partial Public NotInheritable Class SilaBranchLocalProfile

    ''' <summary>The server of the branch copy, as a connection's DataSource names it.</summary>
    Public ReadOnly Property DataSource As String
        Get
            Return Server
        End Get
    End Property
End Class
