''' <summary>
''' Print preview: shows the report or print link its caller hands to docViewer, captioned with the
''' document title. The document number, account number and receiver number are kept for the
''' caller that fills them in before the preview opens.
''' </summary>
Public Class FrmReport
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents docViewer As DevExpress.XtraPrinting.Preview.DocumentViewer

    Public DocumentNo As String = ""
    Public HesabNum As String = ""
    Public reciver_number As String = ""

    Public Sub New()
        docViewer = New DevExpress.XtraPrinting.Preview.DocumentViewer() With {.Dock = DockStyle.Fill}
        Controls.Add(docViewer)
        RightToLeft = RightToLeft.Yes
        StartPosition = FormStartPosition.CenterScreen
        WindowState = FormWindowState.Maximized
    End Sub

    Public Property DocumentTitel As String
        Get
            Return Text
        End Get
        Set(value As String)
            Text = value
        End Set
    End Property
End Class
