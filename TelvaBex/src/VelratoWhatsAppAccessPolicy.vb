' Decides whether a user may use the WhatsApp bar or edit accounts. The expected user number is
' compared with the signed-in one, then a numeric flag column is read from the user's data row.
' The HasCurrent wrappers take the current user number and row from shared state and pass them to
' the pure checks, which can also be called with explicit values.
Imports System
Imports System.Data

Friend NotInheritable Class VelratoWhatsAppAccessPolicy
    Private Sub New()
    End Sub

    Friend Shared Function HasCurrentBarPermission(ByVal expectedUser As Long) As Boolean
        Return HasBarPermission(expectedUser, VelratoWorkspaceAuthorizationService.CurrentUserNumber(), TelvaBexModule.UserDr)
    End Function

    Friend Shared Function HasCurrentAccountEditPermission(ByVal expectedUser As Long) As Boolean
        Return HasAccountEditPermission(expectedUser, VelratoWorkspaceAuthorizationService.CurrentUserNumber(), TelvaBexModule.UserDr)
    End Function

    Friend Shared Function HasAccountEditPermission(ByVal expectedUser As Long, ByVal currentUser As Long, ByVal userRow As DataRow) As Boolean
        ' A negative or mismatched expected user is rejected first, so user 0 passes the next line
        ' only when the caller also asked for 0.
        If expectedUser < 0 OrElse expectedUser <> currentUser Then Return False
        If currentUser = 0 Then Return True
        ' A missing row, a detached row, an absent column or a DBNull value all deny rather than
        ' throw.
        If userRow Is Nothing OrElse userRow.Table Is Nothing OrElse Not userRow.Table.Columns.Contains("ChEditHaraka") Then Return False
        If IsDBNull(userRow("ChEditHaraka")) Then Return False

        Try
            ' Any nonzero numeric value grants access; a value that cannot convert, such as the
            ' text "yes", is caught and denies.
            Return Convert.ToInt64(userRow("ChEditHaraka")) <> 0
        Catch
            Return False
        End Try
    End Function

    Friend Shared Function HasBarPermission(ByVal expectedUser As Long, ByVal currentUser As Long, ByVal userRow As DataRow) As Boolean
        If expectedUser < 0 OrElse expectedUser <> currentUser Then Return False
        If currentUser = 0 Then Return True
        If userRow Is Nothing OrElse userRow.Table Is Nothing OrElse Not userRow.Table.Columns.Contains("BarWhatsApp") Then Return False
        If IsDBNull(userRow("BarWhatsApp")) Then Return False

        Try
            Return Convert.ToInt64(userRow("BarWhatsApp")) <> 0
        Catch
            Return False
        End Try
    End Function
End Class
