' The parameterless UI step the posting closures run on the form's thread through Control.Invoke.
Partial Public Class FrmFatora

    Friend Delegate Sub z()

End Class
