' Nested helper classes of FrmFatora that capture the values a callback needs (connection string,
' invoice and sheet keys, grid or dialog references, the owning form) and expose parameterless
' methods or event-handler-shaped methods that forward those values to posting, marble-factory,
' valuation and UI routines. Several closures link to another: CorrectionSaveClosure and
' CorrectionPublicationClosure read keys through Correction, and the marble group closures reach
' the factory service and keys through Service.Line. Copy constructors copy only some fields, so
' link fields such as Owner, Correction, Service, Line and ProductClosure must be assigned before
' the forwarding method runs. Entry-redirect and entry-hop closures snapshot editor and focus
' state, then act only if that state is unchanged when they run.
Imports Bunifu.UI.Picker
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Threading.Tasks
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports Npgsql
Imports PrivaFen.PostgresDataTypes
Imports ZaldaTor.Core
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Data
Imports System
Imports System.Text.Json
Imports System.Net.Http
Imports System.Globalization
Imports System.Net.Http.Headers

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Partial Friend NotInheritable Class RawMaterialOkHandler

        ''' <summary>
        ''' Grid view whose pending cell edit is committed before the raw-material quantities are
        ''' validated.
        ''' </summary>
        Public Grid As GridView

        ''' <summary>
        ''' Supplies the dialog that owns the validation message and, through LinesClosure, the
        ''' bound rows that are checked.
        ''' </summary>
        Public DialogClosure As RawMaterialDialogClosure

        ''' <summary>
        ''' CloseEditor and UpdateCurrentRow push the value still in the active cell into its bound
        ''' row, so a quantity typed but not yet committed is included in the check. If any line is
        ''' negative, a message owned by the dialog is shown and DialogResult is left unset. An
        ''' empty list passes, because Any returns False.
        ''' </summary>
        Friend Sub OnOkClick(sender As Object, args As EventArgs)
            Grid.CloseEditor()
            Grid.UpdateCurrentRow()
            ' Strict less-than, so zero is accepted: a quantity of 0 passes, while -0.5 blocks OK.
            If DialogClosure.LinesClosure.Lines.Any(Function(line) line.ActualQuantity < 0D) Then
                XtraMessageBox.Show(DialogClosure.Dialog, "كميات الخامات لا تكون سالبة.", "تفصيل الخامات")
                Return
            End If

            ' For a form shown with ShowDialog, assigning DialogResult closes it and returns OK to
            ' the caller.
            DialogClosure.Dialog.DialogResult = System.Windows.Forms.DialogResult.OK
        End Sub

    End Class

    ''' <summary>
    ''' Holds the list of raw-material rows bound to the dialog grid and read by
    ''' RawMaterialOkHandler.
    ''' </summary>
    Friend NotInheritable Class RawMaterialLinesClosure

        ''' <summary>
        ''' The copy constructor assigns this reference, so both closures share one list, and an
        ''' edit through either one affects the same rows.
        ''' </summary>
        Public Lines As BindingList(Of SilaManufacturingContributionUiRow)

        ''' <summary>
        ''' Copies only Lines; any other field must be assigned after copying.
        ''' </summary>
        Public Sub New(other As RawMaterialLinesClosure)
            ' Passing Nothing leaves Lines as Nothing.
            If other IsNot Nothing Then
                Lines = other.Lines
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Pairs the dialog form with the lines closure, so the OK handler can reach both.
    ''' </summary>
    Friend NotInheritable Class RawMaterialDialogClosure

        ''' <summary>
        ''' Owner of the negative-quantity message and the form whose DialogResult is set on OK.
        ''' </summary>
        Public Dialog As XtraForm

        Public LinesClosure As RawMaterialLinesClosure

        ''' <summary>
        ''' Copies Dialog but not LinesClosure, so LinesClosure must be set separately before OnOkClick reads it.
        ''' </summary>
        Public Sub New(other As RawMaterialDialogClosure)
            ' Passing Nothing leaves both fields unset.
            If other IsNot Nothing Then
                Dialog = other.Dialog
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Captures the three keys needed to read a manufacturing revision, so ReadRevision can serve
    ''' as a Func.
    ''' </summary>
    Friend NotInheritable Class ManufacturingRevisionReadClosure

        Public ConnectionString As String

        Public InvoiceID As Long

        Public SheetID As Long

        ''' <summary>
        ''' Forwards the captured connection string, invoice and sheet to the posting service and
        ''' returns its result unchanged.
        ''' </summary>
        Friend Function ReadRevision() As SilaManufacturingRevisionResult
            Return SilaInvoiceDocumentPostingService.ReadManufacturingRevision(ConnectionString, InvoiceID, SheetID)
        End Function

    End Class

    ''' <summary>
    ''' Adds the expected snapshot and preview token to the keys held by ReadClosure. ReadClosure
    ''' must be assigned before BeginRevision runs, or reading its fields throws
    ''' NullReferenceException.
    ''' </summary>
    Friend NotInheritable Class ManufacturingRevisionBeginClosure

        Public ExpectedSnapshot As String

        Public PreviewToken As String

        Public ReadClosure As ManufacturingRevisionReadClosure

        Friend Function BeginRevision() As SilaManufacturingRevisionResult
            ' The final argument is always passed as Nothing from this closure.
            Return SilaInvoiceDocumentPostingService.BeginManufacturingRevision(ReadClosure.ConnectionString, ReadClosure.InvoiceID, ReadClosure.SheetID, ExpectedSnapshot, PreviewToken, Nothing)
        End Function

    End Class

    ''' <summary>
    ''' Carries the keys, approval flag, correction sheet, snapshot and token shared by the
    ''' manufacturing-correction calls. Preview, book and save calls read them from here.
    ''' </summary>
    Friend NotInheritable Class ManufacturingCorrectionClosure

        Public ConnectionString As String

        Public InvoiceID As Long

        Public SheetID As Long

        ''' <summary>
        ''' Passed to the preview and books queries, and read by CorrectionSaveClosure for the save.
        ''' </summary>
        Public Approved As Boolean

        ''' <summary>
        ''' Compared with each row's SheetID in IsCorrectionSheetRow, and passed to the save as the
        ''' correction sheet.
        ''' </summary>
        Public CorrectionSheetID As Long

        Public ExpectedSnapshot As String

        Public PreviewToken As String

        ''' <summary>
        ''' Only ReadCorrectionResult reads this, to fetch the form's three pending
        ''' manufacturing-effect fields.
        ''' </summary>
        Public Owner As FrmFatora

        ''' <summary>
        ''' Copies every field except Owner, which ReadCorrectionResult needs and must be set afterwards.
        ''' </summary>
        Public Sub New(other As ManufacturingCorrectionClosure)
            ' Passing Nothing leaves every field at its default: Nothing, 0 or False.
            If other IsNot Nothing Then
                ConnectionString = other.ConnectionString
                InvoiceID = other.InvoiceID
                SheetID = other.SheetID
                Approved = other.Approved
                CorrectionSheetID = other.CorrectionSheetID
                ExpectedSnapshot = other.ExpectedSnapshot
                PreviewToken = other.PreviewToken
            End If
        End Sub

        ''' <summary>
        ''' The three pending values are read from Owner when this runs, not when the closure is
        ''' built. A change on the form between those two moments is therefore reflected.
        ''' </summary>
        Friend Function ReadCorrectionResult() As VelratoInvoicePostingResult
            Return SilaInvoiceDocumentPostingService.ReadManufacturingCorrectionResult(
                ConnectionString,
                InvoiceID,
                SheetID,
                Owner._manufacturingEffectPendingBook,
                Owner._manufacturingEffectPendingRevision,
                Owner._manufacturingEffectPendingApproved)
        End Function

        ''' <summary>
        ''' Returns the posting service's preview for the captured keys and approval flag, with no
        ''' extra processing.
        ''' </summary>
        Friend Function PreviewCorrection() As VelratoInventoryValuationPreview
            Return SilaInvoiceDocumentPostingService.PreviewManufacturingCorrection(ConnectionString, InvoiceID, SheetID, Approved)
        End Function

        ''' <summary>
        ''' Returns the DataTable that the service builds for the captured keys and approval flag.
        ''' </summary>
        Friend Function CorrectionBooks() As DataTable
            Return SilaInvoiceDocumentPostingService.ManufacturingCorrectionBooks(ConnectionString, InvoiceID, SheetID, Approved)
        End Function

        ''' <summary>
        ''' CLng on a DBNull SheetID throws InvalidCastException. For example, a row with SheetID 7
        ''' matches only when CorrectionSheetID is 7.
        ''' </summary>
        Friend Function IsCorrectionSheetRow(row As DataRow) As Boolean
            Return CLng(row("SheetID")) = CorrectionSheetID
        End Function

    End Class

    ''' <summary>
    ''' Reads a correction's publication state, using the keys from Correction together with a
    ''' previously known result.
    ''' </summary>
    Friend NotInheritable Class CorrectionPublicationClosure

        ''' <summary>
        ''' Handed unchanged to the service as the result already known to the caller.
        ''' </summary>
        Public KnownResult As VelratoInvoicePostingResult

        Public Correction As ManufacturingCorrectionClosure

        ''' <summary>
        ''' Copies KnownResult only; Correction must be assigned before ReadPublication runs.
        ''' </summary>
        Public Sub New(other As CorrectionPublicationClosure)
            If other IsNot Nothing Then
                KnownResult = other.KnownResult
            End If
        End Sub

        ''' <summary>
        ''' Correction supplies the connection string, invoice and sheet. It is not copied by the
        ''' constructor, so it must be set on each instance.
        ''' </summary>
        Friend Function ReadPublication() As VelratoInvoicePostingResult
            Return SilaInvoiceDocumentPostingService.ReadManufacturingCorrectionPublication(Correction.ConnectionString, Correction.InvoiceID, Correction.SheetID, KnownResult)
        End Function

    End Class

    ''' <summary>
    ''' Adds a review recipient to the correction data, so saving a correction can run as a
    ''' parameterless Func.
    ''' </summary>
    Friend NotInheritable Class CorrectionSaveClosure

        Public ReviewRecipient As Long

        Public Correction As ManufacturingCorrectionClosure

        ''' <summary>
        ''' Copies ReviewRecipient only; Correction must be assigned before SaveCorrection runs.
        ''' </summary>
        Public Sub New(other As CorrectionSaveClosure)
            If other IsNot Nothing Then
                ReviewRecipient = other.ReviewRecipient
            End If
        End Sub

        ''' <summary>
        ''' Every argument except ReviewRecipient comes from Correction, so the save uses whatever
        ''' Correction holds when this runs. The last argument is always Nothing.
        ''' </summary>
        Friend Function SaveCorrection() As VelratoInvoicePostingResult
            Return SilaInvoiceDocumentPostingService.SaveManufacturingCorrection(
                Correction.ConnectionString,
                Correction.InvoiceID,
                Correction.SheetID,
                Correction.CorrectionSheetID,
                Correction.Approved,
                Correction.ExpectedSnapshot,
                Correction.PreviewToken,
                ReviewRecipient,
                Nothing)
        End Function

    End Class

    ''' <summary>
    ''' Predicate object that matches a service definition by item ID, and only when that definition
    ''' is enabled.
    ''' </summary>
    Friend NotInheritable Class EnabledServiceMatch

        Public ServiceItemID As Long

        ''' <summary>
        ''' Not copied by the copy constructor.
        ''' </summary>
        Public Predicate As Func(Of VelratoMarbleServiceDefinition, Boolean)

        Public Sub New(other As EnabledServiceMatch)
            If other IsNot Nothing Then
                ServiceItemID = other.ServiceItemID
            End If
        End Sub

        ''' <summary>
        ''' Both conditions must hold. For example, a definition with ServiceItemID 12 and Enabled
        ''' False returns False even when ServiceItemID is 12.
        ''' </summary>
        Friend Function IsEnabledService(definition As VelratoMarbleServiceDefinition) As Boolean
            Return definition.ServiceItemID = ServiceItemID AndAlso definition.Enabled
        End Function

    End Class

    ''' <summary>
    ''' Captures the arguments for an inventory valuation replay preview, so Preview can be passed
    ''' as a Func.
    ''' </summary>
    Friend NotInheritable Class InventoryValuationPreviewClosure

        Public ConnectionString As String

        Public InvoiceID As Long

        Public SheetID As Long

        Public Approved As Boolean

        ''' <summary>
        ''' Kept untyped, so any value can be assigned; the conversion to Boolean happens only
        ''' inside Preview.
        ''' </summary>
        Public CostAsLastPurchase As Object

        Friend Function Preview() As VelratoInventoryValuationPreview
            ' CostAsLastPurchase is held as Object and converted with CBool only here, so a value that cannot
            ' become Boolean fails at this call, not when assigned.
            Return SilaInventoryValuationReplayService.Preview(ConnectionString, InvoiceID, SheetID, Approved, CBool(CostAsLastPurchase))
        End Function

    End Class

    ''' <summary>
    ''' Predicate that finds a DataRow by its "no" column.
    ''' </summary>
    Friend NotInheritable Class RowNumberMatch

        Public Number As Long

        Friend Function IsMatch(row As DataRow) As Boolean
            ' Convert.ToInt64 accepts any convertible numeric value or numeric string in the cell.
            ' A DBNull value throws InvalidCastException.
            Return Convert.ToInt64(row("no")) = Number
        End Function

    End Class

    ''' <summary>
    ''' Display-text handler that shows OldAmount and NewAmount with six decimals, but only on rows
    ''' whose Component marks an output price.
    ''' </summary>
    Friend NotInheritable Class OutputPriceAmountFormatter

        ''' <summary>
        ''' The view whose underlying rows are read to find each row's Component.
        ''' </summary>
        Public Grid As GridView

        Public Sub New(other As OutputPriceAmountFormatter)
            If other IsNot Nothing Then
                Grid = other.Grid
            End If
        End Sub

        ''' <summary>
        ''' The Component value is read by list-source index from the underlying data, so the check
        ''' follows the data row whatever the grid's sorting or grouping. Convert.ToString turns
        ''' Nothing or DBNull into an empty string, which fails the prefix test, so those rows keep
        ''' the default text.
        ''' </summary>
        Friend Sub OnCustomColumnDisplayText(sender As Object, e As CustomColumnDisplayTextEventArgs)
            If e.Column.FieldName = "OldAmount" OrElse e.Column.FieldName = "NewAmount" Then
                Dim componentText As String = Convert.ToString(Grid.GetListSourceRowCellValue(e.ListSourceRowIndex, "Component"))
                If componentText.StartsWith("سعر الناتج", StringComparison.Ordinal) AndAlso e.Value IsNot Nothing AndAlso e.Value IsNot DBNull.Value Then
                    ' "n6" uses the current culture, so 1234.5 shows as "1,234.500000" under
                    ' en-US. Only DisplayText changes; the stored value does not.
                    e.DisplayText = Convert.ToDecimal(e.Value).ToString("n6")
                End If
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Click handler that opens a shortcut action for the output item of a manufacturing product.
    ''' </summary>
    Friend NotInheritable Class ManufacturingItemShortcutHandler

        ''' <summary>
        ''' Action identifier passed as is to OpenManufacturingItemShortcut.
        ''' </summary>
        Public ShortcutAction As String

        ''' <summary>
        ''' Not copied by the constructor. It must be set, because it supplies both the owning form
        ''' and the product whose output item is opened.
        ''' </summary>
        Public ProductClosure As ManufacturingProductClosure

        Public Sub New(other As ManufacturingItemShortcutHandler)
            If other IsNot Nothing Then
                ShortcutAction = other.ShortcutAction
            End If
        End Sub

        ''' <summary>
        ''' Reads the output item's ID and name at click time, so later changes to the product row
        ''' are used.
        ''' </summary>
        Friend Sub OnClick(sender As Object, e As EventArgs)
            ProductClosure.Owner.OpenManufacturingItemShortcut(ShortcutAction, ProductClosure.Product.Output.ItemID, ProductClosure.Product.Output.ItemName)
        End Sub

    End Class

    ''' <summary>
    ''' Pairs a manufacturing product row with the form. The copy constructor copies Product but not
    ''' Owner.
    ''' </summary>
    Friend NotInheritable Class ManufacturingProductClosure

        Public Product As VelratoManufacturingProductUiRow

        Public Owner As FrmFatora

        Public Sub New(other As ManufacturingProductClosure)
            If other IsNot Nothing Then
                Product = other.Product
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Bundles a marble group's data row, draft and factory service for reading values and slab
    ''' sizes.
    ''' </summary>
    Friend NotInheritable Class MarbleGroupRowClosure

        Public Row As DataRow

        Public FactoryService As SilaMarbleFactoryService

        Public Group As VelratoMarbleGroupDraft

        ''' <summary>
        ''' Returns 0 when the column is absent or the cell is null, so callers can read optional
        ''' columns without checks. For example, ReadDecimal("X") on a table without X returns 0.
        ''' Otherwise the value is converted through OBJ.ToDec and CDec.
        ''' </summary>
        Friend Function ReadDecimal(name As String) As Decimal
            Return If(Row.Table.Columns.Contains(name) AndAlso Not Row.IsNull(name), CDec(OBJ.ToDec(Row(name), Nothing)), 0D)
        End Function

        ''' <summary>
        ''' The slab lookup is keyed by the group's SourceBarcodeID, so Group must be set before
        ''' this runs.
        ''' </summary>
        Friend Function LoadSlabDimensions() As Decimal()
            Return FactoryService.LoadSlabDimensions(Group.SourceBarcodeID)
        End Function

    End Class

    ''' <summary>
    ''' Identifies one invoice line (invoice, sheet, line) with its exchange rate, connection and
    ''' form type. Other marble closures reach these through MarbleServiceClosure.Line.
    ''' </summary>
    Friend NotInheritable Class MarbleLineClosure

        Public FactoryService As SilaMarbleFactoryService

        Public InvoiceID As Long

        Public SheetID As Long

        Public LineID As Long

        ''' <summary>
        ''' Divisor that turns a service's selling price into the document currency in
        ''' InDocumentCurrency.
        ''' </summary>
        Public ExchangeRate As Decimal

        Public ConnectionString As String

        ''' <summary>
        ''' Stored untyped and cast to Integer only when a snapshot is captured.
        ''' </summary>
        Public FormTypeNumber As Object

        ''' <summary>
        ''' Copies all seven fields, so the copy is complete with no follow-up assignment.
        ''' </summary>
        Public Sub New(other As MarbleLineClosure)
            If other IsNot Nothing Then
                FactoryService = other.FactoryService
                InvoiceID = other.InvoiceID
                SheetID = other.SheetID
                LineID = other.LineID
                ExchangeRate = other.ExchangeRate
                ConnectionString = other.ConnectionString
                FormTypeNumber = other.FormTypeNumber
            End If
        End Sub

        ''' <summary>
        ''' The False argument is fixed for every catalog load made through this closure.
        ''' </summary>
        Friend Function LoadCatalog() As VelratoMarbleCatalog
            Return FactoryService.LoadCatalog(False)
        End Function

        ''' <summary>
        ''' Loads the group draft that belongs to the captured invoice, sheet and line.
        ''' </summary>
        Friend Function LoadGroupForLine() As VelratoMarbleGroupDraft
            Return FactoryService.LoadGroupForLine(InvoiceID, SheetID, LineID)
        End Function

        Friend Function InDocumentCurrency(definition As VelratoMarbleServiceDefinition) As VelratoMarbleServiceDefinition
            ' Builds a new definition, so the source is left unchanged. Every field is copied
            ' except SellingPrice, which is divided by ExchangeRate and rounded to 3 places away from zero.
            ' For example, 100 / 3.75 = 26.6666… becomes 26.667, and a midpoint such as 1.2345
            ' becomes 1.235. If ExchangeRate is 0, Decimal division throws.
            Return New VelratoMarbleServiceDefinition() With {
                    .ServiceItemID = definition.ServiceItemID,
                    .ServiceName = definition.ServiceName,
                    .SalesUnit = definition.SalesUnit,
                    .Enabled = definition.Enabled,
                    .Category = definition.Category,
                    .SellingPrice = Math.Round(definition.SellingPrice / ExchangeRate, 3, MidpointRounding.AwayFromZero)
                }
        End Function

        Friend Function CaptureSnapshot() As String
            ' FormTypeNumber is held as Object and narrowed to Integer only at call time.
            Return SilaInvoiceDocumentPostingService.CaptureSnapshot(ConnectionString, InvoiceID, SheetID, CType(FormTypeNumber, Integer))
        End Function

    End Class

    ''' <summary>
    ''' Adds a service item ID to a line closure. Line must be assigned before LoadCutWageOptions,
    ''' and the group and notes closures also reach the factory service through it.
    ''' </summary>
    Friend NotInheritable Class MarbleServiceClosure

        Public ServiceItemID As Long

        Public Line As MarbleLineClosure

        Public Sub New(other As MarbleServiceClosure)
            If other IsNot Nothing Then
                ServiceItemID = other.ServiceItemID
            End If
        End Sub

        ''' <summary>
        ''' Same test as EnabledServiceMatch: the IDs must be equal and the definition must be
        ''' enabled.
        ''' </summary>
        Friend Function IsEnabledService(definition As VelratoMarbleServiceDefinition) As Boolean
            Return definition.ServiceItemID = ServiceItemID AndAlso definition.Enabled
        End Function

        ''' <summary>
        ''' The cut-wage options come from the line's factory service for this service item.
        ''' </summary>
        Friend Function LoadCutWageOptions() As List(Of VelratoMarbleCutWageOption)
            Return Line.FactoryService.LoadCutWageOptions(ServiceItemID)
        End Function

    End Class

    ''' <summary>
    ''' Loads the group drafts for several lines in one service call, returning them keyed by Long.
    ''' </summary>
    Friend NotInheritable Class MarbleGroupsLoadClosure

        ''' <summary>
        ''' Shared by reference with the source closure, not copied.
        ''' </summary>
        Public LineIDs As List(Of Long)

        Public Service As MarbleServiceClosure

        Public Sub New(other As MarbleGroupsLoadClosure)
            If other IsNot Nothing Then
                LineIDs = other.LineIDs
            End If
        End Sub

        ''' <summary>
        ''' Invoice and sheet come from Service.Line, so both Service and its Line must be set.
        ''' </summary>
        Friend Function LoadGroups() As Dictionary(Of Long, VelratoMarbleGroupDraft)
            Return Service.Line.FactoryService.LoadGroupsForLines(Service.Line.InvoiceID, Service.Line.SheetID, LineIDs)
        End Function

    End Class

    ''' <summary>
    ''' Saves sketch notes for the captured invoice and sheet in one call.
    ''' </summary>
    Friend NotInheritable Class SketchNotesSaveClosure

        ''' <summary>
        ''' Notes keyed by operation Guid. Both dictionaries are shared by reference by the copy
        ''' constructor.
        ''' </summary>
        Public NotesByOperation As Dictionary(Of Guid, String)

        Public NotesByGroup As Dictionary(Of Guid, String)

        Public Service As MarbleServiceClosure

        Public Sub New(other As SketchNotesSaveClosure)
            If other IsNot Nothing Then
                NotesByOperation = other.NotesByOperation
                NotesByGroup = other.NotesByGroup
            End If
        End Sub

        ''' <summary>
        ''' Invoice and sheet are read through Service.Line when this runs.
        ''' </summary>
        Friend Sub SaveSketchNotes()
            Service.Line.FactoryService.SaveSketchNotes(Service.Line.InvoiceID, Service.Line.SheetID, NotesByOperation, NotesByGroup)
        End Sub

    End Class

    ''' <summary>
    ''' Saves a single group draft through the factory service reached via Service.Line.
    ''' </summary>
    Friend NotInheritable Class MarbleGroupSaveClosure

        Public Group As VelratoMarbleGroupDraft

        Public Service As MarbleServiceClosure

        Public Sub New(other As MarbleGroupSaveClosure)
            If other IsNot Nothing Then
                Group = other.Group
            End If
        End Sub

        ''' <summary>
        ''' The second argument is always Nothing from this closure.
        ''' </summary>
        Friend Function SaveGroup() As VelratoMarbleSaveResult
            Return Service.Line.FactoryService.SaveGroup(Group, Nothing)
        End Function

    End Class

    ''' <summary>
    ''' Batch form of MarbleGroupSaveClosure: one call saves the whole list and returns one result
    ''' list.
    ''' </summary>
    Friend NotInheritable Class MarbleGroupsSaveClosure

        Public Groups As List(Of VelratoMarbleGroupDraft)

        Public Service As MarbleServiceClosure

        Public Sub New(other As MarbleGroupsSaveClosure)
            If other IsNot Nothing Then
                Groups = other.Groups
            End If
        End Sub

        ''' <summary>
        ''' Groups is shared by reference with the source closure, so later changes to that list are
        ''' visible here.
        ''' </summary>
        Friend Function SaveGroups() As List(Of VelratoMarbleSaveResult)
            Return Service.Line.FactoryService.SaveGroups(Groups, Nothing)
        End Function

    End Class

    ''' <summary>
    ''' Captures the arguments for an invoice snapshot without a marble factory service. It makes
    ''' the same call as MarbleLineClosure.CaptureSnapshot.
    ''' </summary>
    Friend NotInheritable Class InvoiceSnapshotClosure

        Public ConnectionString As String

        Public InvoiceID As Long

        Public SheetID As Long

        Public FormTypeNumber As Object

        Friend Function CaptureSnapshot() As String
            Return SilaInvoiceDocumentPostingService.CaptureSnapshot(ConnectionString, InvoiceID, SheetID, CType(FormTypeNumber, Integer))
        End Function

    End Class

    Partial Friend NotInheritable Class CommittedPostingUiStep

        ''' <summary>
        ''' Source of the committed Qaid ID and the stamp written to the form.
        ''' </summary>
        Public Posting As VelratoSalesInvoicePosting

        Public Owner As FrmFatora

        ''' <summary>
        ''' Two separate checks. The atomic-posting flag is cleared when the form's active sales
        ''' context matches on FatoraID, DocumentType and ConnectionString. The UI update runs only
        ''' if IsFatoraJournalContextCurrent accepts Context, so a result for another invoice leaves
        ''' the form untouched.
        ''' </summary>
        Friend Sub Apply()
            If Owner._activeSalesPostingContext IsNot Nothing AndAlso
               Owner._activeSalesPostingContext.FatoraID = Context.FatoraID AndAlso
               Owner._activeSalesPostingContext.DocumentType = Context.DocumentType AndAlso
               Owner._activeSalesPostingContext.ConnectionString = Context.ConnectionString Then
                Owner._atomicSalesPostingActive = False
            End If

            If Owner.IsFatoraJournalContextCurrent(Context) Then
                Owner._atomicSalesPostingActive = False
                ' The Using block disposes the object returned by BeginProgrammaticUpdate once
                ' both text assignments are done.
                Using Owner.BeginProgrammaticUpdate(False)
                    ' Invariant culture keeps the ID's digits independent of the user's regional
                    ' settings.
                    Owner.QaidID.Text = Posting.CommittedQaidID.ToString(CultureInfo.InvariantCulture)
                    ' Success path: the wait marker is set to "0", the waiting button is hidden
                    ' and the invoice is marked clean. The failure path in DraftPostingUiStep does the reverse.
                    Owner.DocumentWait.Text = "0"
                End Using

                ' Both stamps take the committed stamp, so later comparisons start from the posted
                ' state.
                Owner._invoiceOrderStamp = Posting.CommittedStamp
                Owner._salesReadStamp = Posting.CommittedStamp
                Owner.BtnWaithigFatoraMesg.Visible = False
                Owner.is_Dirty = False
                ' Called last, so the commands see the final dirty flag and button state.
                Owner.RefreshInvoiceCommands()
            End If
        End Sub

    End Class

    Partial Friend NotInheritable Class DraftPostingUiStep

        Public Owner As FrmFatora

        ''' <summary>
        ''' Same context checks as CommittedPostingUiStep.Apply, but leaves QaidID and the stamps as
        ''' they were.
        ''' </summary>
        Friend Sub Apply()
            If Owner._activeSalesPostingContext IsNot Nothing AndAlso
               Owner._activeSalesPostingContext.FatoraID = Context.FatoraID AndAlso
               Owner._activeSalesPostingContext.DocumentType = Context.DocumentType AndAlso
               Owner._activeSalesPostingContext.ConnectionString = Context.ConnectionString Then
                Owner._atomicSalesPostingActive = False
            End If

            If Owner.IsFatoraJournalContextCurrent(Context) Then
                Owner._atomicSalesPostingActive = False
                Using Owner.BeginProgrammaticUpdate(False)
                    Owner.DocumentWait.Text = "1"
                End Using

                Owner.BtnWaithigFatoraMesg.Visible = True
                Owner.is_Dirty = True
                Owner.RefreshInvoiceCommands()
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Event handler that reapplies an entry's name to its caption label.
    ''' </summary>
    Friend NotInheritable Class EntryNameClosure

        Public Caption As LabelControl

        Public Editor As BaseEdit

        Public Owner As FrmFatora

        ''' <summary>
        ''' Copies Caption and Editor but not Owner, which ApplyName needs.
        ''' </summary>
        Public Sub New(other As EntryNameClosure)
            If other IsNot Nothing Then
                Caption = other.Caption
                Editor = other.Editor
            End If
        End Sub

        ''' <summary>
        ''' Matches the EventHandler signature; sender and args are ignored.
        ''' </summary>
        Friend Sub ApplyName(s As Object, a As EventArgs)
            Owner.ApplyEntryName(Caption, Editor)
        End Sub

    End Class

    ''' <summary>
    ''' Removes one invoice line through the factory service, using the key held in Line.
    ''' </summary>
    Friend NotInheritable Class MarbleLineRemovalClosure

        Public FactoryService As SilaMarbleFactoryService

        Public Line As MarbleLineKey

        Friend Function RemoveLine() As Boolean
            ' Returns the service's Boolean unchanged, and passes Nothing as the fourth argument.
            Return FactoryService.RemoveInvoiceLine(Line.InvoiceID, Line.SheetID, Line.LineID, Nothing)
        End Function

    End Class

    ''' <summary>
    ''' Plain key identifying one invoice line by invoice, sheet and line IDs.
    ''' </summary>
    Friend NotInheritable Class MarbleLineKey

        Public InvoiceID As Long

        Public SheetID As Long

        Public LineID As Long

    End Class

    ''' <summary>
    ''' Clears every line of one invoice sheet through the factory service.
    ''' </summary>
    Friend NotInheritable Class MarbleLinesClearClosure

        Public FactoryService As SilaMarbleFactoryService

        Public InvoiceID As Long

        Public SheetID As Long

        Friend Sub ClearLines()
            FactoryService.ClearInvoiceLines(InvoiceID, SheetID, Nothing)
        End Sub

    End Class

    ''' <summary>
    ''' Captures a focused editor's state at one moment, so a later check can tell whether the user
    ''' has acted since.
    ''' </summary>
    Friend NotInheritable Class EntryRedirectCheckClosure

        ''' <summary>
        ''' The control whose focus is checked and from which the expected stop is resolved.
        ''' </summary>
        Public Source As Control

        Public Forward As Boolean

        Public Editor As TextEdit

        ''' <summary>
        ''' Together with EditorText, forms the snapshot compared in RedirectIfUnchanged.
        ''' </summary>
        Public CaretPosition As Integer

        Public EditorText As String

        Public Owner As FrmFatora

        ''' <summary>
        ''' Target resolver passed on to QueueEntryRedirect. If it is Nothing, it defaults to
        ''' ExpectedStopForRedirect.
        ''' </summary>
        Public ResolveTarget As Func(Of Control)

        ''' <summary>
        ''' Returns the stop that EntryExpectedStop gives for Source in direction Forward.
        ''' </summary>
        Friend Function ExpectedStop() As Control
            Return Owner.EntryExpectedStop(Source, Forward)
        End Function

        Friend Sub RedirectIfUnchanged()
            ' Redirects only if the form is alive, the control still holds focus and the editor is
            ' unchanged since the snapshot: no selection, caret at CaretPosition, same text (ordinal). Any
            ' keystroke or caret move cancels it.
            If Not Owner.IsDisposed AndAlso
               Not Owner.Disposing AndAlso
               Source.ContainsFocus AndAlso
               Editor.SelectionLength = 0 AndAlso
               Editor.SelectionStart = CaretPosition AndAlso
               String.Equals(Editor.Text, EditorText, StringComparison.Ordinal) AndAlso
               Not Owner.HasPendingItemEntry() Then
                ' Assigned only once, so later calls on the same instance queue the same resolver.
                If ResolveTarget Is Nothing Then
                    ResolveTarget = AddressOf ExpectedStopForRedirect
                End If
                ' Only queues the redirect; the target is resolved later through ResolveTarget.
                Owner.QueueEntryRedirect(Source, ResolveTarget)
            End If
        End Sub

        Friend Function ExpectedStopForRedirect() As Control
            Return Owner.EntryExpectedStop(Source, Forward)
        End Function

    End Class

    ''' <summary>
    ''' Parameterless wrapper that lets EntryRunRedirect be queued as an Action.
    ''' </summary>
    Friend NotInheritable Class EntryRedirectClosure

        Public Source As Control

        Public ResolveTarget As Func(Of Control)

        Public Owner As FrmFatora

        Friend Sub RunRedirect()
            Owner.EntryRunRedirect(Source, ResolveTarget)
        End Sub

    End Class

    ''' <summary>
    ''' One-shot timer callback that retries a redirect with the attempt count increased.
    ''' </summary>
    Friend NotInheritable Class EntryRedirectRetryTimer

        Public RetryTimer As System.Windows.Forms.Timer

        Public Redirect As EntryRedirectRetry

        Friend Sub OnTick(sender As Object, e As EventArgs)
            Retry()
        End Sub

        ''' <summary>
        ''' The timer is stopped and disposed before the retry, so it never fires twice for one
        ''' attempt. The retry passes Attempt plus one, so attempt 2 runs as 3, and EntryRunRedirect
        ''' decides whether to go on.
        ''' </summary>
        Friend Sub Retry()
            RetryTimer.Stop()
            RetryTimer.Dispose()
            Redirect.Owner.EntryRunRedirect(Redirect.Source, Redirect.ResolveTarget, 1 + Redirect.Attempt)
        End Sub

    End Class

    ''' <summary>
    ''' Data needed to repeat a redirect: source, target resolver, attempt number and form.
    ''' </summary>
    Friend NotInheritable Class EntryRedirectRetry

        Public Source As Control

        Public ResolveTarget As Func(Of Control)

        Public Attempt As Integer

        Public Owner As FrmFatora

    End Class

    ''' <summary>
    ''' Moves focus from Source to the next available entry stop, starting at rank FromRank.
    ''' </summary>
    Friend NotInheritable Class EntryHopClosure

        Public Source As Control

        Public FromRank As Integer

        Public Forward As Boolean

        Public Owner As FrmFatora

        Friend Sub Hop()
            ' Cleared before any check, so a new hop can be queued even when this one does
            ' nothing.
            Owner._entryHopQueued = False
            If Not Owner.IsDisposed AndAlso
               Not Owner.Disposing AndAlso
               Source.ContainsFocus Then
                ' Fallback order: the next stop in direction Forward, then the opposite direction,
                ' then ItemBarcode.
                Dim nextStop As Control = Owner.EntryNextAvailableStop(FromRank, Forward)
                If nextStop Is Nothing Then
                    nextStop = Owner.EntryNextAvailableStop(FromRank, Not Forward)
                End If

                If nextStop Is Nothing Then
                    nextStop = Owner.ItemBarcode
                End If

                ' A stop that cannot take focus is skipped without a message, and focus stays
                ' where it was.
                If nextStop.CanFocus Then
                    nextStop.Select()
                End If
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Binds a grid row handle to row actions, so they can run as parameterless Actions.
    ''' </summary>
    Friend NotInheritable Class EntryRowActionClosure

        Public RowHandle As Integer

        Public Owner As FrmFatora

        Friend Sub OpenMarble()
            Owner.EntryOpenMarbleAt(RowHandle)
        End Sub

        Friend Sub DeleteLine()
            Owner.EntryDeleteLineAt(RowHandle)
        End Sub

    End Class

    ''' <summary>
    ''' Completion handler for a no-wait approval posting. Its Task parameter fits a ContinueWith
    ''' callback.
    ''' </summary>
    Friend NotInheritable Class ApproveNoWaitCompletionClosure

        Public Entry As SilaInvoiceApprovalEntry

        Public Owner As FrmFatora

        Friend Sub OnCompleted(completed As Task)
            ' The cast needs the completed task to be a Task(Of String); any other task type
            ' throws InvalidCastException.
            Owner.OnApproveNoWaitPostingCompleted(Entry, CType(completed, Task(Of String)))
        End Sub

    End Class

    ''' <summary>
    ''' Captures a SynchronizationContext and the server, database and source for a
    ''' leftover-approval scan, so the scan can post results back to that context.
    ''' </summary>
    Friend NotInheritable Class ApprovalLeftoverScanClosure

        Public UiContext As SynchronizationContext

        Public Server As String

        Public Database As String

        Public Source As String

        Public Owner As FrmFatora

        Friend Sub Scan()
            Owner.ScanApprovalLeftovers(UiContext, Server, Database, Source)
        End Sub

    End Class

    ''' <summary>
    ''' Reports leftover draft approvals through FrmApprovalAlert.
    ''' </summary>
    Friend NotInheritable Class ApprovalLeftoverReportClosure

        Public Leftovers As List(Of SilaInvoiceApprovalLeftover)

        ''' <summary>
        ''' Leftovers is shared by reference.
        ''' </summary>
        Public Sub New(other As ApprovalLeftoverReportClosure)
            If other IsNot Nothing Then
                Leftovers = other.Leftovers
            End If
        End Sub

        ''' <summary>
        ''' Matches SendOrPostCallback, so it can be passed to SynchronizationContext.Post; state is
        ''' ignored.
        ''' </summary>
        Friend Sub ReportPosted(state As Object)
            Report()
        End Sub

        Friend Sub Report()
            FrmApprovalAlert.ReportLeftoverDrafts(Leftovers)
        End Sub

    End Class

    ''' <summary>
    ''' Captures a pending currency change with its before and after values, plus the user and scope
    ''' that started it.
    ''' </summary>
    Friend NotInheritable Class CurrencyChangeClosure

        Public ConnectionString As String

        Public InvoiceID As Long

        Public SheetID As Long

        Public NewCurrencyID As Long

        Public NewRate As Decimal

        Public UserNumber As Long

        Public ScopeIdentity As String

        ''' <summary>
        ''' The old currency and rate are sent to ChangeInvoiceCurrency together with the new ones.
        ''' </summary>
        Public OldCurrencyID As Long

        Public OldRate As Decimal

        Public Owner As FrmFatora

        ''' <summary>
        ''' Returns a boxed Boolean that is True only when the form is alive and the connection,
        ''' invoice, sheet, currency, rate, user and scope all still equal the captured values. For
        ''' example, if CurrSarf is edited from 3.75 to 3.76 after capture, NewRate no longer
        ''' matches and the result is False. AndAlso short-circuits, so OBJ.SQLconn is never read
        ''' when OBJ is Nothing.
        ''' </summary>
        Friend Function IsStillCurrent() As Object
            Return Not Owner.IsDisposed AndAlso
                   Not Owner.Disposing AndAlso
                   OBJ IsNot Nothing AndAlso
                   OBJ.SQLconn IsNot Nothing AndAlso
                   String.Equals(ConnectionString, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) AndAlso
                   InvoiceID = CType(OBJ.ToDec(Owner.FatoraID.Text, Nothing), Long) AndAlso
                   SheetID = Owner.DocumentType_Sheet AndAlso
                   NewCurrencyID = CType(OBJ.ToDec(Owner.CurrID.Text, Nothing), Long) AndAlso
                   NewRate = CType(OBJ.ToDec(Owner.CurrSarf.Text, Nothing), Decimal) AndAlso
                   UserNumber = VelratoWorkspaceAuthorizationService.CurrentUserNumber() AndAlso
                   String.Equals(ScopeIdentity, VelratoWorkspaceAuthorizationService.CurrentScopeIdentity(), StringComparison.Ordinal)
        End Function

        ''' <summary>
        ''' Parameterized by invoice and sheet. The LEFT JOIN keeps the invoice row when its CurrID
        ''' has no currency record, leaving CurrName null. An invoice that does not exist yields an
        ''' empty table.
        ''' </summary>
        Friend Function ReadInvoiceCurrency() As DataTable
            Return VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection(
                    "SELECT f.CurrID,f.CurrSarf,c.CurrName FROM dbo.TblFatora f " &
                    "LEFT JOIN dbo.TblCurrency c ON c.CurrID=f.CurrID " &
                    "WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet",
                    InvoiceMinimumRowHeight,
                    ConnectionString,
                    {New SqlParameter("@invoice", InvoiceID),
                    New SqlParameter("@sheet", SheetID)})
        End Function

    End Class

    ''' <summary>
    ''' Saves the currency change described by Change through the factory service.
    ''' </summary>
    Friend NotInheritable Class CurrencyChangeSaveClosure

        Public FactoryService As SilaMarbleFactoryService

        Public Change As CurrencyChangeClosure

        ''' <summary>
        ''' The last argument is always Nothing from this closure.
        ''' </summary>
        Friend Sub SaveChange()
            FactoryService.ChangeInvoiceCurrency(Change.InvoiceID, Change.SheetID, Change.OldCurrencyID, Change.OldRate, Change.NewCurrencyID, Change.NewRate, Nothing)
        End Sub

    End Class

    ''' <summary>
    ''' Shows the branch-book notice for a sheet and branch through
    ''' VelratoBranchBookNotice.ShowOnce.
    ''' </summary>
    Friend NotInheritable Class BranchBookNoticeClosure

        Public SheetID As Long

        Public SheetBranchID As Long

        Public Owner As FrmFatora

        Friend Sub ShowNotice()
            ' Owner.SaveStatus is read when the notice is shown, not when the closure is built.
            VelratoBranchBookNotice.ShowOnce(Owner, SheetID, SheetBranchID, Owner.SaveStatus, Nothing)
        End Sub

    End Class

    ''' <summary>
    ''' Predicate that finds a live DataRow whose IDNumber equals the entry's key. The entry's
    ''' Decimal value is not used here.
    ''' </summary>
    Friend NotInheritable Class IDNumberMatchClosure

        Public Entry As KeyValuePair(Of Long, Decimal)

        Public Sub New(other As IDNumberMatchClosure)
            If other IsNot Nothing Then
                Entry = other.Entry
            End If
        End Sub

        Friend Function Matches(r As DataRow) As Boolean
            ' The RowState test comes first because reading a field of a deleted DataRow throws
            ' DeletedRowInaccessibleException, and AndAlso skips the read.
            Return r.RowState <> DataRowState.Deleted AndAlso CLng(r("IDNumber")) = Entry.Key
        End Function

    End Class

    ''' <summary>
    ''' Menu click handler that sets the form's expense mode to a fixed index.
    ''' </summary>
    Friend NotInheritable Class ExpenseModeMenuClosure

        Public ModeIndex As Integer

        Public Owner As FrmFatora

        Public Sub New(other As ExpenseModeMenuClosure)
            If other IsNot Nothing Then
                ModeIndex = other.ModeIndex
            End If
        End Sub

        Friend Sub OnItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
            ' The click is ignored unless expenses can be edited and FormType_Number is 2 or 4. In
            ' every other case the selection stays unchanged.
            If Owner.InvoiceExpenseCanEdit() AndAlso (Owner.FormType_Number = 2 OrElse Owner.FormType_Number = 4) Then
                Owner._expenseMode.SelectedIndex = ModeIndex
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Captures what is needed to read a marble invoice print snapshot and its branch header data.
    ''' </summary>
    Friend NotInheritable Class MarblePrintClosure

        Public FactoryService As SilaMarbleFactoryService

        Public InvoiceID As Long

        Public SheetID As Long

        Public IncludeImplicit As Boolean

        Public IncludeProfit As Boolean

        Public IncludeCosts As Boolean

        Public BeforeBranchRead As Action

        Public BranchID As Decimal

        Public CapturedSource As String

        Public Options As MarblePrintOptions

        ''' <summary>
        ''' Worker-pay mode sets the third argument. Sale prices are included when IncludeSalePrices
        ''' is set, or in worker-pay mode when CanViewSalePrices allows it. For example, worker-pay
        ''' mode with IncludeSalePrices False includes them only if viewing is permitted, while any
        ''' other mode with False excludes them. CanViewSalePrices is called only in worker-pay
        ''' mode.
        ''' </summary>
        Friend Function ReadSnapshot() As VelratoMarbleInvoicePrintSnapshot
            Return FactoryService.ReadInvoicePrintSnapshot(
                InvoiceID,
                SheetID,
                Options.Mode = SilaMarblePrintMode.InternalWorkerPay,
                Options.IncludeSalePrices OrElse (Options.Mode = SilaMarblePrintMode.InternalWorkerPay AndAlso SilaMarbleRuntime.CanViewSalePrices()),
                IncludeImplicit,
                IncludeProfit,
                IncludeCosts)
        End Function

        Friend Function ReadBranchInfo() As DataTable
            ' BeforeBranchRead runs before the branch info is read.
            BeforeBranchRead.Invoke()
            ' Reads the branch information for BranchID using the captured source.
            Return VelratoBranchInfoProvider.ReadInfoCaptured(BranchID, CapturedSource)
        End Function

    End Class

    ''' <summary>
    ''' Print mode and sale-price option read by MarblePrintClosure.ReadSnapshot.
    ''' </summary>
    Friend NotInheritable Class MarblePrintOptions

        Public Mode As SilaMarblePrintMode

        Public IncludeSalePrices As Boolean

    End Class

    ''' <summary>
    ''' Filter and value selector over a DataTable for the column named by a grid summary item.
    ''' </summary>
    Friend NotInheritable Class SummaryRowClosure

        Public SummaryItem As DevExpress.XtraGrid.GridSummaryItem

        Friend Function HasValue(row As DataRow) As Boolean
            ' Skips deleted rows, whose fields cannot be read, and rows where the summary column
            ' is null.
            Return row.RowState <> DataRowState.Deleted AndAlso Not row.IsNull(SummaryItem.FieldName)
        End Function

        Friend Function ValueOf(row As DataRow) As Decimal
            ' No null check here: call only on rows that pass HasValue.
            Return Convert.ToDecimal(row(SummaryItem.FieldName))
        End Function

    End Class

End Class
