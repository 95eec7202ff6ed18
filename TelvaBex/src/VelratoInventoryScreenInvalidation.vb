''' <summary>
''' Tells open inventory screens that a committed posting changed a stock balance, so a screen that
''' shows the same company and data scope can read it again.
''' </summary>
Friend NotInheritable Class VelratoInventoryScreenInvalidation

    Private Sub New()
    End Sub

    ''' <summary>The company connection, data scope and document a balance change came from.</summary>
    Friend NotInheritable Class ScopedContext
        Public ConnectionString As String
        Public ScopeIdentity As String
        Public FatoraID As Long
        Public DocumentType As Long
    End Class

    Friend Shared Event BalanceChanged(context As ScopedContext, balance As Decimal)

    Friend Shared Sub PublishBalanceChanged(context As ScopedContext, balance As Decimal)
        If context Is Nothing Then Return
        RaiseEvent BalanceChanged(context, balance)
    End Sub

End Class
