''' <summary>How journal lines are entered.</summary>
Public Enum VelratoQaidEntryMode
    QuickGrid
End Enum
