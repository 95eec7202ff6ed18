''' <summary>
''' Defines three integer-backed roles where zero is Ordinary, the value any unassigned role field
''' holds.
''' </summary>
Public Enum VelratoServiceCompanyRole As Integer
    Ordinary = 0
    LocalCopyOnly = 1
    Idle = 2
End Enum
