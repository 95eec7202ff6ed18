''' <summary>
''' Delegates of the workspace home's events, with the arguments its RaiseEvent calls pass and the
''' main form's handlers take.
''' </summary>
Partial Public Class UcSilaWorkspaceHome
    Public Delegate Sub ModuleRequestedEventHandler(moduleKey As String)
    Public Delegate Sub ModuleDefinitionRequestedEventHandler(moduleDefinition As VelratoWorkspaceModuleDefinition)
    Public Delegate Sub PurchasesRequestedEventHandler()
    Public Delegate Sub ReceiptsRequestedEventHandler()
    Public Delegate Sub CommandRequestedEventHandler(command As VelratoWorkspaceCommandDefinition)
    ''' <summary>
    ''' Raised only for administration tiles whose utility is allowed.
    ''' </summary>
    Public Delegate Sub UtilityRequestedEventHandler(kind As VelratoWorkspaceHomeUtilityKind)
    Public Delegate Sub ShortcutRequestedEventHandler(shortcut As SilaWorkspaceShortcutDefinition)
    Public Delegate Sub ShortcutRemoveRequestedEventHandler(shortcut As SilaWorkspaceShortcutDefinition)
    ''' <summary>
    ''' Carries the shortcut target keys in their new order, passed straight through from the ribbon
    ''' shortcut surface.
    ''' </summary>
    Public Delegate Sub ShortcutOrderChangedEventHandler(orderedTargetKeys As IEnumerable(Of String))
    Public Delegate Sub WarningRequestedEventHandler()
    Public Delegate Sub NotificationRequestedEventHandler()
    Public Delegate Sub AssistantRequestedEventHandler()
    Public Delegate Sub SectionCollapseChangedEventHandler(key As String, collapsed As Boolean)
    ''' <summary>
    ''' kind is the clicked grid row's Kind, which is "pending", "alerts" or "last". Only "last"
    ''' rows carry a document type, document id and sheet id, and the other kinds pass 0 for all
    ''' three.
    ''' </summary>
    Public Delegate Sub MyDayItemRequestedEventHandler(kind As String, moduleKey As String, documentType As Integer, documentId As Long, sheetId As Long)
End Class
