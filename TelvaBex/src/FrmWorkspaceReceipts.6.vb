' Part of a DevExpress form that declares four delegate signatures, each taking the requesting
' form as its first argument along with the details of what is requested.
Partial Public Class FrmWorkspaceReceipts
    Inherits DevExpress.XtraEditors.XtraForm

    Public Delegate Sub CommandRequestedEventHandler(ByVal ownerForm As Form, ByVal command As VelratoWorkspaceCommandDefinition)
    ''' <summary>
    ''' Carries the selected Esal ID and document type sheet, plus a form type number and title.
    ''' </summary>
    Public Delegate Sub EsalRequestedEventHandler(ByVal ownerForm As Form, ByVal formTypeNumber As Integer, ByVal formTitle As String, ByVal selectedEsalID As Long, ByVal selectedDocumentTypeSheet As Integer)
    Public Delegate Sub ReportRequestedEventHandler(ByVal ownerForm As Form, ByVal moduleType As String)
    Public Delegate Sub TaswyaRequestedEventHandler(ByVal ownerForm As Form, ByVal taswyaType As String, ByVal formTitle As String)

End Class
