' Adds to the form a reminder-item delegate and private enums naming grid commit outcomes, grid
' refresh scopes and shortcut amount modes.
Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Events"

    Public Delegate Sub ReminderReadAcknowledgedEventHandler(ByVal item As VelratoReminderItem)

#End Region

    Private Enum QaidGridCommitResult As Integer
        Empty = 0
        Incomplete = 1
        Saved = 2
        Failed = 3
    End Enum

    Private Enum QaidGridRefreshMode As Integer
        Full = 0
        SingleRow = 1
    End Enum

    ''' <summary>
    ''' NotSet is zero, so an unassigned variable of this type defaults to it.
    ''' </summary>
    Private Enum QaidGridShortcutAmountMode As Integer
        NotSet = 0
        ReverseByBalance = 1
        Debit = 2
        Credit = 3
    End Enum

End Class
