''' <summary>
''' Print preview: shows the report or print link its caller hands to docViewer, captioned with the
''' document title. The document number, account number and receiver number are kept for the
''' caller that fills them in before the preview opens. A caller that adds the form as a command
''' handler may set a publication scope: while it no longer holds, print, export and send are hidden
''' and the preview is for consultation only.
''' </summary>
Public Class FrmReport
    Inherits DevExpress.XtraEditors.XtraForm
    Implements DevExpress.XtraPrinting.ICommandHandler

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

    Private _publicationScope As Func(Of Boolean)

    ''' <summary>True while the shown document may still be published; Nothing means always.</summary>
    Public Property PublicationScope As Func(Of Boolean)
        Get
            Return _publicationScope
        End Get
        Set(value As Func(Of Boolean))
            _publicationScope = value
            RefreshConsultationCommandState()
        End Set
    End Property

    ''' <summary>
    ''' Print, export and send follow the publication scope: shown while it holds (or none is set),
    ''' hidden once it fails or throws.
    ''' </summary>
    Public Sub RefreshConsultationCommandState()
        Dim printing = docViewer.PrintingSystem
        If printing Is Nothing Then Return
        Dim publishable As Boolean
        Try
            publishable = _publicationScope Is Nothing OrElse _publicationScope()
        Catch
            publishable = False
        End Try
        printing.SetCommandVisibility({DevExpress.XtraPrinting.PrintingSystemCommand.Print, DevExpress.XtraPrinting.PrintingSystemCommand.PrintDirect,
                                       DevExpress.XtraPrinting.PrintingSystemCommand.ExportFile, DevExpress.XtraPrinting.PrintingSystemCommand.SendFile},
                                      If(publishable, DevExpress.XtraPrinting.CommandVisibility.All, DevExpress.XtraPrinting.CommandVisibility.None))
    End Sub
End Class
