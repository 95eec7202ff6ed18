Imports System.Data.Common
Imports DevExpress.XtraSpreadsheet.Menu
Imports ZaldaTor.Core
Imports ZaldaTor.Core.SilaUIModeManager
Imports ZaldaTor.Core.SilaAlertManager
Imports ZaldaTor.Core.SilaApprovalManager
Imports DevExpress.Pdf
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Scrolling
Imports DevExpress.XtraPrintingLinks
Imports DevExpress.XtraBars
Imports DevExpress.DXperience.Demos
Imports System.Numerics
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports Newtonsoft.Json
Imports Telegram.Bot.Types
Imports Telegram.Bot
Imports System.Linq.Expressions
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSplashScreen
Imports DevExpress.Utils.Menu
Imports DevExpress.DataProcessing.InMemoryDataProcessor
Imports DevExpress.Data.XtraReports.Wizard.Views
Imports DevExpress.Spreadsheet
Imports DevExpress.ClipboardSource.SpreadsheetML
Imports DevExpress.XtraRichEdit.Model

Partial Public Class FrmItemJard
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Rebuilds the FatoraGridNote text from GridView1's footer totals: quantity totals come from
    ''' the KmiaPay and KmiaShra column summaries, value totals come from SumAjezValueItem and
    ''' SumZyadaValueItem, and the two differences are derived from them.
    ''' </summary>
    Private Sub UpdateFatoraGridNote()
        Try
            ' With no data source or no rows, the note is cleared and nothing is computed.
            If GridControl1.DataSource Is Nothing OrElse GridView1.RowCount = 0 Then FatoraGridNote.Text = "" : Exit Sub

            ' تحديث الإجمالي
            GridView1.UpdateTotalSummary()

            ' Each total starts at zero, so a missing or DBNull summary counts as zero instead of
            ' raising an error.
            Dim SumQadimLocalDivDefault As Decimal = 0
            Dim SumJardLocalDivDefault As Decimal = 0
            Dim SumAjezValue As Decimal = 0
            Dim SumZyadaValue As Decimal = 0

            Dim SumItemAjezVal As Object = Nothing
            Dim SumItemZyadaVal As Object = Nothing

            ' Only the column's first summary item is read; a column with no summary leaves the
            ' deficit quantity at zero.
            If (GridView1.Columns.Item("KmiaPay").Summary.Count > 0) Then SumItemAjezVal = GridView1.Columns.Item("KmiaPay").Summary(0).SummaryValue
            ' The KmiaPay total is the figure the note shows as the deficit quantity.
            If (SumItemAjezVal IsNot Nothing AndAlso IsDBNull(SumItemAjezVal) = False) Then SumQadimLocalDivDefault = Convert.ToDecimal(SumItemAjezVal)

            ' The KmiaShra total is the figure the note shows as the surplus quantity.
            If (GridView1.Columns.Item("KmiaShra").Summary.Count > 0) Then SumItemZyadaVal = GridView1.Columns.Item("KmiaShra").Summary(0).SummaryValue
            If (SumItemZyadaVal IsNot Nothing AndAlso IsDBNull(SumItemZyadaVal) = False) Then SumJardLocalDivDefault = Convert.ToDecimal(SumItemZyadaVal)

            ' استخدام القيم المحسوبة في الشبكة
            If SumAjezValueItem IsNot Nothing AndAlso SumAjezValueItem.SummaryValue IsNot Nothing AndAlso IsDBNull(SumAjezValueItem.SummaryValue) = False Then
                SumAjezValue = Convert.ToDecimal(SumAjezValueItem.SummaryValue)
            End If

            ' The same Nothing and DBNull guard applies to the surplus value item.
            If SumZyadaValueItem IsNot Nothing AndAlso SumZyadaValueItem.SummaryValue IsNot Nothing AndAlso IsDBNull(SumZyadaValueItem.SummaryValue) = False Then
                SumZyadaValue = Convert.ToDecimal(SumZyadaValueItem.SummaryValue)
            End If

            ' الفرق الصافي = الزيادة - العجز
            Dim SumDiffQ As Decimal = SumJardLocalDivDefault - SumQadimLocalDivDefault
            ' Both differences are surplus minus deficit; for example, a KmiaShra total of 10 and
            ' a KmiaPay total of 4 give a quantity difference of 6, and a negative result means
            ' the deficit is larger.
            Dim SumDiffV As Decimal = SumZyadaValue - SumAjezValue

            ' عرض الملخص
            FatoraGridNote.Text = "مجموع كمية العـجـز: " & Format(SumQadimLocalDivDefault, "n3") & "  -  قيمة العـجـز: " & Format(SumAjezValue, "n3") & "   |   مجموع كمية الزيـادة: " & Format(SumJardLocalDivDefault, "n3") & "  -  قيمة الزيـادة: " & Format(SumZyadaValue, "n3") &
                Environment.NewLine & Environment.NewLine & "فرق الكمية: " & Format(SumDiffQ, "n3") & "  -  فرق القيمة: " & Format(SumDiffV, "n3")

        Catch ex As Exception
            ' Any failure while reading or converting a summary clears the note rather than
            ' showing partial totals.
            FatoraGridNote.Text = ""
        End Try
    End Sub
End Class
