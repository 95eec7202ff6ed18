''' <summary>
''' Picks random delay milliseconds from one Random instance shared under a lock.
''' </summary>
Friend NotInheritable Class SilaWhatsAppSystemRandom
    Implements ISilaWhatsAppRandom

    Private ReadOnly _sync As New Object()
    Private ReadOnly _random As New Random()

    Public Function NextDelayMilliseconds(ByVal minimumInclusive As Integer, ByVal maximumExclusive As Integer) As Integer Implements ISilaWhatsAppRandom.NextDelayMilliseconds
        ' System.Random is not safe for concurrent use; for example, 100 and 500 yield a value
        ' from 100 to 499.
        SyncLock _sync
            Return _random.Next(minimumInclusive, maximumExclusive)
        End SyncLock
    End Function
End Class
