''' <summary>
''' Stores denial responses, scope watermarks and reset tickets in lists and looks them up by key.
''' AcceptDenial keeps one denial per matching key and keeps the one with the later ServerUtc.
''' </summary>
Friend NotInheritable Class VelratoGroupedAuthorityIndex

    Friend Generation As Long

    Friend Denials As New List(Of VelratoGroupedResponse)
    Friend Scopes As New List(Of VelratoGroupedWatermark)
    Friend Resets As New List(Of VelratoGroupedResetTicket)

    Friend Function Find(business As Guid, code As String) As VelratoGroupedWatermark
        ' List.Find returns the first match, or Nothing if no watermark matches.
        Return Scopes.Find(Function(x) x.Business = business AndAlso x.Code = code)
    End Function

    Friend Sub AcceptDenial(response As VelratoGroupedResponse)
        ' The key is scope, agreement, seat and four request fields.
        Dim exist = Denials.Find(Function(x) x.Scope = response.Scope AndAlso x.AgreementId = response.AgreementId AndAlso x.DeviceSeatId = response.DeviceSeatId AndAlso x.Request.BusinessId = response.Request.BusinessId AndAlso x.Request.ActivationCode = response.Request.ActivationCode AndAlso x.Request.ResourceKind = response.Request.ResourceKind AndAlso x.Request.ResourceKey = response.Request.ResourceKey)
        If exist IsNot Nothing Then
            ' An incoming denial that is older than the stored one is dropped. On equal ServerUtc
            ' the incoming denial replaces the stored one.
            If exist.ServerUtc.Value > response.ServerUtc.Value Then Return
            Denials.Remove(exist)
        End If
        Denials.Add(response)
    End Sub

    Friend Function ResetFor(agreement As Long, seat As Long) As VelratoGroupedResetTicket
        ' Returns the first ticket that matches, or Nothing.
        Return Resets.Find(Function(x) x.Request.ExpectedAgreementId = agreement AndAlso x.Request.ExpectedDeviceSeatId = seat)
    End Function

End Class
