''' <summary>
''' Holds one party-to-tree link with its type, current flag, tree number and tree name; DisplayName
''' joins number and name, so "100" and "Cash" give "100 - Cash".
''' </summary>
Public NotInheritable Class SilaPartyLinkInfo
    Public Property LinkID As Long
    Public Property PartyID As Long
    Public Property TreeID As Long
    Public Property ControlTreeID As Long
    Public Property PartyType As String = ""
    Public Property IsCurrent As Boolean
    Public Property TreeNum As String = ""
    Public Property TreeName As String = ""
    Public ReadOnly Property DisplayName As String
        Get
            Return TreeNum & " - " & TreeName
        End Get
    End Property
End Class
