' Loads and configures FrmFatora for one sheet row from TblSheet. The row is either named directly
' by DocumentType_Sheet or chosen from the sheets that match FormType_Number. FrmFatora_Load first
' freezes layout and grid updates, then resolves the sheet and copies its settings into the
' Sheet_* fields, with ProgDr flags and TreeDr account defaults filling in. It then shows, hides
' and arranges controls and grid columns by document type, user rights and those settings. Later
' blocks overwrite what earlier ones set on shared controls such as GroupItemCost and the price
' columns, so block order decides the final layout. It ends by resetting the form through
' BtnNewFatore_Click and consuming the one-shot Selected* values set by the caller, while the
' Finally block releases the holds on every exit, including the early-close paths.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Text.Json
Imports System.Net.Http
Imports DevExpress.XtraBars
Imports TelvaBex.SilaServer
Imports ZaldaTor
Imports DevExpress.XtraEditors


Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Every early exit in this method is Me.Close followed by Exit Sub inside the Try. Each one
    ''' still runs the Finally block, so the grid update and the layout holds begun at the top are
    ''' released even when the form closes before it is ever shown.
    ''' </summary>
    Private Sub FrmFatora_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' ── تجميد عمليات نظام DevExpress أثناء تهيئة الحمولة (Hydration) ──
        HoldTotalsArrange()
        ' RevertElasticLayout and the HoldTotalsArrange call just above it pair with
        ' ReleaseElasticLayoutHold and ReleaseTotalsArrange at the end of the Finally block.
        ' Together with SuspendLayout they keep totals and layout from being rearranged after
        ' every single change made during the load.
        RevertElasticLayout()
        Me.SuspendLayout()
        ' Batches the many column visibility, index and option changes below into one grid
        ' refresh. GridView1.EndUpdate in the Finally block closes this batch, so an exception
        ' mid-load cannot leave the grid stuck in update mode.
        GridView1.BeginUpdate()

        Try
            ' dt3 ends up holding the chosen sheet as its first row. Every path below either fills
            ' it with at least one row or closes the form.
            Dim dt3 As New DataTable

            ' First path: the caller already named a sheet id. FormType_Number, SelectedSheetName
            ' and TblFatoraNo are then all taken from that sheet row, and any document type set by
            ' the caller is overwritten.
            If DocumentType_Sheet <> 0 Then
                dt3 = VelratoInvoiceStartupCache.GetSheetById(CLng(DocumentType_Sheet))
                If IsNothing(dt3) OrElse dt3.Rows.Count = 0 Then
                    XtraMessageBox.Show("يجـب تكوين دفـتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Me.Close()
                    Exit Sub
                Else
                    FormType_Number = OBJ.ToDec(dt3.Rows(0)("DocumentType"))
                    SelectedSheetName = dt3.Rows(0)("SheetName")
                    TblFatoraNo = dt3.Rows(0)("TblNoName")
                End If

            ElseIf FormType_Number <> 0 Then
                ' لـم يتم الإختيار من قبل بل تم تحميل الشاشة من القائمة الرئيسية حسب نوع الفاتورة
                ' لذلك يجب الذهاب إلى إختيار كود الدفتر
                Dim bookFilter = VelratoInvoiceStartupCache.BuildSheetUserFilter()
                ' Second path: only a document type is known. bookFilter is a SQL condition
                ' fragment that is appended both to this cached lookup and to the picker's Query
                ' text below, so both lists are built with the same filter.
                dt3 = VelratoInvoiceStartupCache.GetSheetsByFormType(CLng(FormType_Number), bookFilter)
                If IsNothing(dt3) OrElse dt3.Rows.Count = 0 Then
                    XtraMessageBox.Show("لا يـوجد دفـاتر لإختيـارها, يجـب إنشاء دفاتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Me.Close()
                    Exit Sub
                Else
                    ' DTCount drives the three outcomes below. Above 1 opens the picker, exactly 1
                    ' takes the row silently, and 0 was already handled by the close above.
                    Dim DTCount As Integer = dt3.Rows.Count
                    ' ترشيح الدفاتر على الجلسة
                    ' فرع واحد: نختار دفترًا واحدًا بصمت،
                    ' حتى لا يضطر مستخدم الفرع الواحد إلى اختيار الدفتر مرارًا وتكرارًا.
                    If DTCount > 1 AndAlso Not _forceBookPicker Then
                        ' With several sheets and no forced picker, SingleSessionBranchBook may
                        ' return the one row that belongs to the session branch, matched through
                        ' the BranchID column. When it does, dt3 becomes a one-row table and the
                        ' picker is skipped. A Nothing result leaves the full list and the picker
                        ' opens.
                        Dim bookRow = VelratoBranchScope.SingleSessionBranchBook(dt3, "BranchID")
                        If bookRow IsNot Nothing Then
                            ' Clone copies only the table schema. ImportRow then brings the row
                            ' across, because a DataRow that belongs to one table cannot be added
                            ' directly to another.
                            Dim clonedDt = dt3.Clone()
                            clonedDt.ImportRow(bookRow)
                            dt3 = clonedDt
                            DTCount = 1
                        End If
                    End If
                    ' _forceBookPicker is a one-shot request. It is cleared here whether or not it
                    ' was used, so the next load goes back to the silent single-branch choice
                    ' unless something sets it again.
                    _forceBookPicker = False
                    ' اشارة على أن بالإمكان تغيير الدفتر
                    If SilaBranchSession.Active() Then LblTitel.ToolTip = "انقر مرتين لاختيار دفتر آخر"
                    ' More than one candidate sheet is still left, so the user has to pick one in
                    ' FrmSearch.
                    If DTCount > 1 Then
                        Dim F1 As New FrmSearch
                        ' The picker gets both a Query string and a prebuilt DT. The query applies
                        ' the same DocumentType filter, bookFilter and BookOrderBy ordering that
                        ' produced dt3, with SheetID exposed as both i and no.
                        F1.Query = "SELECT SheetID AS i, SheetID AS no, SheetName AS name, TblNoName AS Col5" & _
                                   " FROM TblSheet WHERE Del<>1 AND DocumentType=" & FormType_Number & bookFilter & _
                                   VelratoInvoiceStartupCache.BookOrderBy("BranchID", "SheetID")
                        ' dtBooks mirrors the query's i/no/name/Col5 layout and adds Col6 for the
                        ' branch label. no carries SheetID and Col5 carries TblNoName, which
                        ' matches how ReturnedNo and ReturnedCol5 are read back after the dialog.
                        Dim dtBooks As New DataTable()
                        dtBooks.Columns.Add("i", GetType(Integer))
                        dtBooks.Columns.Add("no", GetType(Long))
                        dtBooks.Columns.Add("name", GetType(String))
                        dtBooks.Columns.Add("Col5", GetType(String))
                        dtBooks.Columns.Add("Col6", GetType(String))
                        ' One cache is passed to every BookBranchLabel call in this loop. Labels
                        ' stay empty when dt3 has no BranchID column or no branch session is
                        ' active.
                        Dim branchLabelCache As New Dictionary(Of Long, String)()
                        Dim hasBranchCol As Boolean = dt3.Columns.Contains("BranchID")
                        For Each book As DataRow In dt3.Rows
                            Dim brLabel As String = If(hasBranchCol AndAlso SilaBranchSession.Active(), VelratoBranchScope.BookBranchLabel(OBJ.ToDec(book("BranchID")), branchLabelCache), "")
                            ' Each sheet becomes one picker row with i fixed at 0. Example:
                            ' SheetID 12 in branch 3 becomes (0, 12, SheetName, TblNoName, label
                            ' for branch 3).
                            dtBooks.Rows.Add(0, CLng(OBJ.ToDec(book("SheetID"))), book("SheetName"), book("TblNoName"), brLabel)
                        Next
                        F1.DT = dtBooks
                        F1.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"
                        ' Sets the picker's caption and branch column before it is shown; its
                        ' height is fixed at 400.
                        VelratoBranchScope.ShowBookBranchColumn(F1)
                        F1.Height = 400
                        F1.Text = "الـرجـاء إخـتـيـار دفـتـر"
                        ' The Try/Finally disposes the modal dialog on every exit, including the
                        ' cancel path that closes this form.
                        Try
                            F1.ShowDialog()
                            ' A ReturnedNo of 0 means no sheet was chosen. The form closes instead
                            ' of opening without a sheet.
                            If F1.ReturnedNo = 0 Then
                                Me.Close()
                                Exit Sub
                            End If
                            DocumentType_Sheet = OBJ.ToDec(F1.ReturnedNo)
                            SelectedSheetName = F1.ReturnedName
                            TblFatoraNo = F1.ReturnedCol5
                        Finally
                            F1.Dispose()
                        End Try

                        ' The picker only hands back the id, name and number table. The full sheet
                        ' row is therefore fetched again by id, because the settings block below
                        ' reads many more columns from dt3's first row.
                        dt3 = VelratoInvoiceStartupCache.GetSheetById(CLng(DocumentType_Sheet))
                        If IsNothing(dt3) OrElse dt3.Rows.Count = 0 Then
                            XtraMessageBox.Show("يجـب إختـيار دفـتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Me.Close()
                            Exit Sub
                        End If
                    ElseIf DTCount = 1 Then
                        ' Exactly one sheet matches, either from the start or after the
                        ' single-branch narrowing, so it is taken without asking.
                        DocumentType_Sheet = OBJ.ToDec(dt3.Rows(0)("SheetID"))
                        SelectedSheetName = dt3.Rows(0)("SheetName")
                        TblFatoraNo = dt3.Rows(0)("TblNoName")
                    End If
                End If

            Else
                ' Third path: neither a sheet id nor a document type was given, so there is
                ' nothing to load.
                XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.Close()
                Exit Sub
            End If

            ' Final check shared by all paths. The sheet row, the document type, the sheet id and
            ' the number table name must all be present before any setting is read from the row.
            If IsNothing(dt3) OrElse dt3.Rows.Count = 0 Or FormType_Number = 0 Or DocumentType_Sheet = 0 Or TblFatoraNo = "" Then
                XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.Close()
                Exit Sub
            End If

            ' ── إقلاع سريع: تأجيل عناصر تحكم نوع الفاتورة ──
            If VelratoStartupPerformanceSwitches.InvoiceLazyBookPages Then
                If FormType_Number = 14 OrElse InvoiceExpenseUiApplies() Then InitializeInvoiceExpenseUi()
                If FormType_Number = 14 Then InitializeManufacturingBatchUi()
            End If

            ' IsSlahiaForm is read once here and later controls the expiry group, the expiry
            ' column and the expiry tab page.
            IsSlahiaForm = SilaExpiryDateSettings.IsEnabled()

            GroupControlSide.Width = 315

            ' DR2 is the resolved sheet row that all Sheet_* settings below are read from.
            Dim DR2 As DataRow = dt3.Rows(0)

            ' Sheet_BranchID is taken from the sheet row and passed, together with the sheet id,
            ' to the notice that is shown once.
            Sheet_BranchID = BookBranchOf(DR2)
            ShowBookBranchNoticeOnce(CLng(OBJ.ToDec(DocumentType_Sheet)), Sheet_BranchID)
            Sheet_StopFatoraQaid = OBJ.ToDec(DR2("StopFatoraQaid"))
            Sheet_StopFatoraCostSale = OBJ.ToDec(DR2("StopFatoraCostSale"))
            ' The posting account ids are read only when Sheet_StopFatoraQaid is 0; otherwise they
            ' keep their previous values. Each one follows the same rule: a non-zero sheet value
            ' wins, and 0 falls back to the program default in TreeDr. Example: TreeID_TotalPay of
            ' 0 on the sheet and 57 in TreeDr gives 57, while a sheet value of 40 gives 40.
            If Sheet_StopFatoraQaid = 0 Then
                Sheet_TreeID_AlKhasmAlMasmoh = OBJ.ToDec(DR2("TreeID_AlKhasmAlMasmoh"))
                If Sheet_TreeID_AlKhasmAlMasmoh = 0 Then Sheet_TreeID_AlKhasmAlMasmoh = TreeDr("TreeID_AlKhasmAlMasmoh")
                Sheet_TreeID_TotalPay = OBJ.ToDec(DR2("TreeID_TotalPay"))
                If Sheet_TreeID_TotalPay = 0 Then Sheet_TreeID_TotalPay = TreeDr("TreeID_TotalPay")
                Sheet_TreeID_MardodPay = OBJ.ToDec(DR2("TreeID_MardodPay"))
                If Sheet_TreeID_MardodPay = 0 Then Sheet_TreeID_MardodPay = TreeDr("TreeID_MardodPay")
                Sheet_TreeID_TotalShra = OBJ.ToDec(DR2("TreeID_TotalShra"))
                If Sheet_TreeID_TotalShra = 0 Then Sheet_TreeID_TotalShra = TreeDr("TreeID_TotalShra")

                Sheet_TreeID_AlKhasmAlMoktasab = OBJ.ToDec(DR2("TreeID_AlKhasmAlMoktasab"))
                If Sheet_TreeID_AlKhasmAlMoktasab = 0 Then Sheet_TreeID_AlKhasmAlMoktasab = TreeDr("TreeID_AlKhasmAlMoktasab")
                Sheet_TreeID_MardodShra = OBJ.ToDec(DR2("TreeID_MardodShra"))
                If Sheet_TreeID_MardodShra = 0 Then Sheet_TreeID_MardodShra = TreeDr("TreeID_MardodShra")
                Sheet_TreeID_MandobMasrof = OBJ.ToDec(DR2("TreeID_MandobMasrof"))
                If Sheet_TreeID_MandobMasrof = 0 Then Sheet_TreeID_MandobMasrof = TreeDr("TreeID_MandobMasrof")

                ' The cost-of-sale account also needs Sheet_StopFatoraCostSale to be 0, so it is
                ' resolved only when both stop flags are off.
                If Sheet_StopFatoraCostSale = 0 Then
                    Sheet_TreeID_CostSale = OBJ.ToDec(DR2("TreeID_CostSale"))
                    If Sheet_TreeID_CostSale = 0 Then Sheet_TreeID_CostSale = TreeDr("TreeID_CostSale")
                End If

                Sheet_TreeID_AlKhasmAlMoktasab1 = OBJ.ToDec(DR2("TreeID_AlKhasmAlMoktasab1"))
                If Sheet_TreeID_AlKhasmAlMoktasab1 = 0 Then Sheet_TreeID_AlKhasmAlMoktasab1 = TreeDr("TreeID_AlKhasmAlMoktasab1")

            End If

            ' Customer and supplier accounts are resolved outside the StopFatoraQaid check, using
            ' the same sheet-then-TreeDr fallback.
            Sheet_TreeID_Customer = OBJ.ToDec(DR2("TreeID_Customer"))
            If Sheet_TreeID_Customer = 0 Then Sheet_TreeID_Customer = TreeDr("TreeID_Customer")
            Sheet_TreeID_Supplier = OBJ.ToDec(DR2("TreeID_Supplier"))
            If Sheet_TreeID_Supplier = 0 Then Sheet_TreeID_Supplier = TreeDr("TreeID_Supplier")
            ' FatoraTree has no TreeDr fallback, so a sheet value of 0 stays 0.
            Sheet_TreeID_FatoraTree = OBJ.ToDec(DR2("TreeID_FatoraTree"))
            If Sheet_TreeID_FatoraTree = 0 Then Sheet_TreeID_FatoraTree = 0

            Sheet_TreeID_FatoraTree2 = OBJ.ToDec(DR2("TreeID_FatoraTree2"))
            ' Only positive, distinct roots are kept. Example: FatoraTree 5 and FatoraTree2 5 give
            ' {5}, 0 and 7 give {7}, and 0 and 0 give an empty array.
            _explicitInvoiceAccountRoots = {Sheet_TreeID_FatoraTree, Sheet_TreeID_FatoraTree2}.Where(Function(id) id > 0).Distinct().ToArray()

            Sheet_TreeID_FatoraTreeMasrof = OBJ.ToDec(DR2("TreeID_FatoraTreeMasrof"))
            ' The second account root is copied unfiltered, so 0 passes through as 0.
            _explicitSecondAccountRoot = Sheet_TreeID_FatoraTreeMasrof

            Sheet_Fatora_DeviceFix = OBJ.ToDec(DR2("Fatora_DeviceFix"))
            ' FatoraAddSarNisba and FatoraMandobSarNisba are kept as text through ToString, so a
            ' DBNull cell becomes an empty string rather than raising an error.
            Sheet_FatoraAddSarNisba = DR2("FatoraAddSarNisba").ToString()
            Sheet_FatoraSarType = OBJ.ToDec(DR2("FatoraSarType"))


            Sheet_FatoraStoreID = OBJ.ToDec(DR2("FatoraStoreID"))

            Sheet_FatoraEntajStoreID = OBJ.ToDec(DR2("FatoraEntajStoreID"))

            Sheet_FatoraCurrID = OBJ.ToDec(DR2("FatoraCurrID"))
            Sheet_FatoraTreeCostID = OBJ.ToDec(DR2("FatoraTreeCostID"))
            Sheet_FatoraTreeID_Mandob = OBJ.ToDec(DR2("FatoraTreeID_Mandob"))
            Sheet_FatoraMandobSarNisba = DR2("FatoraMandobSarNisba").ToString()
            Sheet_AllowFatoraItemGroupSheet = OBJ.ToDec(DR2("AllowFatoraItemGroupSheet"))
            Sheet_Fatora_Hajez = OBJ.ToDec(DR2("Fatora_Hajez"))
            Sheet_Fatora_POS = OBJ.ToDec(DR2("Fatora_POS"))
            ' تنسيق الترقيم / البادئة للمستند
            Sheet_NumberPrefix = If(DR2.Table.Columns.Contains("NumberPrefix"), DR2("NumberPrefix").ToString().Trim(), "")
            ' NumberPrefix is read behind a column check, so a sheet table without that column
            ' gives an empty prefix. The prefix has to be set before ApplyBookNumberingFields
            ' runs.
            ApplyBookNumberingFields()

            Sheet_Fatora_Masrof = OBJ.ToDec(DR2("Fatora_Masrof"))
            Sheet_StopUserHistory = OBJ.ToDec(DR2("StopUserHistory"))
            Sheet_FatoraNaqdyAjel = OBJ.ToDec(DR2("FatoraNaqdyAjel"))
            ' The bottom note is kept as text, so DBNull becomes an empty string.
            Sheet_FatoraBottomNote = DR2("FatoraBottomNote").ToString()

            Sheet_StopFatoraHaraka = OBJ.ToDec(DR2("StopFatoraHaraka"))

            Sheet_DocumentSing = DR2("DocumentSing").ToString()

            ' Pattern for the flags that follow: a ProgDr value of 1 forces the flag on for every
            ' sheet, and any other program value defers to the sheet's own column. The program can
            ' therefore switch a feature on everywhere but cannot switch it off for a sheet that
            ' enables it. Example: ProgDr 0 with sheet 1 gives 1, and ProgDr 1 with sheet 0 gives
            ' 1.
            If OBJ.ToDec(ProgDr("StopAutoSelectUnity")) = 1 Then
                Sheet_StopAutoSelectUnity = OBJ.ToDec(ProgDr("StopAutoSelectUnity"))
            Else
                Sheet_StopAutoSelectUnity = OBJ.ToDec(DR2("StopAutoSelectUnity"))
            End If
            If OBJ.ToDec(ProgDr("SkipSetItemOrHesabMelsavel")) = 1 Then
                Sheet_SkipSetItemOrHesabMelsavel = OBJ.ToDec(ProgDr("SkipSetItemOrHesabMelsavel"))
            Else
                Sheet_SkipSetItemOrHesabMelsavel = OBJ.ToDec(DR2("SkipSetItemOrHesabMelsavel"))
            End If
            If OBJ.ToDec(ProgDr("SkipCheackItemMelsavel")) = 1 Then
                Sheet_SkipCheackItemMelsavel = OBJ.ToDec(ProgDr("SkipCheackItemMelsavel"))
            Else
                Sheet_SkipCheackItemMelsavel = OBJ.ToDec(DR2("SkipCheackItemMelsavel"))
            End If
            ' The ShowAlbaad column feeds Sheet_ShowCysarex, which later decides the GroupCysarex
            ' group, the print-as-group button and the measurement columns.
            If OBJ.ToDec(ProgDr("ShowAlbaad")) = 1 Then
                Sheet_ShowCysarex = OBJ.ToDec(ProgDr("ShowAlbaad"))
            Else
                Sheet_ShowCysarex = OBJ.ToDec(DR2("ShowAlbaad"))
            End If

            If OBJ.ToDec(ProgDr("ChFatoraBarcode")) = 1 Then
                Sheet_ChFatoraBarcode = OBJ.ToDec(ProgDr("ChFatoraBarcode"))
            Else
                Sheet_ChFatoraBarcode = OBJ.ToDec(DR2("ChFatoraBarcode"))
            End If
            If OBJ.ToDec(ProgDr("ChFatoraLiveEnter")) = 1 Then
                Sheet_ChFatoraLiveEnter = OBJ.ToDec(ProgDr("ChFatoraLiveEnter"))
            Else
                Sheet_ChFatoraLiveEnter = OBJ.ToDec(DR2("ChFatoraLiveEnter"))
            End If
            If OBJ.ToDec(ProgDr("NewAfterSave")) = 1 Then
                Sheet_NewAfterSave = OBJ.ToDec(ProgDr("NewAfterSave"))
            Else
                Sheet_NewAfterSave = OBJ.ToDec(DR2("NewAfterSave"))
            End If
            If OBJ.ToDec(ProgDr("PrintAfterSave")) = 1 Then
                Sheet_PrintAfterSave = OBJ.ToDec(ProgDr("PrintAfterSave"))
            Else
                Sheet_PrintAfterSave = OBJ.ToDec(DR2("PrintAfterSave"))
            End If
            If OBJ.ToDec(ProgDr("PrintFatoraDirect")) = 1 Then
                Sheet_PrintFatoraDirect = OBJ.ToDec(ProgDr("PrintFatoraDirect"))
            Else
                Sheet_PrintFatoraDirect = OBJ.ToDec(DR2("PrintFatoraDirect"))
            End If
            If OBJ.ToDec(ProgDr("ShowMaxUnityKmia")) = 1 Then
                Sheet_ShowMaxUnityKmia = OBJ.ToDec(ProgDr("ShowMaxUnityKmia"))
            Else
                Sheet_ShowMaxUnityKmia = OBJ.ToDec(DR2("ShowMaxUnityKmia"))
            End If
            ' The hotel flag comes from the sheet only. The restaurant flag below uses the
            ' override pattern but reads a differently named program column, SystemEdit_Resturant.
            Sheet_Fatora_Hotel = OBJ.ToDec(DR2("Fatora_Hotel"))
            If OBJ.ToDec(ProgDr("SystemEdit_Resturant")) = 1 Then
                Sheet_Fatora_Resturant = OBJ.ToDec(ProgDr("SystemEdit_Resturant"))
            Else
                Sheet_Fatora_Resturant = OBJ.ToDec(DR2("Fatora_Resturant"))
            End If
            ' A positive program PaperType is shifted down by one before use. Example: program
            ' value 1 gives paper type 0 and 3 gives 2, while a program value of 0 uses the
            ' sheet's PaperType unchanged.
            If OBJ.ToDec(ProgDr("PaperType")) > 0 Then
                Sheet_PaperType = OBJ.ToDec(ProgDr("PaperType")) - 1
            Else
                Sheet_PaperType = OBJ.ToDec(DR2("PaperType"))
            End If
            ' The shortcut-button flag used for the layout follows Fatora_POS alone: 1 when the
            ' sheet is POS, otherwise 0. The stored ShowUserShortCutButton setting goes into the
            ' separate Legacy field through the usual override pattern.
            Sheet_ShowUserShortCutButton = If(Sheet_Fatora_POS = 1, 1, 0)
            If OBJ.ToDec(ProgDr("ShowUserShortCutButton")) = 1 Then
                Sheet_ShowUserShortCutButtonLegacy = OBJ.ToDec(ProgDr("ShowUserShortCutButton"))
            Else
                Sheet_ShowUserShortCutButtonLegacy = OBJ.ToDec(DR2("ShowUserShortCutButton"))
            End If
            If OBJ.ToDec(ProgDr("HideFatoraDetails")) = 1 Then
                Sheet_HideFatoraDetails = OBJ.ToDec(ProgDr("HideFatoraDetails"))
            Else
                Sheet_HideFatoraDetails = OBJ.ToDec(DR2("HideFatoraDetails"))
            End If
            If OBJ.ToDec(ProgDr("ShowSadadForm")) = 1 Then
                Sheet_ShowSadadForm = OBJ.ToDec(ProgDr("ShowSadadForm"))
            Else
                Sheet_ShowSadadForm = OBJ.ToDec(DR2("ShowSadadForm"))
            End If
            ' The delivery-print flag is read from the sheet only, with no program override.
            Sheet_PrintFatoraTaslem = OBJ.ToDec(DR2("PrintFatoraTaslem"))

            ' _gridMoveSerialAccess is cleared before the grid is reconfigured. Row auto height is
            ' then chosen from the current row count, and the minimum row height is applied after
            ' it.
            _gridMoveSerialAccess = Nothing
            GridView1.OptionsView.RowAutoHeight = GridMoveRowAutoHeightWanted(GridView1.RowCount)
            ApplyInvoiceMinimumRowHeight()


            ' One memo editor is shared by the item name and item description columns. With
            ' WordWrap set, long text wraps inside the cell instead of being cut off.
            Dim RepositoryMemo As New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()

            For Each Col1 As DevExpress.XtraGrid.Columns.GridColumn In GridView1.Columns
                If Col1.Name = colItemName.Name OrElse _
                   Col1.Name = colItemBayan.Name Then
                    Col1.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
                    Col1.ColumnEdit = RepositoryMemo
                End If
            Next


            ' Expiry dates in the grid are shown as DateTime values using the system-wide
            ' SysDateFormat string.
            With GridView1.Columns.ColumnByName(colSlahiaDate.Name)
                .DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
                .DisplayFormat.FormatString = SysDateFormat
            End With


            ' ForceInitialize makes the grid build its view and columns now, before footer
            ' summaries are attached and column positions are set below.
            GridControl1.ForceInitialize()

            GridView1.OptionsView.ShowFooter = True
            ' Removing the handler before adding it keeps exactly one subscription if this load
            ' code runs more than once on the same form. RemoveHandler on a handler that is not
            ' attached does nothing.
            RemoveHandler GridView1.CustomSummaryCalculate, AddressOf Me.GridView1_CustomSummaryCalculate
            AddHandler GridView1.CustomSummaryCalculate, AddressOf Me.GridView1_CustomSummaryCalculate
            ' A Custom summary type makes these footer values come from
            ' GridView1_CustomSummaryCalculate instead of a built-in aggregate. MontajItemNisba
            ' shows one decimal and a percent sign, so 12.46 appears as 12.5 %, and ItemCost shows
            ' three decimals.
            GridView1.Columns(colMontajItemNisba.FieldName).SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.Custom
            GridView1.Columns(colMontajItemNisba.FieldName).SummaryItem.DisplayFormat = "{0:n1} %"


            GridView1.Columns(colItemCost.FieldName).SummaryItem.SummaryType = DevExpress.Data.SummaryItemType.Custom
            GridView1.Columns(colItemCost.FieldName).SummaryItem.DisplayFormat = "{0:n3}"


            ' In barcode mode the item id column is hidden and the default barcode column is moved
            ' to the first visible position.
            If Sheet_ChFatoraBarcode = 1 Then
                GridView1.Columns.ColumnByName(colItemID.Name).Visible = False
                GridView1.Columns.ColumnByName(colDefultItemBarcode.Name).VisibleIndex = 0
            End If

            GridView1.Columns.ColumnByName(colGridIndex.Name).Visible = False
            GridView1.Columns.ColumnByName(colGridIndex.Name).VisibleIndex = 0

            ' Per-type setup. Types 10, 15 and 16 run without the FormAccess check. Type 14 checks
            ' a fixed access name, and the others check the name held in Me.Tag. Sales-side types
            ' use FatoraGarmetraPayShraType index 0, and purchase-side types use index 1.
            If FormType_Number = 1 Then
                ' فاتورة مبيعات
                Dim msg As String = "عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام"
                ' Access is checked against the access name held in Me.Tag. A False result shows a
                ' warning and closes the form before any layout for this type is applied.
                If GlobalVariables.FormAccess(CType(Me.Tag, String), False) = False Then
                    XtraMessageBox.Show(msg, "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Me.Close()
                    Exit Sub
                Else
                    LblTitel.Text = SelectedSheetName
                    ' Each type paints the title with its own colour. TempTreeParentID is
                    ' "Customer" for types 1, 3 and 5/17, "Supplier" for 2, 4 and 13/18, and empty
                    ' for 6, 10 and 14; types 15 and 16 leave it unchanged.
                    VelratoWorkspaceThemeHelper.ApplySemanticBackground(LblTitel, Color.MediumSeaGreen)
                    TempTreeParentID = "Customer"
                    GroupItemCost.Visible = False
                    LabelSar.Text = "سعر البيع :"
                    FatoraPayShraName.Enabled = False
                    FatoraPayShraType.Enabled = False
                    FatoraPayShraType.Text = ""
                    BtnMardodPayShra.Visible = True
                    BtnMardodPayShra.ToolTip = "فاتورة مردودات مبيعات"
                    FatoraGarmetraPayShraType.SelectedIndex = 0
                    ' With Sheet_Fatora_Masrof = 1 a second account group is shown and its two
                    ' captions name the two sides of the entry. Types 1, 4 and 5/17 use one order
                    ' of the captions, while types 2, 3 and 13/18 use the reverse, so type 3
                    ' mirrors type 1 and type 4 mirrors type 2.
                    If Sheet_Fatora_Masrof = 1 Then
                        GroupTree2.Visible = True
                        LblTreeName.Text = "الحساب المدين :"
                        LblTreeName_2.Text = "الحساب الدائن :"
                    Else
                        GroupTree2.Visible = False
                        LblTreeName.Text = "اسم الحساب :"
                    End If

                    GridView1.Columns.ColumnByName(colItemCost.Name).Visible = False

                    ' A user whose ChangeSarPay is 0 cannot edit the price field. The same check
                    ' is repeated for types 3, 14 and 15.
                    If Not IsNothing(UserDr) AndAlso UserDr("ChangeSarPay") = 0 Then CurrSar.ReadOnly = True

                End If
            ElseIf FormType_Number = 2 Then
                ' فاتورة مشتريات
                Dim msg As String = "عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام"
                If GlobalVariables.FormAccess(CType(Me.Tag, String), False) = False Then
                    XtraMessageBox.Show(msg, "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Me.Close()
                    Exit Sub
                Else
                    LblTitel.Text = SelectedSheetName
                    VelratoWorkspaceThemeHelper.ApplySemanticBackground(LblTitel, Color.LightCoral)
                    TempTreeParentID = "Supplier"
                    ' Purchase-side setup: price entry is enabled, the item cost group is shown,
                    ' and the convert button becomes available.
                    GroupSar.Enabled = True
                    GroupItemCost.Visible = True
                    BtnConvertToFatoraPay.Visible = True
                    LabelSar.Text = "سعر الشراء :"
                    FatoraPayShraName.Enabled = False
                    FatoraPayShraType.Enabled = False
                    FatoraPayShraType.Text = ""
                    BtnMardodPayShra.Visible = True
                    BtnMardodPayShra.ToolTip = "فاتورة مردودات مشتريات"
                    FatoraGarmetraPayShraType.SelectedIndex = 1
                    ' New-barcode item entry is offered only on this type, and only when barcode
                    ' mode is on.
                    If Sheet_ChFatoraBarcode = 1 Then
                        BtnAddNewItemBarocde.Visible = True
                        BarEntryNewBarcodeItem.Visibility = BarItemVisibility.Always
                    End If
                    ' The group-creation bar item appears here and for type 16 when
                    ' Sheet_ShowCysarex is 1.
                    If Sheet_ShowCysarex = 1 Then BarCreateHozma.Visibility = BarItemVisibility.Always
                    If Sheet_Fatora_Masrof = 1 Then
                        GroupTree2.Visible = True
                        LblTreeName.Text = "الحساب الدائن :"
                        LblTreeName_2.Text = "الحساب المدين :"
                    Else
                        GroupTree2.Visible = False
                        LblTreeName.Text = "اسم الحساب :"
                    End If
                    ' The cost and both pay-price columns are shown with capped widths. Types 4
                    ' and 6 repeat the same widths.
                    GridView1.Columns.ColumnByName(colItemCost.Name).Visible = True
                    GridView1.Columns.ColumnByName(colItemCost.Name).MaxWidth = 110
                    GridView1.Columns.ColumnByName(colItemSarPay.Name).Visible = True
                    GridView1.Columns.ColumnByName(colItemSarPay.Name).MaxWidth = 85
                    GridView1.Columns.ColumnByName(colItemSarPayJ.Name).Visible = True
                    GridView1.Columns.ColumnByName(colItemSarPayJ.Name).MaxWidth = 85
                End If
            ElseIf FormType_Number = 3 Then
                ' فاتورة مردودات مبيعات
                Dim msg As String = "عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام"
                If GlobalVariables.FormAccess(CType(Me.Tag, String), False) = False Then
                    XtraMessageBox.Show(msg, "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Me.Close()
                    Exit Sub
                Else
                    ' FormTypeMardod_Number records the type this one is linked to: 1 here for
                    ' type 3, and 2 for type 4 below.
                    FormTypeMardod_Number = 1
                    LblTitel.Text = SelectedSheetName
                    VelratoWorkspaceThemeHelper.ApplySemanticBackground(LblTitel, Color.LightGoldenrodYellow)
                    TempTreeParentID = "Customer"
                    GroupItemCost.Visible = False
                    LabelSar.Text = "سعر البيع :"
                    FatoraPayShraName.Enabled = False
                    FatoraPayShraType.Enabled = False
                    FatoraPayShraType.Text = ""
                    FatoraGarmetraPayShraType.SelectedIndex = 0
                    If Sheet_Fatora_Masrof = 1 Then
                        GroupTree2.Visible = True
                        LblTreeName.Text = "الحساب الدائن :"
                        LblTreeName_2.Text = "الحساب المدين :"
                    Else
                        GroupTree2.Visible = False
                        LblTreeName.Text = "اسم الحساب :"
                    End If

                    GridView1.Columns.ColumnByName(colItemCost.Name).Visible = False
                    If Not IsNothing(UserDr) AndAlso UserDr("ChangeSarPay") = 0 Then CurrSar.ReadOnly = True
                End If
            ElseIf FormType_Number = 4 Then
                ' فاتورة مردودات مشتريات
                Dim msg As String = "عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام"
                If GlobalVariables.FormAccess(CType(Me.Tag, String), False) = False Then
                    XtraMessageBox.Show(msg, "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Me.Close()
                    Exit Sub
                Else
                    FormTypeMardod_Number = 2
                    LblTitel.Text = SelectedSheetName
                    VelratoWorkspaceThemeHelper.ApplySemanticBackground(LblTitel, Color.LightSalmon)
                    TempTreeParentID = "Supplier"
                    GroupSar.Enabled = True
                    GroupItemCost.Visible = True
                    LabelSar.Text = "سعر الشراء :"
                    FatoraPayShraName.Enabled = False
                    FatoraPayShraType.Enabled = False
                    FatoraPayShraType.Text = ""
                    FatoraGarmetraPayShraType.SelectedIndex = 1
                    If Sheet_Fatora_Masrof = 1 Then
                        GroupTree2.Visible = True
                        LblTreeName.Text = "الحساب المدين :"
                        LblTreeName_2.Text = "الحساب الدائن :"
                    Else
                        GroupTree2.Visible = False
                        LblTreeName.Text = "اسم الحساب :"
                    End If

                    GridView1.Columns.ColumnByName(colItemCost.Name).Visible = True
                    GridView1.Columns.ColumnByName(colItemCost.Name).MaxWidth = 110
                    GridView1.Columns.ColumnByName(colItemSarPay.Name).Visible = True
                    GridView1.Columns.ColumnByName(colItemSarPay.Name).MaxWidth = 85
                    GridView1.Columns.ColumnByName(colItemSarPayJ.Name).Visible = True
                    GridView1.Columns.ColumnByName(colItemSarPayJ.Name).MaxWidth = 85
                End If

            ElseIf FormType_Number = 5 Or FormType_Number = 17 Then
                ' فاتورة نهائية للمبيعات / فاتورة طلب مشتريات
                Dim msg As String = "عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام"
                If GlobalVariables.FormAccess(CType(Me.Tag, String), False) = False Then
                    XtraMessageBox.Show(msg, "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Me.Close()
                    Exit Sub
                Else
                    LblTitel.Text = SelectedSheetName
                    VelratoWorkspaceThemeHelper.ApplySemanticBackground(LblTitel, Color.LightSteelBlue)
                    TempTreeParentID = "Customer"
                    ' The same final-save button is shown for types 5/17 and 13/18. Its Tag,
                    ' "FinalFatoraPay" here and "FinalFatoraShra" below, distinguishes the two
                    ' groups.
                    BtnSaveAsFinalFatora.Visible = True
                    BtnSaveAsFinalFatora.Tag = "FinalFatoraPay"
                    GroupItemCost.Visible = False
                    LabelSar.Text = "سعر البيع :"
                    FatoraPayShraName.Enabled = False
                    FatoraPayShraType.Enabled = False
                    FatoraPayShraType.Text = ""
                    FatoraGarmetraPayShraType.SelectedIndex = 0
                    If Sheet_Fatora_Masrof = 1 Then
                        GroupTree2.Visible = True
                        LblTreeName.Text = "الحساب المدين :"
                        LblTreeName_2.Text = "الحساب الدائن :"
                    Else
                        GroupTree2.Visible = False
                        LblTreeName.Text = "اسم الحساب :"
                    End If
                    GridView1.Columns.ColumnByName(colItemCost.Name).Visible = False
                End If
            ElseIf FormType_Number = 13 Or FormType_Number = 18 Then
                ' فاتورة نهائية للمشتريات / فاتورة طلب مشتريات
                Dim msg As String = "عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام"
                If GlobalVariables.FormAccess(CType(Me.Tag, String), False) = False Then
                    XtraMessageBox.Show(msg, "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Me.Close()
                    Exit Sub
                Else
                    LblTitel.Text = SelectedSheetName
                    VelratoWorkspaceThemeHelper.ApplySemanticBackground(LblTitel, Color.LightBlue)
                    TempTreeParentID = "Supplier"
                    BtnSaveAsFinalFatora.Visible = True
                    BtnSaveAsFinalFatora.Tag = "FinalFatoraShra"
                    GroupItemCost.Visible = False
                    LabelSar.Text = "سعر الشراء :"
                    FatoraPayShraName.Enabled = False
                    FatoraPayShraType.Enabled = False
                    FatoraPayShraType.Text = ""
                    FatoraGarmetraPayShraType.SelectedIndex = 1
                    If Sheet_Fatora_Masrof = 1 Then
                        GroupTree2.Visible = True
                        LblTreeName.Text = "الحساب الدائن :"
                        LblTreeName_2.Text = "الحساب المدين :"
                    Else
                        GroupTree2.Visible = False
                        LblTreeName.Text = "اسم الحساب :"
                    End If
                    GridView1.Columns.ColumnByName(colItemCost.Name).Visible = False
                End If
            ElseIf FormType_Number = 10 Then
                ' فاتورة تبادل بضاعة / فاتورة تسوية مخزون
                LblTitel.Text = SelectedSheetName
                ' Type 10 runs without an access check. It hides prices, totals and the price
                ' columns, and locks those columns out of the column chooser. GroupStore is moved
                ' to the top-left corner and brought to the front together with GroupButton.
                VelratoWorkspaceThemeHelper.ApplySemanticBackground(LblTitel, Color.Orange)
                TempTreeParentID = ""
                GroupSar.Enabled = False
                GroupTotal.Visible = False : GroupDefultCurrQema.Visible = False
                TreeCostName.Enabled = False
                GroupStore.Left = 5
                GroupStore.Top = 0
                GroupStore.Visible = True
                GroupStore.BringToFront()
                GroupButton.BringToFront()
                LabelControl18.Visible = False
                CurrSar.Enabled = False
                Sum.Enabled = False
                ItemSar.Enabled = False
                ItemSarJ.Enabled = False
                ItemSarJJ.Enabled = False
                GroupItemCost.Visible = False
                CurrFatoraAlkhasm.Enabled = False
                GridView1.Columns.ColumnByName(colCurrSar.Name).Visible = False
                GridView1.Columns.ColumnByName(colSum.Name).Visible = False
                LabelSar.Text = "الـسـعر :"
                FatoraPayShraName.Enabled = False
                FatoraPayShraType.Enabled = False
                FatoraPayShraType.Text = ""
                FatoraGarmetraPayShraName.Enabled = False
                FatoraGarmetraPayShraType.SelectedIndex = 0
                GroupSar.Visible = False
                GroupSlahiaDate.Visible = False
                GroupPrice.Visible = False
                GroupItemCost.Visible = False
                GroupTotal.Visible = False
                GridView1.Columns.ColumnByName(colCurrSar.Name).Visible = False
                ' With AllowShowHide set to False, the column chooser cannot bring these hidden
                ' columns back.
                GridView1.Columns.ColumnByName(colCurrSar.Name).OptionsColumn.AllowShowHide = False
                GridView1.Columns.ColumnByName(colSum.Name).Visible = False
                GridView1.Columns.ColumnByName(colSum.Name).OptionsColumn.AllowShowHide = False
                TreeMelsavel.Visible = False
                ChHideTreeMelsavel.Visible = False
                GridView1.Columns.ColumnByName(colItemCost.Name).Visible = False
            ElseIf FormType_Number = 6 Then
                ' فاتورة تكلفة بضاعة
                Dim msg As String = "عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام"
                If GlobalVariables.FormAccess(CType(Me.Tag, String), False) = False Then
                    XtraMessageBox.Show(msg, "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Me.Close()
                    Exit Sub
                Else
                    LblTitel.Text = SelectedSheetName
                    VelratoWorkspaceThemeHelper.ApplySemanticBackground(LblTitel, Color.LightGray)
                    TempTreeParentID = ""
                    GroupSar.Enabled = True
                    GroupItemCost.Visible = True
                    LabelSar.Text = "سعر التكلفة :"
                    FatoraPayShraName.Enabled = False
                    FatoraPayShraType.Enabled = False
                    FatoraPayShraType.Text = ""
                    FatoraGarmetraPayShraType.SelectedIndex = 1
                    GridView1.Columns.ColumnByName(colItemCost.Name).Visible = True
                    GridView1.Columns.ColumnByName(colItemCost.Name).MaxWidth = 110
                    GridView1.Columns.ColumnByName(colItemSarPay.Name).Visible = True
                    GridView1.Columns.ColumnByName(colItemSarPay.Name).MaxWidth = 85
                    GridView1.Columns.ColumnByName(colItemSarPayJ.Name).Visible = True
                    GridView1.Columns.ColumnByName(colItemSarPayJ.Name).MaxWidth = 85
                End If
            ElseIf FormType_Number = 14 Then
                ' أمر شغل
                Dim msg As String = "عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام"
                ' Type 14 checks a fixed access name instead of Me.Tag, so the access it needs
                ' does not depend on how the form was opened.
                If GlobalVariables.FormAccess("أوامر العمل", False) = False Then
                    XtraMessageBox.Show(msg, "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Me.Close()
                    Exit Sub
                Else
                    LblTitel.Text = SelectedSheetName
                    VelratoWorkspaceThemeHelper.ApplySemanticBackground(LblTitel, Color.Gainsboro)
                    TempTreeParentID = ""
                    TreeName.Enabled = False
                    GroupEntaj.Left = 3
                    ' GroupEntaj is placed at the left edge, offset from the top by
                    ' InvoiceMinimumRowHeight, and shown above the other controls.
                    GroupEntaj.Top = InvoiceMinimumRowHeight
                    GroupEntaj.Visible = True
                    GroupEntaj.BringToFront()
                    GroupItemCost.Visible = False
                    LabelControl18.Visible = False
                    LabelSar.Text = "الـسـعر :"
                    FatoraPayShraName.Enabled = False
                    FatoraPayShraType.Enabled = False
                    FatoraPayShraType.Text = ""
                    FatoraGarmetraPayShraType.SelectedIndex = 0
                    GridView1.Columns.ColumnByName(colItemCost.Name).Visible = False
                    If Not IsNothing(UserDr) AndAlso UserDr("ChangeSarPay") = 0 Then CurrSar.ReadOnly = True
                End If
            ElseIf FormType_Number = 15 Then
                ' اذن صرف
                LblTitel.Text = SelectedSheetName
                ' Types 15 and 16 run without an access check. They are the only types that enable
                ' FatoraPayShraName and FatoraPayShraType and select the first entry; all other
                ' types disable them and clear the text.
                VelratoWorkspaceThemeHelper.ApplySemanticBackground(LblTitel, Color.LightGreen)
                GroupItemCost.Visible = False
                LabelSar.Text = "الـسـعر :"
                FatoraPayShraName.Enabled = True
                FatoraPayShraType.Enabled = True
                FatoraPayShraType.SelectedIndex = 0
                FatoraGarmetraPayShraType.SelectedIndex = 0
                GridView1.Columns.ColumnByName(colItemCost.Name).Visible = False
                If Not IsNothing(UserDr) AndAlso UserDr("ChangeSarPay") = 0 Then CurrSar.ReadOnly = True
            ElseIf FormType_Number = 16 Then
                ' اذن دخول
                LblTitel.Text = SelectedSheetName
                VelratoWorkspaceThemeHelper.ApplySemanticBackground(LblTitel, Color.AliceBlue)
                GroupSar.Enabled = True
                GroupItemCost.Visible = True
                BtnConvertToFatoraPay.Visible = True
                ' Type 16 reuses the convert button with its own tooltip and shows the item cost
                ' group.
                BtnConvertToFatoraPay.ToolTip = "تحويل إلى إذن صرف"
                LabelSar.Text = "الـسـعر :"
                FatoraPayShraName.Enabled = True
                FatoraPayShraType.Enabled = True
                FatoraPayShraType.SelectedIndex = 0
                FatoraGarmetraPayShraType.SelectedIndex = 0
                If Sheet_ShowCysarex = 1 Then BarCreateHozma.Visibility = BarItemVisibility.Always
            End If

            ' The work-order button can appear for type 2 only when FatoraType's current index is
            ' 2, and for types 5 and 17 regardless. In every case the work-orders dimension must
            ' also be visible.
            If (FormType_Number = 2 And FatoraType.SelectedIndex = 2) Or _
                FormType_Number = 5 Or _
                FormType_Number = 17 Then
                ' Work-order usage dims only inside the Work_orders module scope.
                If SilaReportDimensions.WorkOrdersVisible() Then BtnGarmetraAmal.Visible = True
            End If

            ' SystemType 5 hides the cash, statement, receipt and convert buttons, overriding any
            ' earlier per-type Visible setting.
            If OBJ.ToDec(ProgDr("SystemType")) = 5 Then 'نظام محلات الكترونيات
                BtnKhazena.Visible = False
                BtnKashfHesab.Visible = False
                BtnEsal.Visible = False
                BtnConvertToFatoraPay.Visible = False
            End If

            ' Three-way layout for the details area. Types 3 and 4 show only their linked-invoice
            ' tab, POS sheets show the shortcut group instead of the tab control, and all others
            ' show the tab control opened at the search tab.
            If FormType_Number = 3 Or FormType_Number = 4 Then
                If FormType_Number = 3 Then
                    XtraTabPageMardodat.Text = "بيانات فاتورة المبيعات"
                    XtraTabPageMardodat.Tag = "بيانات فاتورة المبيعات"
                ElseIf FormType_Number = 4 Then
                    XtraTabPageMardodat.Text = "بيانات فاتورة المشتريات"
                    XtraTabPageMardodat.Tag = "بيانات فاتورة المشتريات"
                End If
                XtraTabControlDetails.Visible = True
                XtraTabPageMardodat.PageVisible = True
                XtraTabControlDetails.SelectedTabPage = XtraTabPageMardodat

                XtraTabPageStore.PageVisible = False
                XtraTabPageUnity.PageVisible = False
                XtraTabPageSlahiaDate.PageVisible = False
                XtraTabPageDeviceData.PageVisible = False
                GroupShortCutButon.Visible = False

            ElseIf Sheet_ShowUserShortCutButton = 1 Then
                GroupShortCutButon.Visible = True
                XtraTabControlDetails.Visible = False
            ElseIf Sheet_ShowUserShortCutButton = 1 Then
                GroupShortCutButon.Visible = True
                XtraTabControlDetails.Visible = False
            Else
                ' The expiry tab is hidden here when expiry tracking is off; in the other branches
                ' it is left unchanged.
                If IsSlahiaForm = False Then XtraTabPageSlahiaDate.PageVisible = False
                XtraTabControlDetails.Visible = True
                XtraTabControlDetails.SelectedTabPage = XtraTabPageFatoraSearch
                GroupShortCutButon.Visible = False

            End If

            ' Both helpers run after tab visibility has been settled, so they act on the final set
            ' of visible tab pages.
            ApplyInpatientDispenseTab()

            ApplyInvoiceAdmissionPicker()

            ' Example: a type 1 POS sheet gives True, and GridControl7 moves into
            ' GroupShortCutButon. A type 3 POS sheet gives False, as does any non-POS sheet, and
            ' the grid fills the search tab. This matches the tab block above, which shows the
            ' shortcut group in exactly the True case.
            Dim ShowGrid2 As Boolean = (FormType_Number <> 3 AndAlso FormType_Number <> 4 AndAlso Sheet_ShowUserShortCutButton = 1)

            If ShowGrid2 = False Then
                GridControl7.Parent = XtraTabPageFatoraSearch
                GridControl7.Dock = System.Windows.Forms.DockStyle.Fill
                GridControl7.BringToFront()
            ElseIf ShowGrid2 = True Then
                GridControl7.Parent = GroupShortCutButon
                GridControl7.Dock = System.Windows.Forms.DockStyle.Fill
                GridControl7.BringToFront()
            End If


            ' The HTTP client and the smart-device controls are set up only when the program's URL
            ' value is present, not blank and not "0". The client sends TOKEN in a Bearer
            ' Authorization header, and the side panel is made taller to fit GroupSmartDevice.
            Dim CodeHA = ProgDr("HomeAssistantURL")
            If Not (IsNothing(CodeHA) OrElse CodeHA.ToString.Trim = "" OrElse CodeHA = "0") Then
                client = New HttpClient()
                client.DefaultRequestHeaders.Add("Authorization", $"Bearer {TOKEN}")
                BtnSmartDeviceON.Visible = True
                BtnSmartDeviceOFF.Visible = True
                GroupSmartDevice.Visible = True
                SidePanel1.Height = 375
            Else
                SidePanel1.Height = 300
            End If
            ' POS layout: the details group, bottom panel and top panel are made compact, the
            ' extra detail tabs are hidden, and most document buttons are removed. ArrangeTotals
            ' runs after the bottom panel height is set in both branches.
            If Sheet_Fatora_POS = 1 Then
                GroupFatoraDetails.Height = 75
                SidePanelBottom.Height = 55
                ArrangeTotals()
                PanelTop.Height = 120
                XtraTabPageFatoraDetails2.PageVisible = False
                XtraTabPageFatoraDetails3.PageVisible = False
                XtraTabPageFatoraDetails4.PageVisible = False
                XtraTabPageLegacyLink.PageVisible = False
                BtnPrintTaslem.Visible = False
                BtnCopyFatora.Visible = False
                BtnMardodPayShra.Visible = False
                BtnArsheef.Visible = False
                ' In POS mode, Excel export is shown only when FatoraID holds a positive id and
                ' the user has the Excel access name.
                BtnExcel.Visible = (OBJ.ToDec(FatoraID.Text) > 0 AndAlso GlobalVariables.FormAccess("ملفات الإكسيل", False) = True)
            Else
                ' Non-POS height starts at 290 plus whatever the expiry entry added. The MaxUnity
                ' and Cysarex blocks below may then subtract their own group heights from it.
                GroupFatoraDetails.Height = 290 + _expiryEntryAddedHeight
                SidePanelBottom.Height = TypeAheadBarcodeLimit
                ArrangeTotals()
                PanelTop.Height = 155
                XtraTabPageLegacyLink.PageVisible = SilaLegacyOrderLink.UiVisible()

                ' The third details tab is shown only for type 10, the same type that selects it
                ' as the active page further down.
                XtraTabPageFatoraDetails3.PageVisible = (OBJ.ToDec(FormType_Number) = 10D)
                BtnPrintTaslem.Visible = True
                BtnCopyFatora.Visible = True
                BtnMardodPayShra.Visible = True
                BtnArsheef.Visible = True
                BtnExcel.Visible = True
                ' The hotel group appears only when the sheet is a hotel sheet and the user has
                ' room-management access. Check-in rights lock the room fields, the details group
                ' and the new-booking button, and check-out rights lock the check-out button.
                If Sheet_Fatora_Hotel = 1 AndAlso GlobalVariables.FormAccess("إدارة الغرف", False) = True Then
                    GroupHotel.Location = New System.Drawing.Point(4, 28)
                    GroupHotel.Visible = True

                    If Not IsNothing(UserDr) AndAlso UserDr("AllowCheckIn") = 0 Then
                        RoomStatus.ReadOnly = True
                        CheckInDate.ReadOnly = True
                        CheckOutDate.ReadOnly = True
                    End If
                    If Not IsNothing(UserDr) AndAlso UserDr("AllowCheckIn") = 0 Then
                        GroupHotelDetails.Enabled = False
                        BtnNewHajez.Enabled = False
                    End If
                    If Not IsNothing(UserDr) AndAlso UserDr("AllowCheckOut") = 0 Then
                        BtnCheckOut.Enabled = False

                    End If

                Else
                    GroupHotel.Visible = False
                End If
            End If

            ' This runs after the per-type block, so a user with BarMojmalDakhl 0 loses the cost
            ' column even on types 2, 4 and 6, which showed it. Otherwise only the column-chooser
            ' lock is lifted, and the per-type visibility stands.
            If Not IsNothing(UserDr) AndAlso UserDr("BarMojmalDakhl") = 0 Then
                GridView1.Columns.ColumnByName(colItemCost.Name).Visible = False
                GridView1.Columns.ColumnByName(colItemCost.Name).OptionsColumn.AllowShowHide = False
            Else
                GridView1.Columns.ColumnByName(colItemCost.Name).OptionsColumn.AllowShowHide = True
            End If

            ' Prices are hidden when the user's ShowSarPay is 0, when type 15 or 16 runs with
            ' program TreeJardType 0, or when OrderWfPermitPricesHidden returns True. Groups, the
            ' bottom panel, every price column and the account tree are then removed and locked.
            If (Not IsNothing(UserDr) AndAlso UserDr("ShowSarPay") = 0) Or _
                ((FormType_Number = 15 Or FormType_Number = 16) And OBJ.ToDec(ProgDr("TreeJardType")) = 0) Or _
                OrderWfPermitPricesHidden(OrderWfBookType) Then

                GroupSar.Visible = False
                GroupSlahiaDate.Visible = False
                GroupPrice.Visible = False
                GroupItemCost.Visible = False
                SidePanelBottom.Visible = False
                GridView1.Columns.ColumnByName(colCurrSar.Name).Visible = False
                GridView1.Columns.ColumnByName(colCurrSar.Name).OptionsColumn.AllowShowHide = False
                GridView1.Columns.ColumnByName(colSum.Name).Visible = False
                GridView1.Columns.ColumnByName(colSum.Name).OptionsColumn.AllowShowHide = False

                GridView1.Columns.ColumnByName(colItemSarPay.Name).Visible = False
                GridView1.Columns.ColumnByName(colItemSarPay.Name).OptionsColumn.AllowShowHide = False
                GridView1.Columns.ColumnByName(colItemSarPayJ.Name).Visible = False
                GridView1.Columns.ColumnByName(colItemSarPayJ.Name).OptionsColumn.AllowShowHide = False

                GridView1.Columns.ColumnByName(colItemSarPayJJ.Name).Visible = False
                GridView1.Columns.ColumnByName(colItemSarPayJJ.Name).OptionsColumn.AllowShowHide = False

                TreeMelsavel.Visible = False
                ChHideTreeMelsavel.Visible = False

            Else
                ' When prices are allowed, every type except 10 gets the price groups and bottom
                ' panel back, and GroupItemCost is set again per type. The pay-price columns are
                ' only unlocked for the column chooser; their visibility stays as the per-type
                ' block left it.
                If FormType_Number <> 10 Then
                    GroupSar.Visible = True
                    GroupPrice.Visible = True

                    If FormType_Number = 1 Then
                        GroupItemCost.Visible = False
                    ElseIf FormType_Number = 2 Then
                        GroupItemCost.Visible = True
                    ElseIf FormType_Number = 3 Then
                        GroupItemCost.Visible = False
                    ElseIf FormType_Number = 4 Then
                        GroupItemCost.Visible = True
                    ElseIf FormType_Number = 5 Or FormType_Number = 17 Then
                        GroupItemCost.Visible = False
                    ElseIf FormType_Number = 13 Or FormType_Number = 18 Then
                        GroupItemCost.Visible = False
                    ElseIf FormType_Number = 10 Then
                        GroupItemCost.Visible = False
                    ElseIf FormType_Number = 6 Then
                        GroupItemCost.Visible = True
                    ElseIf FormType_Number = 14 Then
                        GroupItemCost.Visible = False
                    ElseIf FormType_Number = 15 Then
                        GroupItemCost.Visible = False
                    ElseIf FormType_Number = 16 Then
                        GroupItemCost.Visible = True
                    End If
                    SidePanelBottom.Visible = True
                    If FormType_Number <> 10 Then
                        GridView1.Columns.ColumnByName(colCurrSar.Name).Visible = True
                        GridView1.Columns.ColumnByName(colCurrSar.Name).OptionsColumn.AllowShowHide = True
                        GridView1.Columns.ColumnByName(colSum.Name).Visible = True
                        GridView1.Columns.ColumnByName(colSum.Name).OptionsColumn.AllowShowHide = True
                    End If

                    GridView1.Columns.ColumnByName(colItemSarPay.Name).OptionsColumn.AllowShowHide = True
                    GridView1.Columns.ColumnByName(colItemSarPayJ.Name).OptionsColumn.AllowShowHide = True
                    GridView1.Columns.ColumnByName(colItemSarPayJJ.Name).OptionsColumn.AllowShowHide = True

                    TreeMelsavel.Visible = True
                    ChHideTreeMelsavel.Visible = True
                End If
            End If


            ' Example: with the quantity column at visible index 4, the largest-unit quantity is
            ' placed at 5 and the unit name column is hidden.
            If OBJ.ToDec(Sheet_ShowMaxUnityKmia) = 1 Then
                GroupMaxUnity.Visible = True
                GridView1.Columns.ColumnByName(colMaxUnitKmia.Name).Visible = True
                GridView1.Columns.ColumnByName(colUnitName.Name).Visible = False
                GridView1.Columns.ColumnByName(colMaxUnitKmia.Name).VisibleIndex = GridView1.Columns.ColumnByName(colFatoraKmia.Name).VisibleIndex + 1
            Else

                ' The details group shrinks by the hidden group's height only when it is taller
                ' than 194. The non-POS height of 290 shrinks, while the POS height of 75 is left
                ' as it is.
                If GroupFatoraDetails.Height > 194 Then GroupFatoraDetails.Height -= GroupMaxUnity.Height

                GroupMaxUnity.Visible = False
                GridView1.Columns.ColumnByName(colMaxUnitKmia.Name).Visible = False
            End If


            ' The active details tab follows the type: the third page for type 10, the fourth for
            ' type 14, and the main page for every other type.
            If FormType_Number = 10 Then
                XtraTabControl1.SelectedTabPage = XtraTabPageFatoraDetails3
            ElseIf FormType_Number = 14 Then
                XtraTabControl1.SelectedTabPage = XtraTabPageFatoraDetails4
            Else
                XtraTabControl1.SelectedTabPage = XtraTabPageFatoraDetails
            End If

            ' Each measurement column is inserted at the quantity column's current index, which
            ' pushes quantity one place right each time. Example: with quantity at 4, Altol takes
            ' 4 and quantity moves to 5, Alard takes 5 and quantity moves to 6, then Aladad takes
            ' 6, so the final order is Altol, Alard, Aladad, quantity. Alertefa stays hidden.
            If OBJ.ToDec(Sheet_ShowCysarex) = 1 Then

                GroupCysarex.Visible = True
                BtnPrintAsGroup.Visible = True
                GridView1.Columns.ColumnByName(colAltol.Name).Visible = False
                GridView1.Columns.ColumnByName(colAlard.Name).Visible = False
                GridView1.Columns.ColumnByName(colAlertefa.Name).Visible = False
                GridView1.Columns.ColumnByName(colAladad.Name).Visible = False

                GridView1.Columns.ColumnByName(colAltol.Name).Visible = True
                GridView1.Columns.ColumnByName(colAltol.Name).VisibleIndex = GridView1.Columns.ColumnByName(colFatoraKmia.Name).VisibleIndex

                GridView1.Columns.ColumnByName(colAlard.Name).Visible = True
                GridView1.Columns.ColumnByName(colAlard.Name).VisibleIndex = GridView1.Columns.ColumnByName(colFatoraKmia.Name).VisibleIndex

                GridView1.Columns.ColumnByName(colAladad.Name).Visible = True
                GridView1.Columns.ColumnByName(colAladad.Name).VisibleIndex = GridView1.Columns.ColumnByName(colFatoraKmia.Name).VisibleIndex

            Else

                ' Same shrink rule as the MaxUnity block. When both groups are hidden, each
                ' subtraction is checked against 194 at the moment it runs.
                If GroupFatoraDetails.Height > 194 Then GroupFatoraDetails.Height -= GroupCysarex.Height

                GroupCysarex.Visible = False
                BtnPrintAsGroup.Visible = False
                GridView1.Columns.ColumnByName(colAltol.Name).Visible = False
                GridView1.Columns.ColumnByName(colAlard.Name).Visible = False
                GridView1.Columns.ColumnByName(colAlertefa.Name).Visible = False
                GridView1.Columns.ColumnByName(colAladad.Name).Visible = False
            End If

            ' Entry placement runs after column visibility and order are final, followed by the
            ' entry tip that is shown once.
            ApplyEntryPlacement()
            ShowEntryTipOnce()

            ' When SystemEdit_Car is on, the car id column is shown at width 150, directly after
            ' the item name; otherwise it is hidden and locked.
            If ProgDr("SystemEdit_Car") = 1 Then
                GridView1.Columns.ColumnByName(colCarIDNo.Name).OptionsColumn.AllowShowHide = True
                GridView1.Columns.ColumnByName(colCarIDNo.Name).Visible = True
                GridView1.Columns.ColumnByName(colCarIDNo.Name).Width = 150
                GridView1.Columns.ColumnByName(colCarIDNo.Name).VisibleIndex = GridView1.Columns.ColumnByName(colItemName.Name).VisibleIndex + 1
            Else
                GridView1.Columns.ColumnByName(colCarIDNo.Name).OptionsColumn.AllowShowHide = False
                GridView1.Columns.ColumnByName(colCarIDNo.Name).Visible = False
            End If

            ' Restaurant sheets swap FatoraType for FatoraTalabyaType, starting at its first
            ' entry, and add the cash drawer, table and receipt buttons. A user with BarQaidTaswya
            ' 1 also gets the cash field in the bottom label area, starting empty.
            If Sheet_Fatora_Resturant = 1 Then
                FatoraTalabyaType.Visible = True
                BtnOpenChashDrawer.Visible = True
                BtnFinalTableFatora.Visible = True
                BtnPrint_Recipt.Visible = True
                FatoraType.Visible = False
                FatoraTalabyaType.Visible = True
                BtnPrintTaslem.Visible = False

                FatoraTalabyaType.SelectedIndex = 0
                If Not IsNothing(UserDr) AndAlso UserDr("BarQaidTaswya") = 1 Then
                    LabelBottom.Text = "الـنـقـديــة :"
                    TxtUserKhazenaQema.Visible = True
                    TxtUserKhazenaQema.BringToFront()
                    TxtUserKhazenaQema.Text = ""
                End If
            Else
                FatoraTalabyaType.Visible = False
                FatoraTalabyaType.SelectedIndex = -1
                FatoraTalabyaType.Text = ""
            End If

            ' FatoraNaqdyAjel 1 makes the account name read-only, while 0 and 2 leave it editable.
            If Sheet_FatoraNaqdyAjel = 0 Then
                TreeName.ReadOnly = False
            ElseIf Sheet_FatoraNaqdyAjel = 1 Then
                TreeName.ReadOnly = True
            ElseIf Sheet_FatoraNaqdyAjel = 2 Then
                TreeName.ReadOnly = False
            End If

            ' Expiry column and group visibility follow IsSlahiaForm. ArrangeInvoiceExpiryEntry
            ' runs after it so it sees the final visibility.
            If IsSlahiaForm = True Then
                GroupSlahiaDate.Visible = True
                GridView1.Columns.ColumnByName(colSlahiaDate.Name).Visible = True
            Else
                GroupSlahiaDate.Visible = False
                GridView1.Columns.ColumnByName(colSlahiaDate.Name).Visible = False
            End If
            ArrangeInvoiceExpiryEntry()

            ' Runs after the FatoraNaqdyAjel block, so a user with AllowFatoraAjel 0 gets a
            ' read-only account name whatever the sheet allows.
            If (Not IsNothing(UserDr) AndAlso UserDr("AllowFatoraAjel") = 0) Then
                TreeName.ReadOnly = True

            End If
            ' Work-order controls are disabled and the fourth tab is hidden when the relevant
            ' right is missing. For type 14 that right is the work-order access name, and for
            ' other types it is the work-orders dimension visibility. Types 15 and 16 are never
            ' disabled by this block.
            If Not If(FormType_Number = 14, GlobalVariables.FormAccess("أوامر العمل", False), SilaReportDimensions.WorkOrdersVisible()) And _
                (FormType_Number <> 15 And FormType_Number <> 16) Then

                GarmetraAmalName.Enabled = False
                GarmetraAmalHarakaType.Enabled = False
                EstelamType.Enabled = False
                EstelamType.SelectedIndex = -1
                XtraTabPageFatoraDetails4.PageVisible = False
            End If

            ' Project and branch dimension fields are configured through SilaDimensionUi, which
            ' receives the related labels and id controls.
            SilaDimensionUi.ApplyProjectField(ProjectName, LabelProject, FatoraNote, LabelControl4, -1, ProjectID, ProjectItemID)
            SilaDimensionUi.ApplyBranchField(BranchID, BranchName, LabelBranch, ReminderNote)

            ' With SystemEdit_Gartefen on, the special delivery print replaces the normal one, and
            ' the extra item columns become choosable without being shown. Otherwise they are
            ' hidden and locked.
            If ProgDr("SystemEdit_Gartefen") = 1 Then
                BtnPrintTaslem_Gartefen.Visible = True
                BtnPrintTaslem.Visible = False
                GridView1.Columns.ColumnByName(colItemAlraqmAltejary.Name).OptionsColumn.AllowShowHide = True
                GridView1.Columns.ColumnByName(colItemCarName.Name).OptionsColumn.AllowShowHide = True
                GridView1.Columns.ColumnByName(colItemCarModel.Name).OptionsColumn.AllowShowHide = True

                GridView1.Columns.ColumnByName(colItemGlassType.Name).OptionsColumn.AllowShowHide = True
                GridView1.Columns.ColumnByName(colItemGlassColor.Name).OptionsColumn.AllowShowHide = True
                GridView1.Columns.ColumnByName(colItemAlmaqas.Name).OptionsColumn.AllowShowHide = True

            Else
                GridView1.Columns.ColumnByName(colItemAlraqmAltejary.Name).OptionsColumn.AllowShowHide = False
                GridView1.Columns.ColumnByName(colItemAlraqmAltejary.Name).Visible = False
                GridView1.Columns.ColumnByName(colItemCarName.Name).OptionsColumn.AllowShowHide = False
                GridView1.Columns.ColumnByName(colItemCarName.Name).Visible = False
                GridView1.Columns.ColumnByName(colItemCarModel.Name).OptionsColumn.AllowShowHide = False
                GridView1.Columns.ColumnByName(colItemCarModel.Name).Visible = False

                GridView1.Columns.ColumnByName(colItemGlassType.Name).OptionsColumn.AllowShowHide = False
                GridView1.Columns.ColumnByName(colItemGlassType.Name).Visible = False
                GridView1.Columns.ColumnByName(colItemGlassColor.Name).OptionsColumn.AllowShowHide = False
                GridView1.Columns.ColumnByName(colItemGlassColor.Name).Visible = False
                GridView1.Columns.ColumnByName(colItemAlmaqas.Name).OptionsColumn.AllowShowHide = False
                GridView1.Columns.ColumnByName(colItemAlmaqas.Name).Visible = False


            End If

            ' A device-fix sheet shows the device tab and selects it, replacing the tab selected
            ' earlier.
            If Sheet_Fatora_DeviceFix = 1 Then
                XtraTabPageDeviceData.PageVisible = True
                XtraTabControlDetails.SelectedTabPage = XtraTabPageDeviceData
            End If

            ' The serial number tab needs both the serial access name and one of types 1, 2, 3, 4,
            ' 6, 10, 15 or 16. It is only ever switched on here, never off.
            Dim serialAccess = GlobalVariables.FormAccess("الأرقام التسلسلية", False)
            Dim serialTypes = FormType_Number = 1 Or FormType_Number = 2 Or FormType_Number = 3 Or FormType_Number = 4 Or FormType_Number = 6 Or _
                              FormType_Number = 10 Or FormType_Number = 15 Or FormType_Number = 16
            If (serialAccess AndAlso serialTypes) Then

                XtraTabPageSerialNumber.PageVisible = True

            End If

            ' The focus target defaults to the barcode box only when nothing else set it first.
            If IsNothing(FormActiveControl) Then FormActiveControl = ItemBarcode
            WaitFatoraTimer.Enabled = True

            ' Any id still in FatoraID is passed to SetFatoraBusy with 0 and False before
            ' BtnNewFatore_Click resets the form.
            If OBJ.ToDec(FatoraID.Text) <> 0 Then SetFatoraBusy(CLng(OBJ.ToDec(FatoraID.Text)), 0, False)
            BtnNewFatore_Click(Nothing, Nothing)

            ' Change tracking is attached after the reset, so the values written by the reset
            ' itself are in place before it is hooked.
            AddDirtyEvent(Me)

            ' Selected* values are one-shot inputs from the caller. Each is applied, then set back
            ' to 0 or empty so the next load does not reuse it. A selected id is loaded by calling
            ' the FatoraID key handler with no arguments.
            If SelectedFatoraID <> 0 Then
                FatoraID.Text = SelectedFatoraID
                FatoraID_KeyDown(Nothing, Nothing)
                SelectedFatoraID = 0
            End If
            If SelectedTreeCostID <> 0 Then
                TreeCostID.Text = OBJ.ToDec(SelectedTreeCostID)
                TreeCostName.Text = VelratoInvoiceStartupCache.GetTreeCostName(SelectedTreeCostID)
                SelectedTreeCostID = 0
            End If

            If SelectedGarmetraAmalID <> 0 Then
                ' The work order is looked up by both id and document type. With a match, its
                ' state, name, project, produced item and the program's work-in-progress account
                ' from TreeDr are filled in; with no match, nothing is changed.
                Dim DT1 As DataTable = VelratoReadOnlyDataLoader.ExecuteDataTable("SELECT * FROM TblGarmetraAmal WHERE GarmetraAmalID=" & OBJ.ToDec(SelectedGarmetraAmalID) & " AND DocumentType=" & OBJ.ToDec(SelectedGarmetraAmalDocumentType) & "", InvoiceMinimumRowHeight)
                If Not IsNothing(DT1) AndAlso DT1.Rows.Count > 0 Then
                    GarmetraAmalID.Text = DT1.Rows(0)("GarmetraAmalID")
                    GarmetraAmalState.Text = DT1.Rows(0)("GarmetraAmalState")
                    GarmetraAmalName.Text = GarmetraAmalID.Text & " - " & DT1.Rows(0)("GarmetraAmalName")
                    GarmetraAmalHarakaType.SelectedIndex = 0

                    SilaDimensionUi.FillProjectFromWorkOrder(DT1.Rows(0), ProjectID, ProjectName, ProjectItemID)

                    EntajItemID.Text = OBJ.ToDec(DT1.Rows(0)("ItemID"))
                    EntajItemName.Text = Convert.ToString(VelratoReadOnlyDataLoader.ExecuteScalar("SELECT TOP(1) ItemName FROM TblItem WHERE ItemID=" & OBJ.ToDec(EntajItemID.Text), InvoiceMinimumRowHeight))


                    TreeID.Text = OBJ.ToDec(TreeDr("TreeID_TahtAltashgelCost"))
                    TreeName.Text = VelratoInvoiceStartupCache.GetTreeNumName(CLng(OBJ.ToDec(TreeID.Text)))
                    ' Item entry fields are cleared with False after the work-order values are
                    ' filled in.
                    ClearItemDetails(False)
                End If
            End If


            ' A pending delivery date is copied into the editor once and then cleared.
            If TempDocumentDateTaslem <> Nothing Then
                DocumentDateTaslem.EditValue = TempDocumentDateTaslem
                TempDocumentDateTaslem = Nothing
            End If

            ' A selected linked invoice id is loaded through the same routine the select button
            ' uses.
            If Not SelectedMardodFatoraID.Trim = "" Then
                BtnSelectMardodFatora_MouseDown(Nothing, Nothing, SelectedMardodFatoraID)
            End If

            ' Details of an earlier document are pulled in only when both its document type and
            ' its id are non-zero.
            If SelectedFatoraDocumentType <> 0 And SelectedFatoraPayShraID <> 0 Then
                GetFatoraDetails(SelectedFatoraPayShraID, SelectedFatoraDocumentType, SelectedOldFatoraPayShraName)
            End If

            LabelItemBarcode.Text = "الصنف :"

            ' HoldTotalsArrange/EndUpdate are primarily handled in Finally
            ' so exceptions mid-load still release the locks.
            WaitFatoraTimer.Enabled = True
        Finally
            ' Each release is guarded on its own, so a failing EndUpdate still lets ResumeLayout
            ' and the hold releases run.
            Try
                GridView1.EndUpdate()
            Catch
            End Try
            Try
                Me.ResumeLayout(True)
            Catch
            End Try
            ' These two release calls mirror HoldTotalsArrange and RevertElasticLayout at the top
            ' of the method and run on every exit path.
            ReleaseTotalsArrange()
            ReleaseElasticLayoutHold()
        End Try
    End Sub

End Class
