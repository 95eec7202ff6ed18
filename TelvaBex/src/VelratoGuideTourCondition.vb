''' <summary>
''' Describes one tour condition: Kind picks how Target is read, PropertyName picks which value is
''' read, and Expected is the value it must equal.
''' </summary>
Public NotInheritable Class VelratoGuideTourCondition

    Public Property Kind As String = "control"
    Public Property Target As String = String.Empty
    Public Property View As String = String.Empty
    Public Property Field As String = String.Empty
    Public Property Key As String = String.Empty
    Public Property KeyField As String = "Key"
    Public Property PropertyName As String = "visible"
    Public Property Expected As Object

End Class
