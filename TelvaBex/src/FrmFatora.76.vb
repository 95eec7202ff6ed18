' Holds the nested helper types of the invoice form and the flow that edits a marble line's
' length, width or piece count from the grid. DispatchMarbleBaseDimension hands the edit to
' RunTrackedUserItemEntryAsync, which runs UpdateMarbleBaseDimensionAsync. That method loads the
' line's marble group on a background thread, applies the new size, validates and confirms it,
' optionally pins the operation quantities, saves, then refreshes and logs. After every await it
' compares _shortcutDocumentVersion with the value captured at the start and checks IsDisposed, so
' a document switch or a closed form abandons the edit. The company guard is invoked again after
' each service call.
Imports System.Globalization
Imports System.Text.Json
Imports TelvaBex.Accounting
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraWizard
Imports DevExpress.Utils.Extensions
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports System.Drawing.Printing
Imports DevExpress.Utils.Menu
Imports System.Runtime.CompilerServices
Imports DevExpress.Pdf
Imports DevExpress.XtraEditors.Filtering
Imports DevExpress.XtraPrintingLinks
Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.XtraEditors.Repository
Imports System.Management
Imports DevExpress.XtraPrinting.Native
Imports System.Data.SqlTypes
Imports SpreadsheetCommandId = DevExpress.XtraSpreadsheet.Commands.SpreadsheetCommandId

