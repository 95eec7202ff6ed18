''' <summary>
''' Exception carrying a code, which also serves as its message, and an optional field name that is
''' stored as an empty string when null.
''' </summary>
Public NotInheritable Class SilaWebRejection
    Inherits Exception

    Public ReadOnly Code As String
    Public ReadOnly Field As String

    Public Sub New(code As String, Optional field As String = "")
        MyBase.New(code)
        Me.Code = code
        Me.Field = If(field, "")
    End Sub

    Public Sub New(code As String, field As String, inner As Exception)
        MyBase.New(code, inner)
        Me.Code = code
        Me.Field = If(field, "")
    End Sub

End Class
