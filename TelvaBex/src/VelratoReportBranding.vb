' Adds or repairs a single branding label in an XtraReport's page footer and reports whether the
' report was changed. EnsurePageFooter gathers every label that already carries the footer text,
' the brand name, or an older identity text under the name "XrLabel3". It keeps one of them,
' deletes the others and moves the survivor into the page footer band, creating that band if the
' report has none. Prepare adds a page-size check and catches exceptions around that work;
' ApplyFooter calls it directly.
Option Strict On
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports DevExpress.Drawing
Imports DevExpress.XtraReports.UI
Imports Microsoft.VisualBasic.CompilerServices

Public Module VelratoReportBranding

    ''' <summary>
    ''' Name given to the label created here, and one of the ways an existing brand label is found
    ''' again on later runs, so repeated calls reuse it instead of stacking new labels.
    ''' </summary>
    Public Const BrandLabelName As String = "LblVelratoBrand"

    ''' <summary>
    ''' Unlike Prepare, this skips the IsBrandable page-size check, discards the changed flag and
    ''' lets exceptions from EnsurePageFooter reach the caller.
    ''' </summary>
    Public Sub ApplyFooter(report As XtraReport)
        If report Is Nothing Then Return
        EnsurePageFooter(report)
    End Sub

    ''' <summary>
    ''' Returns True when any band or label was added, removed, moved or re-texted, and False when
    ''' the report was already in the target state or the footer text is blank.
    ''' </summary>
    Private Function EnsurePageFooter(report As XtraReport) As Boolean
        ' A blank or whitespace-only footer text ends the method before the report is touched.
        Dim footerText As String = Convert.ToString(SystemTypeText2).Trim()
        If footerText.Length = 0 Then Return False

        Dim changed As Boolean
        Dim labels As New List(Of XRLabel)()
        Dim footerControl As XRControl
        Dim reportLabel As XRLabel

        ' Each label that matches any of the three tests is treated as the same brand label, so
        ' older copies are found again whatever they are named.
        For Each reportLabel In report.AllControls(Of XRLabel)()
            If String.Equals(reportLabel.Text.Trim(), footerText, StringComparison.Ordinal) OrElse
               String.Equals(reportLabel.Name, BrandLabelName, StringComparison.Ordinal) OrElse
               (String.Equals(reportLabel.Name, "XrLabel3", StringComparison.Ordinal) AndAlso IsLegacyVelratoIdentity(reportLabel.Text)) Then
                labels.Add(reportLabel)
            End If
        Next

        ' Layout sizes are written in hundredths of an inch; in TenthsOfAMillimeter reports they
        ' are multiplied by 2.54, so the 16-unit label becomes 40.64 units tall.
        Dim scale As Single = If(report.ReportUnit = ReportUnit.TenthsOfAMillimeter, 2.54F, 1.0F)
        Dim labelHeight As Single = 16.0F * scale
        Dim footerBand = TryCast(report.Bands(BandKind.PageFooter), PageFooterBand)
        If footerBand Is Nothing Then
            footerBand = New PageFooterBand With {
                .Name = "PageFooter"
            }
            ' New band is the label height plus two units of margin, for example 45.72 tenths of a
            ' millimetre.
            footerBand.HeightF = labelHeight + 2.0F * scale
            report.Bands.Add(footerBand)
            changed = True
        End If

        ' Prefers a candidate that already sits in the footer band so it stays in place; otherwise
        ' the first one found is moved there.
        Dim brand As XRLabel = Nothing
        For Each item In labels
            If item.Band Is footerBand Then
                brand = item
                Exit For
            End If
        Next
        If brand Is Nothing AndAlso labels.Count > 0 Then brand = labels(0)

        ' Every other candidate is detached from its parent so only one brand label remains in the
        ' report.
        For Each item In labels
            If item IsNot brand Then
                If item.Parent IsNot Nothing Then item.Parent.Controls.Remove(item)
                changed = True
            End If
        Next

        If brand Is Nothing Then
            brand = New XRLabel With {
                .Name = BrandLabelName
            }
            brand.Font = New DXFont("Segoe UI", 8.0F)
            brand.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
            ' The padding DPI (254 or 100) follows the report unit, so the 2-unit left and right
            ' padding keeps the same physical size in either unit.
            brand.Padding = New DevExpress.XtraPrinting.PaddingInfo(2, 2, 0, 0, If(scale > 1.0F, 254.0F, 100.0F))
            changed = True
        End If

        If Not String.Equals(brand.Text, footerText, StringComparison.Ordinal) Then
            ' Bindings are cleared first so an expression cannot replace the fixed footer text
            ' when the report is built.
            brand.ExpressionBindings.Clear()
            brand.Text = footerText
            changed = True
        End If

        ' Only runs when the kept label is outside the footer band; it is then stacked under the
        ' lowest control already in the band.
        If brand.Band IsNot footerBand Then
            Dim existingTop As Single
            For Each footerControl In footerBand.Controls
                existingTop = Math.Max(existingTop, footerControl.TopF + footerControl.HeightF)
            Next

            If brand.Parent IsNot Nothing Then brand.Parent.Controls.Remove(brand)
            brand.CanGrow = False
            brand.WordWrap = False
            ' If the band has a control ending at 30, the label's top is 30 + 2 × scale; in an
            ' empty band it starts at 0.
            brand.LocationFloat = New DevExpress.Utils.PointFloat(0.0F, If(existingTop > 0.0F, existingTop + 2.0F * scale, 0.0F))
            Dim availableWidth As Single = report.PageWidth - report.Margins.Left - report.Margins.Right
            ' Width is the printable page width, but never less than 200 units times the scale.
            brand.SizeF = New SizeF(Math.Max(200.0F * scale, availableWidth), labelHeight)
            footerBand.Controls.Add(brand)
            ' The band grows when needed so the label is not clipped, and never shrinks.
            footerBand.HeightF = Math.Max(footerBand.HeightF, brand.TopF + brand.HeightF)
            changed = True
        End If

        Return changed
    End Function

    ''' <summary>
    ''' Decomposes the text to FormD and drops non-spacing marks and U+0640, so diacritics or
    ''' stretched letters don't block the match against the fixed Arabic phrases.
    ''' </summary>
    Private Function IsLegacyVelratoIdentity(value As String) As Boolean
        Dim normalized As New System.Text.StringBuilder()
        For Each ch As Char In If(value Is Nothing, "", value).Normalize(System.Text.NormalizationForm.FormD)
            If ch <> ChrW(&H640) AndAlso System.Globalization.CharUnicodeInfo.GetUnicodeCategory(ch) <> System.Globalization.UnicodeCategory.NonSpacingMark Then normalized.Append(ch)
        Next
        Dim plainText As String = normalized.ToString()
        Return plainText.Contains("سيلا") AndAlso (plainText.Contains("لإدارة الحسابات") OrElse plainText.Contains("لادارة الحسابات") OrElse plainText.Contains("تكنولوجيا"))
    End Function

    ''' <summary>
    ''' Never throws: a null report, a page under the size limit or any exception gives False, and
    ''' an exception is also written to the trace as a warning.
    ''' </summary>
    Public Function Prepare(report As XtraReport) As Boolean
        Try
            If report Is Nothing OrElse Not IsBrandable(report) Then Return False

            Return EnsurePageFooter(report)
        Catch ex As Exception
            Trace.TraceWarning("Velrato report brand footer: " & ex.GetType().Name & " " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Converts page size to millimetres (0.1 per tenth of a millimetre, 0.254 per hundredth of an
    ''' inch). A4 at 827 hundredths wide gives about 210 mm and passes; both sides must be at least
    ''' 140 mm, so A6 at 105 mm fails.
    ''' </summary>
    Friend Function IsBrandable(report As XtraReport) As Boolean
        Dim millimeters As Double = If(report.ReportUnit = ReportUnit.TenthsOfAMillimeter, 0.1, 0.254)
        Return report.PageWidth * millimeters >= 140 AndAlso report.PageHeight * millimeters >= 140
    End Function

End Module
