''' <summary>
''' The few senses the automatic-sending coordinator needs from its host. Every
''' member is a delegate filled by the host windows directly.
''' </summary>
Public NotInheritable Class VelratoOfflineAutoSyncEnvironment
    ''' <summary>Whether the automatic sending is currently switched on.</summary>
    Public Property SwitchOn As Func(Of Boolean)

    ''' <summary>Whether there is a complete local store (a completed setup pass).</summary>
    Public Property IsProvisioned As Func(Of Boolean)

    ''' <summary>Opens the store for the automatic pass (null if it cannot open right now); the caller disposes it.</summary>
    Public Property OpenStore As Func(Of VelratoOfflineStore)

    ''' <summary>Builds a fresh options object for one pass (the auto trigger sets the mode).</summary>
    Public Property BuildOptions As Func(Of VelratoOfflineRunnerOptions)

    ''' <summary>Seconds since the user's last keyboard/mouse activity in this process; 0 = active right now.</summary>
    Public Property IdleSeconds As Func(Of Integer)

    ''' <summary>Whether the connection to the server is currently up.</summary>
    Public Property IsConnected As Func(Of Boolean)

    ''' <summary>True while a consuming screen has a store open (the automatic pass must not overlap it).</summary>
    Public Property IsSaving As Func(Of Boolean)

    ''' <summary>Marshals the status notice onto the UI thread (for WinForms a BeginInvoke delegate); a null Post raises on the background thread.</summary>
    Public Property Post As Action(Of Action)
End Class
