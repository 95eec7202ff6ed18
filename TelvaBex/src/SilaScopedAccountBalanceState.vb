''' <summary>Whether a scoped account balance could be read in full; only Complete carries an amount.</summary>
Public Enum SilaScopedAccountBalanceState
    Unavailable
    Complete
    Denied
End Enum
