''' <summary>
''' Holds the tree, currency and work-order identifiers and names, the owning form and the callbacks
''' for one quick action; the name properties start as empty strings, not Nothing.
''' </summary>
Public NotInheritable Class SilaAccountQuickActionContext
    Public Property TreeID() As Long
    Public Property TreeName() As String = String.Empty
    Public Property CurrID() As Long
    Public Property CurrName() As String = String.Empty
    Public Property WorkOrderID() As Long
    Public Property WorkOrderDocumentType() As Long = 7777L
    Public Property Owner As Form
    Public Property AfterClose As Action
    Friend Property BeforeRun As Action
End Class
