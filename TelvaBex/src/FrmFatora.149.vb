' Enters pasted invoice lines into the open invoice one at a time by driving the form's own
' item-entry fields, so each line goes through the same entry and save routines as manual input.
' For each line, the import loads the item and unit, fills quantity, price, expiry and derived
' totals, and saves. It then confirms the save by comparing the invoice's line count before and
' after. Serial numbers for saved lines are stored on a worker thread. Per-line outcomes and a
' summary message go into the supplied result, and the batch-state field is read back after each
' entry and save call.
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Localization
Imports DevExpress.XtraSplashScreen
Imports MessagingToolkit.QRCode.Codec
Imports Microsoft.SqlServer
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.Web.WebView2.Core
Imports Npgsql

Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.IO.Ports
Imports System.Linq
Imports System.Management
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Forms
Imports System.Windows.Markup
Imports System.Windows.Threading
Imports Telegram.Bot
Imports Telegram.Bot.Args
Imports Telegram.Bot.Types
Imports Telegram.Bot.Types.Enums
Imports Color = System.Drawing.Color
Imports Convert = System.Convert
Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Function ImportPastedLinesCoreAsync(lines As IList(Of SilaInvoicePastedLine), options As SilaInvoiceImportOptions, progress As IProgress(Of String), result As SilaImportSaveResult) As Task
        ' Each line forces this checkbox on, so its starting value is kept here and put back in
        ' Finally.
        Dim skipOnHandWarningOriginal As Boolean = Me.ChSkipAddKmia.Checked
        Dim savedCount As Integer = 0
        Dim failedCount As Integer = 0
        Dim serialFailedCount As Integer = 0
        Dim warningRowsCount As Integer = 0
        Dim savedBeforeRunCount As Long = 0
        ' With no options, a default token is used, which never reports cancellation.
        Dim cancellation As CancellationToken = If(options Is Nothing, New CancellationToken(), options.Cancellation)

        Try
            For lineIndex As Integer = 0 To lines.Count - 1
                Dim line = lines(lineIndex)
                Dim rowError As String

                ' Cancellation is checked only between lines, so a line already started finishes.
                ' Exit Try goes straight to Finally and skips the summary below, so this message
                ' stands.
                If cancellation.IsCancellationRequested Then
                    result.SavedCount = savedCount
                    result.Succeeded = False
                    result.Message = "أُوقف الإدخال بطلبك بعد " & savedCount.ToString(CultureInfo.InvariantCulture) & " سطر؛ الأسطر المدخلة باقية في الفاتورة كمسودة، والباقي لم يدخل."
                    Exit Try
                End If

                progress?.Report("إدخال السطر " & (lineIndex + 1).ToString(CultureInfo.InvariantCulture) & " من " & lines.Count.ToString(CultureInfo.InvariantCulture))
                ' This count is the baseline; a save only counts as real if the count rises past
                ' it.
                savedBeforeRunCount = Await CountSmartImportInvoiceLinesAsync()
                ' A fresh state per line keeps one line's reject message and warnings from leaking
                ' into the next. Missing options become defaults.
                _smartImportBatch = New SmartImportBatchState() With {.Options = If(options, New SilaInvoiceImportOptions())}

                Me.ClearItemDetails(False)
                Me.ChSkipAddKmia.Checked = True

                Await Me.EnterItemCoreAsync(True, line.ItemID, 0, line.UnitID, Nothing)
                rowError = _smartImportBatch.RejectMessage
                ' Even without a reject message, the form must actually show the requested item
                ' and unit, or the line is refused.
                If rowError = "" AndAlso (CType(OBJ.ToDec(Me.ItemID.Text), Long) <> line.ItemID OrElse CType(OBJ.ToDec(Me.UnitID.Text), Long) <> line.UnitID) Then
                    rowError = "تعذر تجهيز الصنف في شاشة الفاتورة."
                End If

                ' A pasted price can only be applied when the price field is editable. Differences
                ' within 0.0005 are ignored, so 10.000 against 10.0004 passes but against 10.001
                ' fails.
                If rowError = "" AndAlso line.UnitPrice IsNot Nothing AndAlso Me.CurrSar.ReadOnly AndAlso Math.Abs(CType(OBJ.ToDec(Me.CurrSar.Text), Decimal) - line.UnitPrice.Value) > 0.0005D Then
                    rowError = "لا تملك صلاحية تغيير السعر."
                End If

                If rowError = "" Then
                    Me.FatoraKmia.Text = OBJ.ToDec(line.Quantity, "0.000")
                    ' A price with at most three decimals is shown as n3, otherwise n6. So 2.5
                    ' shows as 2.500 while 1.234567 keeps six places.
                    If Not line.UnitPrice Is Nothing Then Me.CurrSar.Text = OBJ.ToDec(line.UnitPrice.Value, If(Decimal.Round(line.UnitPrice.Value, 3) = line.UnitPrice.Value, "n3", "n6"))
                    If Not line.ExpiryDate Is Nothing Then Me.SlahiaDate.Text = line.ExpiryDate.Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
                    ' The stored quantity is the unit factor times the entered quantity, e.g. 12 ×
                    ' 3 = 36. The total is quantity × price rounded to three places.
                    Me.Kmia.Text = OBJ.ToDec(Me.UnitKmia.Text) * OBJ.ToDec(Me.FatoraKmia.Text)
                    Me.Sum.Text = OBJ.ToDec(OBJ.ToDec(Me.FatoraKmia.Text) * OBJ.ToDec(Me.CurrSar.Text), "n3")

                    Await Me.SaveItemCoreAsync(True, True, Nothing)
                    rowError = _smartImportBatch.RejectMessage
                    Dim savedAfterSaveCount As Long = Await Me.CountSmartImportInvoiceLinesAsync()
                    ' A save that raised no reject message but added no line is still treated as a
                    ' failure.
                    If rowError = "" AndAlso savedAfterSaveCount <= savedBeforeRunCount Then rowError = "لم يتم حفظ السطر."
                End If

                If rowError <> "" Then
                    ' The form is cleared so a rejected line leaves no partial values for the next
                    ' one.
                    Me.ClearItemDetails(False)
                    result.RowResults.Add(New SilaImportRowResult() With {.ClientKey = line.ClientKey, .Status = SilaImportRowStatus.Failed, .Message = rowError})
                    failedCount += 1
                    Continue For
                End If

                Dim serialError As String = ""
                Dim serialSelectionError As String
                ' Serials are stored only after the line is saved. A serial failure does not undo
                ' the line, which stays Saved, but it is counted separately for the summary.
                If Not line.SerialNumbers Is Nothing AndAlso line.SerialNumbers.Count > 0 Then
                    serialSelectionError = Await SaveSmartImportSerialsAsync(line)
                    serialError = serialSelectionError
                    If serialError <> "" Then
                        serialFailedCount += 1
                    End If
                End If

                savedCount += 1
                Dim rowWarning As String = String.Join(" | ", _smartImportBatch.Warnings)
                If rowWarning <> "" Then warningRowsCount += 1

                ' The row message joins only the non-empty parts, so a clean row gets an empty
                ' message.
                result.RowResults.Add(New SilaImportRowResult() With {.ClientKey = line.ClientKey, .Status = SilaImportRowStatus.Saved, .EntityID = line.ItemID, .Message = String.Join(" | ", {serialError, rowWarning}.Where(Function(t) t <> ""))})
            Next

            result.SavedCount = savedCount
            ' An empty list gives success with zero saved, because nothing failed.
            result.Succeeded = savedCount > 0 OrElse failedCount = 0
            result.Message = "تم إدخال " & savedCount.ToString(CultureInfo.InvariantCulture) & " سطر في الفاتورة كمسودة." &
                If(failedCount > 0, Environment.NewLine & "لم يدخل " & failedCount.ToString(CultureInfo.InvariantCulture) & " سطر؛ السبب أمام كل سطر في «ملاحظات التحقق».", "") &
                If(serialFailedCount > 0, Environment.NewLine & "لم تُحفظ الأرقام التسلسلية في " & serialFailedCount.ToString(CultureInfo.InvariantCulture) & " سطر؛ أكملها من تاب الأرقام التسلسلية (السبب في ملاحظات التحقق).", "") &
                If(warningRowsCount > 0, Environment.NewLine & "على " & warningRowsCount.ToString(CultureInfo.InvariantCulture) & " سطر تنبيه لا يمنع الحفظ (السبب في ملاحظات التحقق).", "")
        Finally
            ' Finally also runs after cancellation or an exception, so the batch state, checkbox
            ' and entry fields are always reset.
            _smartImportBatch = Nothing
            Me.ChSkipAddKmia.Checked = skipOnHandWarningOriginal
            Me.ClearItemDetails(False)
        End Try
    End Function

    Private Async Function SaveSmartImportSerialsAsync(line As SilaInvoicePastedLine) As Task(Of String)
        ' Form values are captured here, on the calling thread, so the background Save works only
        ' on this snapshot.
        Dim data As SmartImportSerialSaveData = SmartImportSerialSaveData.FromCurrentForm(Me, line)

        Dim serialError As String = Await Task.Run(Function() data.Save())
        If serialError <> "" Then Return "السطر محفوظ؛ الأرقام التسلسلية لم تُحفظ: " & serialError

        ' History is written only when every serial was stored.
        SetUserHistory(0, 0, "إضافة رقم تسلسلي", "إضافة الأرقام التسلسلية: [ " & String.Join("، ", data.SerialNumbers.ToArray) & " ]  إلى [ " & LblTitel.Text & " ] رقم: [ " & data.FatoraID & " ]  من اللصق الذكي عند الساعة:  " & Now() & "  ")

        InvalidateSerialSelectionCache(False)
        Return ""
    End Function
    Private Async Function CountSmartImportInvoiceLinesAsync() As Task(Of Long)
        Dim options As SmartImportLineCountOptions = SmartImportLineCountOptions.FromCurrentForm(Me)
        ' An invoice without a positive ID counts as zero lines without any query, so the first
        ' save of a new invoice still raises the count.
        If options.InvoiceID <= 0 Then Return 0

        Return Await Task.Run(
            Function()
                Return options.Count()
            End Function)
    End Function

    ''' <summary>
    ''' As an Async Sub handler, any exception from printing is not returned to the menu that raised
    ''' the click.
    ''' </summary>
    Private Async Sub MarbleSketchClick(sender As Object, e As ItemClickEventArgs) Handles BarMarblePrintSketch.ItemClick
        Await PrintMarbleSketchAsync()
    End Sub

End Class
