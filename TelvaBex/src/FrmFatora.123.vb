' Prepares and applies item ratios (nisba) on a pending invoice. ApplyItemNisbaToFatoraAsync asks
' OBJ for refreshed ratio rows. If the refresh reports that the schema is not ready, it calls
' EnsureFatoraItemNisbaSchemaAsync to add the missing table and columns, then refreshes once more.
' Valid rows become a commission table that is handed to a SilaInvoiceDraftTools opened against
' the expected snapshot; the snapshot is then accepted and history entries are written. The
' useAsyncWriter flag in both methods chooses between awaiting calls and blocking on them.
Imports DevExpress.Utils
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports System.Security.Cryptography
Imports DevExpress.Xpo.DB.ExpressionEvaluator
Imports DevExpress.XtraRichEdit.Model
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet.Model
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports DevExpress.Pdf.Native.BouncyCastle.Asn1

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Function EnsureFatoraItemNisbaSchemaAsync(useAsyncWriter As Boolean) As Task
        ' The query yields 1 only when TblItemNisba has at least one column and TblFatoraNisba has
        ' all three of ItemID, ItemNisbaID and FatoraHarakaID.
        Dim SqlWhere As String = "SELECT CASE WHEN EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE table_name = 'TblItemNisba')"

        SqlWhere &= " AND EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE table_name = 'TblFatoraNisba' AND column_name = 'ItemID')"
        SqlWhere &= " AND EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE table_name = 'TblFatoraNisba' AND column_name = 'ItemNisbaID')"
        SqlWhere &= " AND EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE table_name = 'TblFatoraNisba' AND column_name = 'FatoraHarakaID')"
        SqlWhere &= " THEN 1 ELSE 0 END"

        Dim SchemaReady As Object
        Try
            If useAsyncWriter Then
                ' The async path reads the value back as text under the SchemaReady alias, while
                ' the other path gets the raw scalar; Convert.ToInt32 below accepts either.
                Dim schemaReadyText As String = Await GetItemEntryValueAsync(True, SqlWhere & " AS SchemaReady", "SchemaReady")
                SchemaReady = schemaReadyText
            Else
                SchemaReady = VelratoReadOnlyDataLoader.ExecuteScalar(SqlWhere, Me.InvoiceMinimumRowHeight)
            End If
            ' Any exception while checking is swallowed, so a failed check falls through to the
            ' DDL rather than aborting.
            If Convert.ToInt32(SchemaReady) = 1 Then Exit Function
        Catch
        End Try

        Dim SqlWhereBuilder As String = ""
        Dim Sql As String

        ' =============================================================
        '                 جدول [TblItemNisba]
        ' =============================================================
        Sql = "IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE table_name = 'TblItemNisba')"
        Sql &= " BEGIN"
        Sql &= " CREATE TABLE [dbo].[TblItemNisba]("
        Sql &= "[IDNumber] [bigint] IDENTITY(1,1) NOT NULL,"
        Sql &= " [ItemID] [bigint] NULL,"
        Sql &= " [TreeID] [bigint] NULL,"
        Sql &= " [ItemNisbaQema] [nvarchar](max) NULL,"
        Sql &= " CONSTRAINT [PK_TblItemNisba] PRIMARY KEY CLUSTERED ("
        Sql &= "[IDNumber] ASC"
        Sql &= ")) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]"
        Sql &= " END"
        ' Every statement is guarded by IF NOT EXISTS, so running it against a partly prepared
        ' database only adds what is missing. The text each call returns is collected for the
        ' report below.
        SqlWhereBuilder = SqlWhereBuilder & vbCrLf & Await RunItemEntrySqlCommandAsync(useAsyncWriter, Sql)

        ' =============================================================
        '                  جدول [TblFatoraNisba]
        ' =============================================================
        Sql = "IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE table_name = 'TblFatoraNisba' AND column_name = 'ItemID')"
        Sql &= " ALTER TABLE TblFatoraNisba ADD ItemID bigint NULL"
        SqlWhereBuilder &= vbCrLf & Await RunItemEntrySqlCommandAsync(useAsyncWriter, Sql)

        Sql = "IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE table_name = 'TblFatoraNisba' AND column_name = 'ItemNisbaID')"
        Sql &= " ALTER TABLE TblFatoraNisba ADD ItemNisbaID bigint NULL"
        SqlWhereBuilder &= vbCrLf & Await RunItemEntrySqlCommandAsync(useAsyncWriter, Sql)

        Sql = "IF NOT EXISTS ( SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE table_name = 'TblFatoraNisba' AND column_name = 'FatoraHarakaID')"
        Sql &= " ALTER TABLE TblFatoraNisba ADD FatoraHarakaID bigint NULL"
        SqlWhereBuilder &= vbCrLf & Await RunItemEntrySqlCommandAsync(useAsyncWriter, Sql)

        ' Collected text that is not blank after trimming counts as a failure. The message box
        ' appears only when SmartImportNoteWarning returns False.
        If SqlWhereBuilder.Trim <> "" Then
            If Not SmartImportNoteWarning("لم يتم تجهيز جدول نسبة الصنف على الفاتورة: " & SqlWhereBuilder.Trim) Then
                DevExpress.XtraEditors.XtraMessageBox.Show("لم يتم تجهيز جدول نسبة الصنف على الفاتورة" & vbCrLf & SqlWhereBuilder.Trim, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If
    End Function

    Private Async Function ApplyItemNisbaToFatoraAsync(useAsyncWriter As Boolean, TempItemID As Long, TempItemName As String) As Task
        ' Runs only for FormType_Number 1, a saved invoice (nonzero FatoraID), a pending document
        ' (DocumentWait = 1), and one not shown as done or deleted.
        If FormType_Number <> 1 OrElse OBJ.ToDec(FatoraID.Text, Nothing) = 0 OrElse OBJ.ToDec(DocumentWait.Text, Nothing) <> 1 OrElse DonDocumentLable.Visible OrElse DeletedDocumentLable.Visible Then Exit Function
        ' The context and the user, permission and scope identities are captured once, so every
        ' later CanWriteJournal call checks against the state at entry even after awaits.
        Dim JournalContext = CaptureFatoraJournalContext()
        Dim currentUserNumber = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        Dim currentPermissionId = VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity()
        Dim currentScopeId = VelratoWorkspaceAuthorizationService.CurrentScopeIdentity()
        Dim CanWriteJournal As Func(Of Boolean) =
            Function()
                Return VelratoWorkspaceAuthorizationService.CanWriteHeaderJournal(
                    JournalContext,
                    currentUserNumber,
                    currentPermissionId,
                    currentScopeId)
            End Function
        Dim RefreshResult As VelratoInvoiceItemRatioRefreshResult
        If useAsyncWriter Then
            RefreshResult = Await OBJ.RefreshInvoiceItemRatiosAsync(JournalContext.FatoraID, JournalContext.DocumentType, HasSavedMarbleDetails())
        Else
            ' The non-async path blocks the calling thread on the same task.
            RefreshResult = OBJ.RefreshInvoiceItemRatiosAsync(JournalContext.FatoraID, JournalContext.DocumentType, HasSavedMarbleDetails()).GetAwaiter.GetResult
        End If
        ' Permission and pending state are rechecked after each long step, because either may have
        ' changed while waiting.
        If Not CanWriteJournal() OrElse OBJ.ToDec(DocumentWait.Text, Nothing) <> 1 Then Exit Function
        ' The schema is created only when the refresh reported no error but found the schema
        ' missing; after creation the refresh is repeated once.
        If String.IsNullOrWhiteSpace(RefreshResult.ErrorMessage) AndAlso Not RefreshResult.SchemaReady Then
            Await EnsureFatoraItemNisbaSchemaAsync(useAsyncWriter)
            If Not CanWriteJournal() OrElse OBJ.ToDec(DocumentWait.Text, Nothing) <> 1 Then Exit Function

            If useAsyncWriter Then
                RefreshResult = Await OBJ.RefreshInvoiceItemRatiosAsync(JournalContext.FatoraID, JournalContext.DocumentType, HasSavedMarbleDetails())
            Else
                RefreshResult = OBJ.RefreshInvoiceItemRatiosAsync(JournalContext.FatoraID, JournalContext.DocumentType, HasSavedMarbleDetails()).GetAwaiter.GetResult
            End If
        End If

        If CanWriteJournal() AndAlso OBJ.ToDec(DocumentWait.Text, Nothing) = 1 Then
            ' An error message or a schema that is still not ready leaves the existing ratios
            ' untouched and only reports the failure.
            If Not String.IsNullOrWhiteSpace(RefreshResult.ErrorMessage) OrElse Not RefreshResult.SchemaReady Then
                FrmVelratoErrorDetails.ShowFailure("تعذر تجهيز نسب الأصناف؛ بقيت النسب السابقة محفوظة.", New InvalidOperationException(RefreshResult.ErrorMessage), "Invoice.ItemRatios", Me, "", "")
            Else
                Dim Table As DataTable = RefreshResult.Rows
                Dim InvoiceDraftTool As SilaInvoiceDraftTools
                ' When the rows are empty but HasAutomaticRows is set, the draft is still opened
                ' and an empty SqlData is passed to ReplaceAutomaticCommissions.
                If Table.Rows.Count <> 0 OrElse RefreshResult.HasAutomaticRows Then
                    If CanWriteJournal() Then
                        Try
                            ' The draft is opened against RefreshResult.ExpectedSnapshot and the
                            ' original header; if opening throws, nothing is written.
                            InvoiceDraftTool = SilaInvoiceDraftTools.OpenWithHeader(JournalContext.ConnectionString, JournalContext.FatoraID, JournalContext.DocumentType, CInt(FormType_Number), RefreshResult.ExpectedSnapshot, GetInvoiceOriginalHeader())
                        Catch ex As Exception
                            FrmVelratoErrorDetails.ShowFailure("تعذر تجهيز نسب المستند المعلق.", ex, "Invoice.ItemRatios", Me, "", "")
                            Exit Function
                        End Try
                        Dim CustomerTreeName = GetCustomerTreeNameForNisbaNote()
                        Dim SetNisbaTreeByFatora As Boolean = IsSetNisbaTreeByFatora()

                        ' Despite its name, this list holds TreeID values. In per-invoice mode it
                        ' lets only the first row for each tree through.
                        Dim FatoraHarakaID_List = New List(Of Long)
                        Dim SqlData As New DataTable
                        For Each ColName In {"ItemID", "ItemNisbaID", "FatoraHarakaID", "TreeID"}
                            SqlData.Columns.Add(ColName, GetType(Long))
                        Next
                        SqlData.Columns.Add("NisbaQema", GetType(String))
                        SqlData.Columns.Add("NisbaNote", GetType(String))
                        Dim HistoryList As New List(Of String)

                        For I As Integer = 0 To Table.Rows.Count - 1
                            Dim FatoraHarakaID As Object = OBJ.ToDec(Table.Rows(I)("FatoraHarakaID"), Nothing)
                            Dim ItemNisbaID As Object = OBJ.ToDec(Table.Rows(I)("ItemNisbaID"), Nothing)
                            Dim ItemID As Object = OBJ.ToDec(Table.Rows(I)("ItemID"), Nothing)
                            Dim TreeID As Object = OBJ.ToDec(Table.Rows(I)("TreeID"), Nothing)
                            Dim ItemNisbaQema As String = Table.Rows(I)("ItemNisbaQema").ToString.Trim
                            ' A row is skipped when any of its four ids is zero or its ratio text
                            ' is blank.
                            If FatoraHarakaID <> 0 AndAlso ItemNisbaID <> 0 AndAlso ItemID <> 0 AndAlso TreeID <> 0 AndAlso ItemNisbaQema <> "" Then
                                If Not SetNisbaTreeByFatora OrElse Not FatoraHarakaID_List.Contains(CLng(TreeID)) Then
                                    If SetNisbaTreeByFatora Then
                                        FatoraHarakaID_List.Add(CLng(TreeID))
                                    End If
                                    Dim TempNisba As String = ItemNisbaQema
                                    If Not SetNisbaTreeByFatora Then
                                        ' إضافة نسبة الصنف لي كل الشجرة
                                        If ItemNisbaQema.Contains("%") Then
                                            ' In per-tree mode, a percentage is applied to ItemSum
                                            ' using the text before the first "%". For example,
                                            ' ItemSum 200 with "5%" gives 200 × 5 / 100 = 10.
                                            TempNisba = OBJ.ToDec(OBJ.ToDec(Table.Rows(I)("ItemSum"), Nothing) * (OBJ.ToDec(ItemNisbaQema.Split("%"c)(0), Nothing) / 100), "0.000")
                                        Else
                                            ' A plain value is multiplied by the quantity Kmia.
                                            ' For example, 2.5 with Kmia 4 gives 10.
                                            TempNisba = OBJ.ToDec(OBJ.ToDec(ItemNisbaQema, Nothing) * OBJ.ToDec(Table.Rows(I)("Kmia"), Nothing), "0.000")
                                        End If
                                    Else
                                        ' نسبة تثبيت الصنف علي حركة فاتورة
                                        If ItemNisbaQema.Contains("%") Then
                                            ' In per-invoice mode, the ratio is stored as written
                                            ' rather than computed: a percentage keeps its number
                                            ' with a " %" suffix, and any other value is kept as a
                                            ' number.
                                            TempNisba = OBJ.ToDec(ItemNisbaQema.Split("%"c)(0), "0.00") & " %"
                                        Else
                                            TempNisba = OBJ.ToDec(ItemNisbaQema, "0.000")
                                        End If
                                    End If
                                    Dim ItemName = GetItemNisbaNote(ItemNisbaQema, CustomerTreeName, CLng(ItemID), Table.Rows(I)("ItemName").ToString.Trim, Not SetNisbaTreeByFatora)
                                    ' In per-invoice mode FatoraHarakaID is stored as 0, so the
                                    ' ratio is tied to the invoice rather than to a movement line;
                                    ' the column order matches the six columns defined above.
                                    SqlData.Rows.Add(CLng(ItemID), CLng(ItemNisbaID), If(SetNisbaTreeByFatora, 0L, CLng(FatoraHarakaID)), CLng(TreeID), TempNisba, ItemName)

                                    ' History text is built per accepted row but is written only
                                    ' after the replacement succeeds.
                                    Dim History = "إضافة نسبة الصنف: [ " & ItemID & " - " & Table.Rows(I)("ItemName").ToString.Trim & " ]  إلى [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text, Nothing) & " ]  عند الساعة:  " & Now & "  "
                                    HistoryList.Add(CStr(History))
                                End If
                            End If
                        Next
                        ' A final check just before writing, since building the rows and opening
                        ' the draft may have taken time.
                        If CanWriteJournal() AndAlso OBJ.ToDec(DocumentWait.Text, Nothing) = 1 Then
                            Try
                                ' Commissions are replaced and the snapshot is accepted before any
                                ' history is written. If either step throws, no history entries
                                ' are written and the failure message tells the user to reload the
                                ' document.
                                InvoiceDraftTool.ReplaceAutomaticCommissions(SqlData)
                                AcceptInvoiceDraftToolSnapshot(InvoiceDraftTool)
                                For Each History As String In HistoryList
                                    SetUserHistory(JournalContext.DocumentType, JournalContext.FatoraID, "إضافة نسبة صنف", History)
                                Next
                            Catch ex As Exception
                                FrmVelratoErrorDetails.ShowFailure("تعذر تحديث النسب؛ بقيت النسب السابقة محفوظة. أعد قراءة المستند.", ex, "Invoice.ReplaceItemRatios", Me, "", "")
                            End Try
                        End If
                    End If
                End If
            End If
        End If
    End Function

End Class
