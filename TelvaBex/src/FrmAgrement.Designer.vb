<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmAgrement
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmAgrement))
        Me.PdfViewer1 = New DevExpress.XtraPdfViewer.PdfViewer()
        Me.BtnAccept = New DevExpress.XtraEditors.SimpleButton()
        Me.SuspendLayout()
        '
        'PdfViewer1
        '
        Me.PdfViewer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PdfViewer1.Location = New System.Drawing.Point(0, 0)
        Me.PdfViewer1.Name = "PdfViewer1"
        Me.PdfViewer1.Size = New System.Drawing.Size(577, 502)
        Me.PdfViewer1.TabIndex = 0
        '
        'BtnAccept
        '
        Me.BtnAccept.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAccept.Appearance.Options.UseFont = True
        Me.BtnAccept.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BtnAccept.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.LeftCenter
        Me.BtnAccept.ImageOptions.SvgImage = CType(resources.GetObject("BtnAccept.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnAccept.Location = New System.Drawing.Point(0, 452)
        Me.BtnAccept.Name = "BtnAccept"
        Me.BtnAccept.Size = New System.Drawing.Size(577, 50)
        Me.BtnAccept.TabIndex = 1
        Me.BtnAccept.Text = "أوافق - Accept"
        '
        'FrmAgrement
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(577, 502)
        Me.ControlBox = False
        Me.Controls.Add(Me.BtnAccept)
        Me.Controls.Add(Me.PdfViewer1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "FrmAgrement"
        Me.Text = "الشروط والأحكام وإتفاقية الإستخدام"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PdfViewer1 As DevExpress.XtraPdfViewer.PdfViewer
    Friend WithEvents BtnAccept As DevExpress.XtraEditors.SimpleButton
End Class
