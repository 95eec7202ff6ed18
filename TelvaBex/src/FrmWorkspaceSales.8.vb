' Defines delegate signatures, each taking an owner form plus request details: a workspace command
' definition, a fatora to open with its type number, title, selected ID and sheet, or a document
' type for reports and searches.
Partial Public Class FrmWorkspaceSales
    Inherits DevExpress.XtraEditors.XtraForm
    Implements ISilaWorkspaceModuleRoot, ISilaWorkspaceRefreshableModule, ISilaWorkspaceActivatableModule,
               ISilaWorkspaceModuleLifecycle, ISilaWorkspacePersistentViewModule

    Public Delegate Sub CommandRequestedEventHandler(ownerForm As Form, command As VelratoWorkspaceCommandDefinition)
    Public Delegate Sub FatoraRequestedEventHandler(ownerForm As Form, formTypeNumber As Integer, formTitle As String, selectedFatoraID As Long, selectedDocumentTypeSheet As Integer)

    ''' <summary>
    ''' Report and search requests share one shape, carrying only the owner form and an integer
    ''' document type.
    ''' </summary>
    Public Delegate Sub ReportRequestedEventHandler(ownerForm As Form, documentType As Integer)
    Public Delegate Sub SearchRequestedEventHandler(ownerForm As Form, documentType As Integer)

End Class
