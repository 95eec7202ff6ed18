''' <summary>
''' The senses and callbacks the connection-loss coordinator needs from its
''' host. Every member is a delegate filled by the host.
''' </summary>
Public NotInheritable Class VelratoOfflineLossEnvironment
    ''' <summary>Whether the offline story is allowed at all.</summary>
    Public Property Eligible As Func(Of Boolean)

    ''' <summary>Whether offline data exists to work with.</summary>
    Public Property HasOfflineData As Func(Of Boolean)

    ''' <summary>Whether the desk opens automatically at a loss instead of asking.</summary>
    Public Property AutomaticMode As Func(Of Boolean)

    ''' <summary>Whether the user can be asked right now (not busy).</summary>
    Public Property UserAvailable As Func(Of Boolean)

    ''' <summary>Asks the user whether to work offline; true = yes.</summary>
    Public Property Ask As Func(Of Boolean)

    ''' <summary>Opens the offline desk; the argument tells whether it was opened automatically.</summary>
    Public Property OpenDesk As Action(Of Boolean)

    ''' <summary>Shows or hides the "work offline" button.</summary>
    Public Property SetButtonVisible As Action(Of Boolean)

    ''' <summary>Shows the notice that the connection is back.</summary>
    Public Property ShowReconnectNotice As Action

    ''' <summary>Starts one automatic work cycle.</summary>
    Public Property StartCycle As Action

    ''' <summary>The clock; when not set the coordinator uses the UTC time.</summary>
    Public Property Now As Func(Of DateTime)
End Class
