' Two plain data holders. The first carries what is needed to create an account under a chosen
' parent tree node for a chat, and the second reports the resulting node's id, number, name,
' parent, and whether it was created.
Option Strict On

Public Class SilaAccountCreateDraft
    Public Property ChatId As Long
    Public Property AccountName As String = ""
    Public Property ParentTreeId As Integer
    Public Property ParentTreeNum As String = ""
    Public Property ParentTreeName As String = ""
    Public Property TreeType As String = ""
    Public Property IsMa As Boolean = True
    Public Property IsDa As Boolean = True
End Class

Public Class SilaAccountCreateResult
    Public Property TreeId As Integer
    Public Property TreeNum As String = ""
    Public Property TreeName As String = ""
    Public Property ParentTreeId As Integer
    Public Property ParentTreeName As String = ""
    Public Property Created As Boolean
End Class
