''' <summary>
''' Basisinformationen zum Status der letzten Ausführung.
''' </summary>
Public Class SilaCloudAdministrationInfo

    ''' <summary>
    ''' Backing field for RequestId; the getter and setter add no checks, so any Guid is stored as
    ''' given.
    ''' </summary>
    Private _RequestId As Guid
    Public Property RequestId As Guid
        Get
            Return _RequestId
        End Get
        Set(value As Guid)
            _RequestId = value
        End Set
    End Property

    Private _Action As String
    Public Property Action As String
        Get
            Return _Action
        End Get
        Set(value As String)
            _Action = value
        End Set
    End Property

    ''' <summary>
    ''' State is kept as free text; no set of allowed values is enforced here, and Nothing stays
    ''' Nothing.
    ''' </summary>
    Private _State As String
    Public Property State As String
        Get
            Return _State
        End Get
        Set(value As String)
            _State = value
        End Set
    End Property

    ''' <summary>
    ''' ErrorCode is likewise unchecked text; it stays Nothing unless a caller assigns it.
    ''' </summary>
    Private _ErrorCode As String
    Public Property ErrorCode As String
        Get
            Return _ErrorCode
        End Get
        Set(value As String)
            _ErrorCode = value
        End Set
    End Property

End Class
