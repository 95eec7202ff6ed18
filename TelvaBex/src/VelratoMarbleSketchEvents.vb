''' <summary>
''' Two EventArgs payloads, one carrying a text value and the other an index paired with a kind
''' string, each set once in its constructor and exposed only through read-only properties.
''' </summary>
Public Class VelratoMarbleSketchStatusEventArgs
    Inherits EventArgs

    Private _Text As String
    Public ReadOnly Property Text As String
        Get
            Return _Text
        End Get
    End Property

    Public Sub New(ByVal text As String)
        _Text = text
    End Sub
End Class

Public Class VelratoMarbleSketchShapeEventArgs
    Inherits EventArgs

    Private _Index As Integer
    Private _Kind As String

    Public ReadOnly Property Index As Integer
        Get
            Return _Index
        End Get
    End Property

    Public ReadOnly Property Kind As String
        Get
            Return _Kind
        End Get
    End Property

    ''' <summary>
    ''' Neither argument is checked, so a negative index or a Nothing kind reaches handlers
    ''' unchanged.
    ''' </summary>
    Public Sub New(ByVal index As Integer, ByVal kind As String)
        _Index = index
        _Kind = kind
    End Sub
End Class
