' Prints the lab wait-list grid under a header built from the current filter controls, and opens
' the scanner dialog in one of two modes. When serviceLabEnabled is set, printing does nothing and
' the scanner is configured with the service-lab context and read-only flag. After that dialog
' closes, the service lab reloads only if serviceLabDirty is not set. Otherwise the scanner
' receives a value taken from the patient number field. Printing writes a user-history entry after
' the link is handed to the report viewer.
Imports DevExpress.LookAndFeel
Imports DevExpress.Pdf.CMaps
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPdfViewer.Model
Imports DevExpress.XtraSpreadsheet.Commands.Internal
Imports DevExpress.XtraSplashScreen
Imports DinkToPdf
Imports DinkToPdf.Contracts
Imports DocumentFormat.OpenXml.EMMA
Imports Renci.SshNet.Messages
Imports System.Numerics
Imports System.Web.UI.WebControls
Imports Bunifu.Framework.Lib
Imports Bunifu.UI.WinForms.BunifuButton
Imports DevExpress.Drawing.Printing
Imports DevExpress.Pdf.Native.BouncyCastle.Math
Imports DevExpress.Utils.Frames
Imports DevExpress.Utils.Extensions
Imports DevExpress.DXperience.Demos
Imports DevExpress.CodeParser
Imports DevExpress.Data.Internal
Imports System.ComponentModel.Composition.Primitives
Imports DevExpress.Utils.Css
Imports System.Management
Imports DevExpress.Office.History
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ToolBar
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports SkiaSharp
Imports QRCoder
Imports System.Drawing.Imaging
Imports ZaldaTor.Core.Models.Assets
Imports DevExpress.Charts.Model
Imports DevExpress.CodeParser.Diagnostics
Imports ZaldaTor.Core.Brokers
Imports DocumentFormat.OpenXml.Wordprocessing
Imports CalbeRo
Imports System.Security.Policy
Imports DevExpress.XtraPdfViewer
Imports DevExpress.PivotGrid
Imports DevExpress.XtraPivotGrid.ConditionalFormatting
Imports DevExpress.XtraCharts
Imports ZaldaTor.Core.Models
Imports ZaldaTor.Core
Imports Telegram.Bot.Types
Imports DevExpress.Utils.DPI
Imports Renci.SshNet.Security
Imports DevExpress.ClipboardSource.SpreadsheetML
Imports PrivaFen
Imports DevExpress.XtraPrinting

Partial Public Class FrmLabResult
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Fills the print header with the title, the user caption and the current time, then adds one
    ''' filter line per active filter; blank or unset controls add no line.
    ''' </summary>
    Private Function BuildWaitListPrintFrame() As VelratoReportFrameInfo
        Dim frame As New VelratoReportFrameInfo() With {
            .Title = "قائمة انتظار المعمل",
            .PrintedBy = Convert.ToString(UserCaption),
            .PrintedAt = Now
        }

        If EiadaName.Text.Trim().Length > 0 Then
            frame.FilterLines.Add("العيادة: " & EiadaName.Text.Trim())
        End If
        If DocName.Text.Trim().Length > 0 Then
            frame.FilterLines.Add("الطبيب: " & DocName.Text.Trim())
        End If
        ' Nothing and DBNull both mean no date was chosen; a chosen date prints as year-month-day.
        If SaveDate.EditValue IsNot Nothing AndAlso Not IsDBNull(SaveDate.EditValue) Then
            frame.FilterLines.Add("التاريخ: " & Format(CDate(SaveDate.EditValue), "yyyy-MM-dd"))
        End If
        ' Index 0 counts as no period selected, so only an index above zero adds a line.
        If VisitFatra.SelectedIndex > 0 Then
            frame.FilterLines.Add("الفترة: " & VisitFatra.Text.Trim())
        End If
        ' A view line is added only when exactly one of the two toggles is on; both on or both off
        ' add nothing.
        If ch_show_wait_list.IsOn AndAlso Not ch_show_lab_don_list.IsOn Then
            frame.FilterLines.Add("العرض: التحاليل المعلقة")
        ElseIf ch_show_lab_don_list.IsOn AndAlso Not ch_show_wait_list.IsOn Then
            frame.FilterLines.Add("العرض: التحاليل المدخلة")
        End If

        Return frame
    End Function

    Private Sub BtnPrint_wait_list_Click(sender As Object, e As EventArgs) Handles BtnPrint_wait_list.Click
        ' In service-lab mode this button prints nothing.
        If serviceLabEnabled Then
            Return
        End If

        Dim ps As New DevExpress.XtraPrinting.PrintingSystem()
        Dim link As New DevExpress.XtraPrinting.PrintableComponentLink(ps)
        ps.Links.Add(link)
        link.Component = GridControl1 ' فقط الجريد

        SilaGridPrint.PrepareRightToLeft(link)
        ' The link is laid out right to left to match the Arabic title and filter lines.
        link.RightToLeftLayout = True
        VelratoReportFrame.Apply(link, BuildWaitListPrintFrame())

        ps.ExportOptions.PrintPreview.DefaultFileName = "قائمة انتظار المعمل"
        SilaGridPrint.ShowInReportViewer(link, "قائمة انتظار المعمل")

        SetUserHistory(0, 0, "طباعة قائمة انتظار المعمل", "طباعة قائمة انتظار المعمل عند الساعة: " & Now & " ")
    End Sub

    Private Sub btn_scan_Click(sender As Object, e As EventArgs) Handles btn_scan.Click
        If serviceLabEnabled Then
            Try
                Using frm As New FrmScanner()
                    frm.ConfigureService(serviceLabContext, serviceLabReadOnly)
                    frm.ShowDialog(Me)
                End Using

                ' When serviceLabDirty is set the reload is skipped, so pending edits in the form
                ' are not replaced by freshly loaded data.
                If Not serviceLabDirty Then
                    LoadServiceLab()
                End If
            Catch ex As Exception
                ' A failure in the scanner dialog or the reload is shown with exclamation
                ' severity, and the method returns as it does on success.
                FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.",
                ex,
                "FrmLabResult.btn_scan_Click",
                Me,
                ex.Message,
                MessageBoxIcon.Exclamation,
                "")
            End Try

            Return
        End If

        Dim TempBool As Boolean = OBJ.ToDec(SickNo.Text, Nothing)
        ' On this path the scanner is shown modally and disposed explicitly after it closes,
        ' instead of through a Using block.
        Dim FrmScanner As New FrmScanner With {.TempSickNo = TempBool}
        FrmScanner.ShowDialog(Me)
        FrmScanner.Dispose()
    End Sub
End Class
