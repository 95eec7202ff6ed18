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
End Class
