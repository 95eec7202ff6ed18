''' <summary>Trial balance layout, read from the mode list's item values 0 to 2.</summary>
Public Enum VelratoTrialBalanceDisplayMode
    Detail = 0
    Grouped = 1
    Combined = 2
End Enum
