' Reads invoice totals through read-only loaders, reopens the item shortcut panel after its
' manager closes, and suspends a saved invoice so it can be edited again. The suspension reads the
' invoice, sheet, form and connection on the calling thread, then runs the data-layer command in a
' background task under a captured authority. It touches the form again only if the form still
' shows the same document.
Imports DevExpress.DataAccess.Native.Data
Imports DevExpress.DataAccess.Sql
Imports DevExpress.LookAndFeel
Imports DevExpress.Sparkline.Core
Imports DevExpress.Utils
Imports DevExpress.Utils.MVVM.Services
Imports DevExpress.Utils.StructuredStorage
Imports DevExpress.Utils.Svg.Drawing2D
Imports DevExpress.XtraCharts.Localization
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.XtraEditors.Filtering.Templates
Imports DevExpress.XtraPrinting
Imports Newtonsoft.Json
Imports TelvaBex.ZaldaTor.Common
Imports TelvaBex.ZaldaTor.Core
Imports TelvaBex.ZaldaTor.Extensions
Imports TelvaBex.ZaldaTor.Middleware
Imports TelvaBex.ZaldaTor.Services
Imports TelvaBex.ZaldaTor.WhatsApp
Imports System.Threading.Tasks

Partial Public Class FrmFatora
    Inherits XtraForm

    Private Async Function GetInvoiceDisplayTotalsAsync(ByVal sql As String) As Task(Of DataTable)
        ' Only the first result table is returned, and ConfigureAwait(False) means the caller may
        ' resume off the UI thread.
        Return (Await VelratoReadOnlyDataLoader.ExecuteInvoiceDisplayReadAsync({sql}, OBJ.SQLconn.ConnectionString, 0L, 0L).ConfigureAwait(False)).Tables(0)
    End Function

    Private Async Sub ItemShortcutPanel_ManageRequested() Handles ItemShortcutPanel.ManageRequested
        ' A closed or closing form skips opening the manager.
        If IsDisposed OrElse Disposing Then Return

        FrmItemShortcutManager.OpenManager(Me, CLng(OBJ.ToDec(DocumentType_Sheet, Nothing)))
        ' The panel's sheet ID is recorded before the reload.
        _itemShortcutsLoadedSheetID = Me.ItemShortcutPanel.SheetID
        Await Me.ItemShortcutPanel.ReloadAsync()
    End Sub

    Private Async Function ReadInvoiceTotalsWithSnapshotAsync(ByVal sql As String, ByVal invoice As Long, ByVal sheet As Long) As Task(Of DataTable)
        Return (Await ReadInvoiceGridWithSnapshotAsync({sql}, invoice, sheet).ConfigureAwait(False)).Tables(0)
    End Function


    Private Async Function SuspendSavedInvoiceAsync(Optional ByVal unlockLockedJournal As Boolean = False) As Task
        ' Values are read here, before Task.Run, so the background lambda never touches form
        ' controls.
        Dim invoiceNumber As Long = CType(OBJ.ToDec(FatoraID.Text, Nothing), Long)
        Dim sheetNumber As Long = CType(DocumentType_Sheet, Long)
        Dim formNumber As Integer = CType(FormType_Number, Integer)
        Dim connectionString As String = OBJ.SQLconn.ConnectionString
        Dim authorityToken As SilaQaidDocumentCommandService.CurrentAuthority = SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()

        ' If no authority can be captured, this throws before any data-layer call.
        If authorityToken Is Nothing Then Throw New UnauthorizedAccessException("تعذر التحقق من صلاحية تعليق المستند.")
        Await Task.Run(Sub()
                           Dim token As Threading.CancellationToken = authorityToken.Require("تعليق مستند في طبقة البيانات", "SuspendSavedInvoiceAsync")
                           SilaQaidDocumentCommandService.SuspendSavedInvoice(connectionString, invoiceNumber, sheetNumber, formNumber, unlockLockedJournal, token)
                       End Sub)

        ' If the user moved from invoice 15 to 16 while the suspension ran, 16 ≠ 15 exits, so
        ' invoice 16 is not refreshed or logged.
        If IsDisposed OrElse Disposing OrElse connectionString <> OBJ.SQLconn.ConnectionString OrElse invoiceNumber <> CType(OBJ.ToDec(FatoraID.Text, Nothing), Long) OrElse sheetNumber <> CType(DocumentType_Sheet, Long) Then Exit Function

        Me.is_Dirty = False
        FatoraID_KeyDown(Nothing, Nothing)
        ' The history entry uses the captured sheet and invoice numbers.
        SetUserHistory(sheetNumber, invoiceNumber, "تعليق فاتورة", "تعليق المستند وإعادته إلى حالة تسمح بالتعديل.")
    End Function


End Class
