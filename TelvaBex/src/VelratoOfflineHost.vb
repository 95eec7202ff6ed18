Public NotInheritable Class VelratoOfflineHost

    ' Hooks the hosting form offers to the offline logic.

    Public Property SetWorkButton As Action(Of Boolean)
    Public Property SetWaiting As Action(Of Integer)
    Public Property ShowNotice As Action(Of String)
    Public Property IsConnected As Func(Of Boolean)
    Public Property Owner As Form

End Class
