''' <summary>
''' Aufrufe gegen den SiLa Cloud Server werden fehlgeschlagen.
''' </summary>
Public Class SilaCloudRequestException
    Inherits InvalidOperationException

#Region "ct"
    ''' <summary>
    ''' Passes message to InvalidOperationException and stores status and code for the read-only
    ''' properties; code is optional, so callers may report only a status.
    ''' </summary>
    Public Sub New(status As Integer, message As String, Optional code As String = "")
        MyBase.new(message)

        _StatusCode = status
        _ServerCode = code

    End Sub
#End Region

#Region "public properties"
    ''' <summary>
    ''' Set only in the constructor, since the property has no setter.
    ''' </summary>
    Private _StatusCode As Integer
    ReadOnly Property StatusCode As Integer
        Get
            Return _StatusCode
        End Get
    End Property

    Private _ServerCode As String
    ReadOnly Property ServerCode As String
        Get
            Return _ServerCode
        End Get
    End Property

#End Region

End Class
