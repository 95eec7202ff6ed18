' Adds two nested types to the form: a private enum listing posting actions and a public delegate
' type whose handlers take one VelratoReminderItem.
Imports System.Drawing.Drawing2D
Imports Bunifu.UI.WinForms.BunifuAnimatorNS
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports PrivaFen
Imports ZaldaTor.Core
Imports Telegram.Bot.Types
Imports TheArtOfDevHtmlRenderer.Adapters.Entities


Partial Public Class FrmFinancialVoucher
    Inherits XtraForm

    ''' <summary>
    ''' None is the first member, so it is the zero value any unassigned PostingMode variable or
    ''' field holds.
    ''' </summary>
    Private Enum PostingMode
        None
        Save
        Approve
        Unapprove
    End Enum
    Public Delegate Sub ReminderReadAcknowledgedEventHandler(ByVal item As VelratoReminderItem)
End Class
