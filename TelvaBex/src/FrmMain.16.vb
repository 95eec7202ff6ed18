' Gives other code read-only access to the form's shell display state, which is kept in the
' _shellDisplayState field.
Imports DevExpress.Spreadsheet
Imports TelvaBex.WhatsAppMainModule
Imports CalbeRo

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Public ReadOnly Property ShellDisplayState As SilaMainShellDisplayState
        Get
            Return _shellDisplayState
        End Get
    End Property
End Class