Partial Public Class FrmFatora
    Inherits XtraForm

    Partial Private NotInheritable Class FatoraProgrammaticUpdateScope
        Implements IDisposable

        ''' <summary>
        ''' Repeated calls do nothing after the first because of the Disposed flag. The call
        ''' restores the owner's SkipEvent to the value saved in OldSkipEvent and disposes
        ''' StatusLoading when one was created.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If Disposed Then Exit Sub
            Disposed = True
            ' The depth counter is only decremented while positive, so it cannot drop below zero.
            If Owner.ProgrammaticUpdateDepth > 0 Then Owner.ProgrammaticUpdateDepth -= 1
            Owner.SkipEvent = OldSkipEvent
            If StatusLoading IsNot Nothing Then StatusLoading.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' Plain field bag with no behaviour of its own: a connection string plus the document and tree
    ''' identifiers it carries.
    ''' </summary>
    Friend Class FatoraJournalContext
        Public ConnectionString As String
        Public FatoraID As Long
        Public DocumentType As Long
        Public DocumentVersion As Long
        Public RequestVersion As Long
        Public TreeID As Long
        Public CurrID As Long
    End Class

    ''' <summary>
    ''' Mutable holder for the values gathered before printing. It is filled by callers and has no
    ''' logic.
    ''' </summary>
    Private NotInheritable Class InvoicePrintReadContext
        Public Journal As FatoraJournalContext
        Public Actor As Long
        Public ScopeIdentity As String
        Public BaseType As Long
        Public SavedHeaderRow As DataRow
        Public BalanceOmitted As Boolean
        Public BalanceResult As SilaScopedAccountBalanceResult
        Public WorkBranchID As Long
        Public SalePricesAllowed As Boolean
        Public NumberFormats As VelratoNumberFormat.Snapshot
        ''' <summary>
        ''' Both tables are ConditionalWeakTable keyed by XtraReport, so the per-report state
        ''' attached here does not keep a report alive once it is released.
        ''' </summary>
        Public ReadOnly NumberOutputs As New ConditionalWeakTable(Of XtraReport, VelratoNumberDisplayHooks.OutputContext)
        Public ReadOnly PriceSuppressedOutputs As New ConditionalWeakTable(Of XtraReport, Object)
    End Class

    ''' <summary>
    ''' Accumulates the outcome of one cashier print run: receipt flags, ticket success and a set of
    ''' failed papers.
    ''' </summary>
    Private NotInheritable Class CashierPrintBatch
        ''' <summary>
        ''' An ordinal set, so the same paper and printer text is reported once however many times
        ''' it fails.
        ''' </summary>
        Private ReadOnly _otherFailures As New HashSet(Of String)(StringComparer.Ordinal)
        Private _printers As List(Of String)

        Public ReceiptFailure As String = ""
        Public ReceiptAttempted As Boolean
        Public ReceiptSucceeded As Boolean
        Public TicketSucceeded As Boolean

        ''' <summary>
        ''' The installed printer list is fetched on the first call and cached for the batch, so
        ''' later resolutions reuse it.
        ''' </summary>
        Public Function Resolve(printer As String, Optional defaultPrinter As String = Nothing) As String
            If _printers Is Nothing Then
                _printers = VelratoPrinterResolver.InstalledPrinters()
            End If
            Return VelratoPrinterResolver.Resolve(printer, _printers, defaultPrinter)
        End Function

        ''' <summary>
        ''' With a printer name the entry becomes, for example, Kitchen ("P1"). A null or blank
        ''' printer stores the paper name alone.
        ''' </summary>
        Public Sub AddTicketFailure(paper As String, Optional printer As String = Nothing)
            If String.IsNullOrWhiteSpace(printer) Then
                _otherFailures.Add(paper)
            Else
                _otherFailures.Add(paper & " (""" & printer & """)")
            End If
        End Sub

        ''' <summary>
        ''' Empty when nothing failed. Otherwise all failures are joined with an Arabic comma into
        ''' one message that asks the user to check the printers.
        ''' </summary>
        Public ReadOnly Property OtherFailure As String
            Get
                If _otherFailures.Count = 0 Then Return ""
                Return "لم تُطبع: " & String.Join("، ", _otherFailures) & ". راجع الطابعات."
            End Get
        End Property
    End Class

    Private Class InvoiceClearRowSnapshot
        Public Property IDNumber As Long
        Public Property ItemID As Long
        Public Property ItemName As String
        Public Property CarIDNo As String
        Public Property CysarexBarcodeID As String
    End Class

    Private Class InvoicePriceRatioRowSnapshot
        Public Property IDNumber As Long
        Public Property NewCurrSar As Decimal
        Public Property UnitFactor As Decimal
        Public Property ItemOnPay As Boolean
        Public Property ItemID As Long
        Public Property ItemName As String
        Public Property OldSar As Decimal
    End Class

    Private NotInheritable Class InvoiceQuantityCommandSnapshot
        Public Company As String
        Public InvoiceID As Long
        Public SheetID As Integer
        Public RowID As Long
        Public ItemID As Long
        Public UnitID As Long
        Public UnitFactor As Decimal
        Public OldQuantity As Decimal
        Public NewQuantity As Decimal
        Public ItemName As String
        Public DocumentTitle As String
    End Class

    Private NotInheritable Class ProformaRow
        Public Del As Long
        Public Wait As Long
        Public Note As String = String.Empty
        Public OrderPathID As Long
    End Class

    ''' <summary>
    ''' Warnings is read-only as a property, but the list it returns can still be added to.
    ''' </summary>
    Private NotInheritable Class SmartImportBatchState
        Public Property Options As New SilaInvoiceImportOptions
        Public Property RejectMessage As String = ""
        Public ReadOnly Property Warnings As New List(Of String)
    End Class

    ''' <summary>
    ''' Async Sub with no return task. It passes a lambda that creates the update task, so the
    ''' update starts only when RunTrackedUserItemEntryAsync invokes it.
    ''' </summary>
    Private Async Sub DispatchMarbleBaseDimension(
            lineID As Long,
            fieldName As String,
            newValue As Decimal,
            itemID As Long,
            itemName As String,
            caption As String,
            oldText As String)
        Await RunTrackedUserItemEntryAsync(
            Function()
                Return UpdateMarbleBaseDimensionAsync(
                    lineID,
                    fieldName,
                    newValue,
                    itemID,
                    itemName,
                    caption,
                    oldText)
            End Function)
    End Sub

    Private Async Function UpdateMarbleBaseDimensionAsync(
            lineID As Long,
            fieldName As String,
            newValue As Decimal,
            Optional itemID As Long = 0,
            Optional itemName As String = "",
            Optional caption As String = "",
            Optional oldText As String = "") As Task
        ' Editing is refused while DonDocumentLable is shown, or for a saved invoice (FatoraID
        ' above 0) whose DocumentWait is not 1.
        If DonDocumentLable.Visible OrElse (OBJ.ToDec(FatoraID.Text, Nothing) > 0 AndAlso OBJ.ToDec(DocumentWait.Text, Nothing) <> 1) Then
            NotifyLockedEditAttempt()
            Exit Function
        End If

        Dim connectionString = OBJ.SQLconn.ConnectionString
        Dim actor = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        Dim scopeIdentity = VelratoWorkspaceAuthorizationService.CurrentScopeIdentity()
        Dim invoiceID = CLng(OBJ.ToDec(FatoraID.Text, Nothing))
        Dim documentType = CLng(DocumentType_Sheet)
        ' The document version is captured here so that each later await can detect whether
        ' another document was loaded meanwhile.
        Dim openVersion = _shortcutDocumentVersion
        Dim companyGuard As Action = MarbleCompanyGuard(connectionString, actor, scopeIdentity)
        Dim service As New SilaMarbleFactoryService(connectionString, actor, companyGuard)
        Try
            ' These early exits sit inside the Try, after the guard and service are built. Unsaved
            ' invoices, non-positive line IDs and values rejected by IsMarbleDimensionNumber end
            ' silently.
            If invoiceID <= 0 OrElse lineID <= 0 OrElse Not IsMarbleDimensionNumber(fieldName, newValue) Then Exit Function
            If Not Await WaitPendingInvoicePostingAsync("تعديل مقاس الرخام") Then Exit Function
            companyGuard()
            ' The load runs on the thread pool. companyGuard is invoked before and after it, so a
            ' scope change during the wait stops the edit.
            Dim group = Await Task.Run(Function() service.LoadGroupForLine(invoiceID, documentType, lineID))
            companyGuard()
            If openVersion <> _shortcutDocumentVersion OrElse IsDisposed Then Exit Function
            ' Inline editing applies only when the group's material line is this very line and
            ' both stored dimensions are positive. Every other case is sent to the marble details
            ' dialog.
            If group Is Nothing OrElse group.MaterialLineID Is Nothing OrElse group.MaterialLineID.Value <> lineID OrElse group.LengthCm <= 0 OrElse group.WidthCm <= 0 Then
                XtraMessageBox.Show(Me, "عدّل المقاسات من «تفاصيل الرخام».", "تفاصيل الرخام", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Function
            End If
            ' The old geometry is taken before any change so that pinned quantities can be
            ' computed from the pre-edit size.
            Dim oldGeometry = MarbleGeometryOf(group, group.LengthCm, group.WidthCm, group.PieceCount)
            Dim lengthCm = group.LengthCm
            Dim widthCm = group.WidthCm
            Dim pieceCount = group.PieceCount
            ' Altol sets the length and Alard the width. Both are entered in metres and stored in
            ' centimetres, for example 2.5 becomes 250. Any other field name sets the piece count
            ' unchanged.
            If String.Equals(fieldName, "Altol", StringComparison.Ordinal) Then
                lengthCm = newValue * 100
            ElseIf String.Equals(fieldName, "Alard", StringComparison.Ordinal) Then
                widthCm = newValue * 100
            Else
                pieceCount = newValue
            End If
            ' An edit that changes nothing ends here without saving or logging.
            If lengthCm = group.LengthCm AndAlso widthCm = group.WidthCm AndAlso pieceCount = group.PieceCount Then Exit Function

            Dim newGeometry = MarbleGeometryOf(group, lengthCm, widthCm, pieceCount)
            Try
                ' Validation signals bad dimensions by ArgumentException, whose message is shown
                ' to the user as is.
                VelratoMarbleMath.ValidateGroupDimensions(newGeometry)
            Catch invalidDimensions As ArgumentException
                XtraMessageBox.Show(Me, invalidDimensions.Message, "تفاصيل الرخام", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Function
            End Try

            If String.Equals(fieldName, "Altol", StringComparison.Ordinal) OrElse String.Equals(fieldName, "Alard", StringComparison.Ordinal) Then
                ' A metre value above 10 (over 1000 cm) asks for confirmation and shows the
                ' resulting area. Declining, or a version change or disposal during the prompt,
                ' ends the edit.
                If newValue > 10 Then
                    Dim area = VelratoMarbleMath.Area(lengthCm, widthCm, pieceCount)
                    Dim answer = XtraMessageBox.Show(
                        Me,
                        "المساحة الجديدة " & area.ToString("0.###", CultureInfo.InvariantCulture) & " م². هل المقاس صحيح؟",
                        "تفاصيل الرخام",
                        MessageBoxButtons.YesNo,
                        MessageBoxIcon.Question)
                    If answer <> DialogResult.Yes OrElse openVersion <> _shortcutDocumentVersion OrElse IsDisposed Then Exit Function
                End If
            End If

            ' Only operations priced by a sales unit or a wage unit depend on the size, so only
            ' they trigger the recalculation question.
            Dim salesOperations = group.Operations.Where(Function(operation) operation.SalesUnit <> SilaMarbleUnit.None).ToList()
            Dim wageOperations = group.Operations.Where(Function(operation) operation.WageUnit <> SilaMarbleUnit.None).ToList()
            If salesOperations.Count > 0 OrElse wageOperations.Count > 0 Then
                Dim recalculateOperations = XtraMessageBox.Show(Me, "تغيّر مقاس البند. هل تريد تعديل مصنعياته على المقاس الجديد؟", "تفاصيل الرخام", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
                If openVersion <> _shortcutDocumentVersion OrElse IsDisposed Then Exit Function
                ' When the user keeps the old charges, each operation's manual quantity is set
                ' from the old geometry. Sales are rounded to 3 decimals and wages to 6, away from
                ' zero.
                If Not recalculateOperations Then
                    For Each operation In salesOperations
                        operation.ManualSalesQuantity = Decimal.Round(VelratoMarbleMath.Quantity(operation.SalesUnit, oldGeometry, operation.Edges),
                                                                       3,
                                                                       MidpointRounding.AwayFromZero)
                    Next
                    For Each operation In wageOperations
                        operation.ManualWageQuantity = Decimal.Round(VelratoMarbleMath.Quantity(operation.WageUnit, oldGeometry, operation.Edges),
                                                                      6,
                                                                      MidpointRounding.AwayFromZero)
                    Next
                End If
            End If
            ' The group is mutated only after every prompt passed, so all earlier exits leave the
            ' loaded object as it was.
            group.LengthCm = lengthCm
            group.WidthCm = widthCm
            group.PieceCount = pieceCount

            ' The save runs off the UI thread. The version and disposal check after it stops the
            ' refresh on a form that moved on.
            Await Task.Run(Function() service.SaveGroup(group))
            companyGuard()
            If openVersion <> _shortcutDocumentVersion OrElse IsDisposed Then Exit Function
            ' After saving, the grid is reloaded in full, EditTblFatoraCoreAsync is awaited, and
            ' then the item ratio is reapplied for the edited item.
            is_Dirty = True
            FillGrid("", -1, False, FatoraGridRefreshMode.Full)
            Await EditTblFatoraCoreAsync(True, 1, True)

            Await ApplyItemNisbaToFatoraAsync(True, itemID, itemName)

            Dim fieldCaption = If(String.IsNullOrEmpty(caption), fieldName, caption)
            ' The history entry records the field caption, falling back to the raw field name,
            ' along with the item, document title, invoice number, old text and new value.
            Dim logStr = "تعديل " & fieldCaption & " للصنف:  [ " & itemID & " - " & itemName & " ]  في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text, Nothing) & " ]  من: [ " & oldText & " ] إلى: [ " & newValue & " ]  عند الساعة: " & Now & " "
            TelvaBexModule.SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text, Nothing), "تعديل أبعاد الصنف", logStr)
        Catch concurrencyError As DBConcurrencyException
            If Not IsDisposed Then
                XtraMessageBox.Show(Me, concurrencyError.Message, "تفاصيل الرخام", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                FillGrid("", -1, False, FatoraGridRefreshMode.Full)
            End If
        Catch ex As Exception
            If Not IsDisposed Then
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmFatora.UpdateMarbleBaseDimensionAsync", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            End If
        End Try
    End Function

End Class
