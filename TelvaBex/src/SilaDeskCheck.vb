''' <summary>
''' Result of checking an offline desk document before it is captured: the lines that stop it and
''' the warnings that only inform. It passes when nothing refuses it.
''' </summary>
Public NotInheritable Class SilaDeskCheck
    Public ReadOnly Refusals As New List(Of String)()
    Public ReadOnly Warnings As New List(Of String)()

    Public ReadOnly Property Ok As Boolean
        Get
            Return Refusals.Count = 0
        End Get
    End Property
End Class
