''' <summary>Declarative report number binding.</summary>
Public NotInheritable Class VelratoReportNumberBindingSpec
    ''' <summary>
    ''' All six strings are set once by the constructor, and its member parameter is stored as
    ''' DataMember; the class performs no validation.
    ''' </summary>
    Public ReadOnly Family, Control, Expression, KindName, Mode, DataMember As String

    Public Sub New(family As String, control As String, expression As String, kindName As String,
                   mode As String, member As String)
        Me.Family = family
        Me.Control = control
        Me.Expression = expression
        Me.KindName = kindName
        Me.Mode = mode
        Me.DataMember = member
    End Sub
End Class
