Partial Public Class FrmVelratoReligiousToast

    ''' <summary>Shows the event on the screen of the toast's owner (the primary screen when it has none).</summary>
    Public Overloads Sub Show(scheduledEvent As SilaReligiousScheduledEvent)
        ShowEvent(Owner, scheduledEvent)
    End Sub
End Class
