''' <summary>
''' Adds a hidden string parameter and a right-to-left, auto-growing label bound to it below the
''' report header's existing content, but only on the first call, since the label field acts as a
''' once-only flag. Every call then stores the scope text in that parameter and restyles the title
''' label and four table cells so long text wraps and grows.
''' </summary>
Public Class RptMezanAlmoraja

    Private _snapshotScopeLabel As DevExpress.XtraReports.UI.XRLabel

    Friend Sub ApplySnapshotPresentation(scopeText As String)
        If _snapshotScopeLabel Is Nothing Then
            Dim snapshotScopeParameter As New DevExpress.XtraReports.Parameters.Parameter() With {
                .Name = "SnapshotScope",
                .Description = "نطاق ميزان المراجعة",
                .Type = GetType(String),
                .Visible = False
            }
            Me.Parameters.Add(snapshotScopeParameter)

            ' The label starts at the header's current height, below its existing controls; e.g. a
            ' 100-unit header puts it at Y 100, then grows to 100 + 48 + 8 = 156.
            Dim insertY As Single = Me.ReportHeader.HeightF
            _snapshotScopeLabel = New DevExpress.XtraReports.UI.XRLabel() With {
                .Name = "LblTrialBalanceSnapshotScope",
                .LocationFloat = New DevExpress.Utils.PointFloat(0.0F, insertY),
                .SizeF = New System.Drawing.SizeF(Me.PageWidth - Me.Margins.Left - Me.Margins.Right, 48.0F),
                .Font = New DevExpress.Drawing.DXFont("Segoe UI", 9.0F),
                .ForeColor = System.Drawing.Color.FromArgb(31, 70, 80),
                .BackColor = System.Drawing.Color.FromArgb(241, 246, 247),
                .Padding = New DevExpress.XtraPrinting.PaddingInfo(8, 8, 5, 5, 100.0F),
                .TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft,
                .Multiline = True,
                .WordWrap = True,
                .CanGrow = True,
                .RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
            }
            ' Text is read from the parameter at print time, so values set on later calls appear
            ' without touching the label.
            _snapshotScopeLabel.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "?SnapshotScope"))
            Me.ReportHeader.Controls.Add(_snapshotScopeLabel)
            Me.ReportHeader.HeightF = insertY + _snapshotScopeLabel.HeightF + 8.0F
        End If

        ' A Nothing scope is stored as an empty string.
        Me.Parameters("SnapshotScope").Value = If(scopeText, String.Empty)

        XrLabel1.Font = New DevExpress.Drawing.DXFont("Segoe UI", 16.0F, DevExpress.Drawing.DXFontStyle.Bold)
        XrLabel1.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        XrLabel1.CanGrow = True
        XrLabel1.WordWrap = True

        For Each cell In New DevExpress.XtraReports.UI.XRTableCell() {XrTableCell4, XrTableCell5, XrTableCell28, XrTableCell29}
            cell.CanGrow = True
            cell.WordWrap = True
            cell.Multiline = True
        Next
    End Sub

End Class
