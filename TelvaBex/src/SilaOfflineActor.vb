''' <summary>Who is acting on an offline desk.</summary>
''' <remarks>Exactly one actor stands outside the user register: the Sila
''' administrator, who signs in with the user number zero or the word
''' <c>Administrator</c>. Every other actor is a real user of the company.</remarks>
Public NotInheritable Class SilaOfflineActor
    ''' <summary>The user number of the Sila administrator.</summary>
    ''' <remarks>Real users have numbers of one and above.</remarks>
    Public Const AdministratorUserNo As Long = 0

    ''' <summary>The word that names the administrator.</summary>
    Public Const AdministratorCaption As String = "Administrator"

    Private Sub New()
    End Sub

    ''' <summary>Whether this user number is the Sila administrator's.</summary>
    Public Shared Function IsSilaAdministrator(userNo As Long) As Boolean
        Return userNo = AdministratorUserNo
    End Function

    ''' <summary>Whether this user number may act at all: a real user of the
    ''' company, or the administrator.</summary>
    Public Shared Function IsKnownActor(userNo As Long) As Boolean
        Return userNo > 0 OrElse IsSilaAdministrator(userNo)
    End Function

    ''' <summary>Whether an input names the administrator: by his number, or by the
    ''' word itself.</summary>
    Public Shared Function IsAdministratorName(input As String) As Boolean
        Dim value = (If(input, String.Empty)).Trim()
        Return value = "0" OrElse String.Equals(value, AdministratorCaption, StringComparison.OrdinalIgnoreCase)
    End Function

End Class
