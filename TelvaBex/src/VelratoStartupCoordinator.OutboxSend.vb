Partial Public NotInheritable Class VelratoStartupCoordinator

    ''' <summary>Sends the branch outbox before returning online, without asking the user (the automatic send).</summary>
    Friend Shared Function SendQuietReturnOutbox(branchConnectionString As String) As SilaBranchOutboxSendResult
        Return VelratoBranchOutboxUpload.SendNowAuto(branchConnectionString, Threading.CancellationToken.None)
    End Function
End Class
