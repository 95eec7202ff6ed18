''' <summary>
''' Exception that carries a short refusal code, which is also appended to its message.
''' </summary>
Public NotInheritable Class VelratoOfflineCanonicalException
    Inherits Exception

    Public ReadOnly Property Code As String

    Public Sub New(code As String)
        MyBase.New("Canonical JSON refused: " & code)
        Me.Code = code
    End Sub
End Class
