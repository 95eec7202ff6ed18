' Declares designer-side fields of a DevExpress XtraForm: a save status bar wired for events, plus
' private flag, table and untyped fields.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraWaitForm
Imports MessagingToolkit.QRCode.Helper
Imports System.Drawing.Imaging
Imports Telegram.Bot.Types
Imports Utils = TelvaBex.SilaGlobal
Imports ViewUtils = TelvaBex.FrmTreeStatic.FrmTreeViewUlits
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmTreeStatic
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses on this form bind to the status bar's events.
    ''' </summary>
    Friend WithEvents SaveStatus As SilaSaveStatusBar

    ''' <summary>
    ''' With no As clause this field is typed Object, so any use of it is late-bound.
    ''' </summary>
    Dim DoEvent
    Private _hospitalSettingsVisible As Boolean

    Dim ClassTable As DataTable
    Dim ClassLoaded As Boolean

End Class
