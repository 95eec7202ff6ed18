<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmReportFieldGuide
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents Guide As UcReportFieldGuide

    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Guide = New UcReportFieldGuide()
        SuspendLayout()
        '
        'Guide
        '
        Guide.Name = "Guide"
        Guide.Dock = System.Windows.Forms.DockStyle.Fill
        Guide.Mode = UcReportFieldGuide.GuideMode.Standalone
        '
        'FrmReportFieldGuide
        '
        Font = New System.Drawing.Font("Segoe UI", 9.0!)
        AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        ClientSize = New System.Drawing.Size(860, 680)
        MinimumSize = New System.Drawing.Size(440, 560)
        Controls.Add(Guide)
        IconOptions.Image = My.Resources.OS_png
        Name = "FrmReportFieldGuide"
        RightToLeft = System.Windows.Forms.RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Tag = "الطباعة"
        Text = "الطباعة | دليل حقول الطباعة"
        ResumeLayout(False)

    End Sub

End Class
