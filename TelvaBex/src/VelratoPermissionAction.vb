''' <summary>
''' What a role review may do with a catalogue definition.
''' </summary>
<Flags>
Public Enum VelratoPermissionAction
    None = 0
    ''' <summary>The definition is frozen and reviewed with its resource profile.</summary>
    Review = 1
End Enum
