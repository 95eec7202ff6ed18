' Adds to the partial form class an enumeration with four members, numbered 0 through 3, that is
' visible only inside the assembly.
Imports System.Drawing.Imaging
Imports System.Net.Http.Headers
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraLayout
Imports DevExpress.XtraPivotGrid
Imports Microsoft.Web.WebView2.WinForms
Imports MicroVision
Imports CalbeRo
Imports Newtonsoft.Json
Imports Renci.SshNet
Imports ZaldaTor.Helpers
Imports TelvaBex.Data.Helpers
Imports Telegram.Bot
Imports Telegram.Bot.Types
Imports Telegram.Bot.Types.Enums
Imports Telegram.Bot.Types.ReplyMarkups

Partial Public Class FrmSearchTree
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Members carry explicit values, so reordering them leaves each one's integer value unchanged.
    ''' </summary>
    Friend Enum CardRootMatch
        ''' <summary>
        ''' Zero is the default, so an unassigned CardRootMatch variable or field holds
        ''' ChartSetting.
        ''' </summary>
        ChartSetting = 0
        DirectParent = 1
        ParentOrThirdLevel = 2
        ParentAlways = 3
    End Enum

End Class
