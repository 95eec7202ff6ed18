Partial Public NotInheritable Class SilaArchiveEntry
    ''' <summary>
    ''' An entry read back from the archive has a positive IDNumber (the same test as Status);
    ''' files still waiting to be saved do not.
    ''' </summary>
    Public ReadOnly Property IsArchiveEntry As Boolean
        Get
            Return Me.IDNumber > 0
        End Get
    End Property

    ''' <summary>
    ''' The folder rights the archive granted when the entry was read; None (the default) until
    ''' the reader sets them, so an entry of unknown rights can do nothing.
    ''' </summary>
    Public Property Rights As SilaArchiveFolderRights = SilaArchiveFolderRights.None

    ''' <summary>A saved entry whose folder grants Edit may have its notes corrected.</summary>
    Public ReadOnly Property CanCorrect As Boolean
        Get
            Return IsArchiveEntry AndAlso (Rights And SilaArchiveFolderRights.Edit) <> 0
        End Get
    End Property

    ''' <summary>A saved entry whose folder grants Add may have replies added to its notes.</summary>
    Public ReadOnly Property CanReply As Boolean
        Get
            Return IsArchiveEntry AndAlso (Rights And SilaArchiveFolderRights.Add) <> 0
        End Get
    End Property
End Class
