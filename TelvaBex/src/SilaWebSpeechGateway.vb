''' <summary>
''' The web worker's speech step. This program holds no speech provider, speech settings or speech
''' tables in the company's web schema, so there are no quotas or provider sessions to keep and each
''' cycle's maintenance has nothing to do; the worker still calls it every cycle, guarded, so a
''' speech failure never stops the other web work.
''' </summary>
Friend NotInheritable Class SilaWebSpeechGateway

    Private Sub New()
    End Sub

    ''' <summary>One maintenance pass for the company behind the connection string.</summary>
    Public Shared Sub Maintain(connectionString As String)
        If String.IsNullOrWhiteSpace(connectionString) Then Throw New ArgumentException("connectionString")
    End Sub

End Class
