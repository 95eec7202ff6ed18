''' <summary>
''' Struktur der zurückgelieferten Administrationsdaten.
''' </summary>
Public Class SilaCloudAdministrationSnapshot

#Region "public properties"
    Private _CustomerName As String
    Property CustomerName As String
        Get
            Return _CustomerName
        End Get
        Set(value As String)
            _CustomerName = value
        End Set
    End Property

    Private _Contact As String
    Property Contact As String
        Get
            Return _Contact
        End Get
        Set(value As String)
            _Contact = value
        End Set
    End Property

    ''' <summary>
    ''' AccessKind is stored as plain text with no validation.
    ''' </summary>
    Private _AccessKind As String
    Property AccessKind As String
        Get
            Return _AccessKind
        End Get
        Set(value As String)
            _AccessKind = value
        End Set
    End Property

    ''' <summary>
    ''' The setter swaps the whole list, so a caller holding the old reference no longer sees the
    ''' snapshot's companies.
    ''' </summary>
    Private _Companies As List(Of SilaCloudCompany)
    Property Companies As List(Of SilaCloudCompany)
        Get
            Return _Companies
        End Get
        Set(value As List(Of SilaCloudCompany))
            _Companies = value
        End Set
    End Property


#End Region

#Region "ct"
    ''' <summary>
    ''' Starts every snapshot with an empty company list, so code can add to or loop over Companies
    ''' without a null check unless Nothing is later assigned.
    ''' </summary>
    Public Sub New()
        Companies = New List(Of SilaCloudCompany)
    End Sub
#End Region

End Class
