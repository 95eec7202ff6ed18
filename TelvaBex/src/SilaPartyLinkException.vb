''' <summary>
''' An InvalidOperationException that carries a read-only Code beside its message; a Nothing code is
''' stored as an empty string.
''' </summary>
Public NotInheritable Class SilaPartyLinkException
    Inherits InvalidOperationException

    Public Sub New(ByVal code As String, ByVal message As String)
        MyBase.New(message)
        _Code = If(code, "")
    End Sub

    Private ReadOnly _Code As String
    Public ReadOnly Property Code As String
        Get
            Return _Code
        End Get
    End Property
End Class
