' Data holders for an account import: an account record with a display label, a resolution result
' carrying an account, error text, a suggestion and the typed number and name, and a proposed new
' account with a key, name and parent ID.
Option Explicit On

Public NotInheritable Class VelratoImportAccountInfo
    Public Property TreeID As Long
    Public Property TreeParentID As Long
    Public Property TreeNum As String = ""
    Public Property TreeNumDoted As String = ""
    Public Property TreeName As String = ""
    Public Property TreeLevel As Long
    Public Property TreeType As String = ""
    ''' <summary>
    ''' Both flags default to True on a new instance.
    ''' </summary>
    Public Property IsMa As Boolean = True
    Public Property IsDa As Boolean = True
    Public Property Hidden As Boolean
    Public Property IsLeaf As Boolean

    ''' <summary>
    ''' For TreeNum "401" and TreeName "Sales" this gives "401 - Sales"; when TreeNum is empty, only
    ''' the name is returned.
    ''' </summary>
    Public ReadOnly Property Display As String
        Get
            If TreeNum <> "" Then
                Return TreeNum & " - " & TreeName
            End If

            Return TreeName
        End Get
    End Property
End Class

Public NotInheritable Class VelratoImportAccountResolution
    Public Property Account As VelratoImportAccountInfo
    Public Property ErrorMessage As String = ""
    Public Property Suggestion As String = ""
    Public Property Tolerant As Boolean
    Public Property TypedNumber As String = ""
    Public Property TypedName As String = ""
End Class

Public NotInheritable Class VelratoImportAccountProposal
    Public Property Key As String = ""
    Public Property Name As String = ""
    Public Property TypedNumber As String = ""
    Public Property ParentID As Long
End Class
