''' <summary>
''' Kinds start at one, so an unassigned field holds zero and matches neither named kind.
''' </summary>
Public Enum VelratoBackupKind As Integer
    Daily = 1
    Interval = 2
End Enum
