' Keeps an item's stored balances in step with its movement rows, and prepares the item movement
' form when it opens. SetItemMelsavel rebuilds up to three balances from TblFatoraHaraka in turn:
' the item total in TblItem, the total for one expiry date in TblSlahiaDate when a date is given,
' and the total for the store in StoreID.Text in TblStoreItem. It appends the text returned by
' each OBJ.SqlCommand call to ERR. The Load handler checks access and works out the book (sheet)
' to use, either DocumentType_Sheet or one picked from the books of FormType_Number, and closes
' the form if none is found. It then copies that book's settings into the Sheet_ fields, sets up
' the grid, store, date range and optional panels, and finally opens a preselected item or loads
' SelectedFatoraID.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPivotGrid
Imports DevExpress.Data
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraReports.UI
Imports Newtonsoft.Json.Linq
Imports System.Net.Http
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports DevExpress.Utils
Imports System.Data.Common
Imports System.Web
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors.CalcEditorForms
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.XtraTreeList
Imports System.Text.Json
Imports DevExpress.XtraBars
Imports DevExpress.XtraSplashScreen

Partial Public Class FrmItemJard
    Inherits DevExpress.XtraEditors.XtraForm

    'Set ItemMelsavel from TblFatoraHaraka
    Public Sub SetItemMelsavel(Optional TempItemID As Long = 0, Optional TempSlahiaDate As String = "")
        ' The wait form is shown and closed inside empty Try blocks, so a failure of the splash
        ' screen never stops the balance updates.
        Try
            SplashScreenManager.ShowDefaultWaitForm(Nothing, Nothing)
        Catch ex As Exception
        End Try
        ' The item total is SUM(KmiaShra) minus SUM(KmiaPay) over rows whose document is not
        ' waiting or deleted, whose book has no StopFatoraHaraka and is not of DocumentType 5, 13,
        ' 17 or 18, and whose ItemType is not 1. For example, rows with KmiaShra 10 and 0 and
        ' KmiaPay 0 and 3 give 10 - 3 = 7.
        Dim SQL = "UPDATE TblItem SET ItemMelsavel=(SELECT (SUM(a.KmiaShra)-SUM(a.KmiaPay)) AS ItemMelsavel FROM TblFatoraHaraka a JOIN TblFatora b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType) JOIN TblSheet s ON a.DocumentType=s.SheetID WHERE a.ItemID=" & TempItemID & " AND ItemType<>1 AND s.DocumentType<>5 AND s.DocumentType<>17 AND s.DocumentType<>13 AND s.DocumentType<>18 AND s.StopFatoraHaraka<>1 AND b.DocumentWait<>1 AND b.Del<>1 )  WHERE ItemID=" & TempItemID
        ERR += OBJ.SqlCommand(SQL, False)
        ' With no qualifying rows SUM returns NULL, so the first update stores NULL and this
        ' statement turns it into 0.
        ERR += vbCrLf & OBJ.SqlCommand("UPDATE TblItem SET ItemMelsavel=0 WHERE ItemID=" & TempItemID & " AND ItemMelsavel IS NULL ", False)

        ' Text that parses as a date is rewritten as yyyy-MM-dd, so the value compared with
        ' SlahiaDate has one form whatever the input culture. Any other non-empty text is used as
        ' it stands.
        If IsDate(TempSlahiaDate) Then TempSlahiaDate = Format(CDate(TempSlahiaDate), "yyyy-MM-dd")
        ' An empty date skips the expiry step and goes straight to the store balance.
        If TempSlahiaDate = "" Then GoTo SkipSlahiaDate
        ' Doubling single quotes keeps the date text inside its SQL literal.
        TempSlahiaDate = Replace(TempSlahiaDate, "'", "''")
        ' Delete then insert replaces the row for this item, date and store with a freshly
        ' computed one, so repeated calls leave a single row for that combination.
        Dim SQLDeSlahiaDate As String = "DELETE FROM TblSlahiaDate  WHERE ItemID=" & TempItemID & " AND SlahiaDate='" & TempSlahiaDate & "' AND StoreID=" & OBJ.ToDec(StoreID.Text, Nothing) & " "
        ERR += vbCrLf & OBJ.SqlCommand(SQLDeSlahiaDate, False)

        ' Uses the same document and book filters as the item total, narrowed to this expiry date
        ' and store, and without the ItemType condition.
        Dim SQLSlahiaDate = "INSERT INTO TblSlahiaDate (ItemID, SlahiaDate, StoreID, SlahiaMelsavel)" &
           " VALUES (" & TempItemID & ", '" & TempSlahiaDate & "', " & OBJ.ToDec(StoreID.Text, Nothing) & ", (SELECT (SUM(a.KmiaShra)-SUM(a.KmiaPay)) AS SlahiaMelsavel" &
           " FROM TblFatoraHaraka a" &
           " JOIN TblFatora b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType)" &
           " JOIN TblSheet s ON a.DocumentType=s.SheetID" &
           "  WHERE a.ItemID=" & TempItemID & " AND SlahiaDate='" & TempSlahiaDate & "' AND a.StoreID=" & OBJ.ToDec(StoreID.Text, Nothing) & "  AND s.DocumentType<>5 AND s.DocumentType<>17" &
           " AND s.DocumentType<>13 AND s.DocumentType<>18" &
           " AND s.StopFatoraHaraka<>1 AND b.DocumentWait<>1 AND b.Del<>1 ) )"
        ERR += vbCrLf & OBJ.SqlCommand(SQLSlahiaDate, False)
        ' Turns a NULL from an empty SUM into 0, as for the item total.
        Dim SlahiaMelsavel = "UPDATE TblSlahiaDate SET SlahiaMelsavel=0 WHERE ItemID=" & TempItemID & " AND SlahiaDate='" & TempSlahiaDate & "'  AND SlahiaMelsavel IS NULL "
        ERR += vbCrLf & OBJ.SqlCommand(SlahiaMelsavel, False)

SkipSlahiaDate:
        ' The store balance is rebuilt on every call, whether or not a date was given.
        ' StoreID.Text is read through OBJ.ToDec at each use, so it must hold the store before
        ' this method runs.
        ERR += vbCrLf & OBJ.SqlCommand("DELETE FROM TblStoreItem  WHERE ItemID=" & TempItemID & " AND StoreID=" & OBJ.ToDec(StoreID.Text, Nothing) & " ", False)

        Dim SQL1 = "INSERT INTO TblStoreItem (StoreID, ItemID, StoreMelsavel)" &
           " VALUES (" & OBJ.ToDec(StoreID.Text, Nothing) & ", " & TempItemID & ", (SELECT (SUM(a.KmiaShra)-SUM(a.KmiaPay)) AS StoreMelsavel" &
           " FROM TblFatoraHaraka a" &
           " JOIN TblFatora b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType)" &
           " JOIN TblSheet s ON a.DocumentType=s.SheetID" &
           "  WHERE a.ItemID=" & TempItemID & " AND a.StoreID=" & OBJ.ToDec(StoreID.Text, Nothing) & "  AND s.DocumentType<>5 AND s.DocumentType<>17" &
           " AND s.DocumentType<>13 AND s.DocumentType<>18" &
           " AND s.StopFatoraHaraka<>1 AND b.DocumentWait<>1 AND b.Del<>1 ) )"
        ERR += vbCrLf & OBJ.SqlCommand(SQL1, False)
        Dim SQL2 = "UPDATE TblStoreItem SET StoreMelsavel=0 WHERE ItemID=" & TempItemID & " AND StoreID=" & OBJ.ToDec(StoreID.Text, Nothing) & "  AND StoreMelsavel IS NULL "
        ERR += vbCrLf & OBJ.SqlCommand(SQL2, False)
        ' Any non-blank text collected in ERR is treated as a failure and shown with the gathered
        ' details.
        If ERR.Trim <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "خطأ في تعديل رصـيد الأصنـاف" & ChrW(13) & ChrW(10) & ERR.Trim, "FrmItemJard.SetItemMelsavel", Me, MessageBoxIcon.Error)
        End If
        Try
            SplashScreenManager.CloseDefaultWaitForm()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub FrmItemHaraka_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The item picker editors are set up before the access check, so they exist even if the
        ' form closes at once.
        EnsureItemPickerEditors()

        ' Access is checked against the form's Tag. Without access the form closes before any book
        ' is read.
        If Not GlobalVariables.FormAccess(Me.Tag, False) Then
            XtraMessageBox.Show("عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام", "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.Close()
            Exit Sub
        End If
        Call SetupGridSummaries()  ' إضافة ملخص تلقائي في أسفل الشبكة
        Call UpdateFatoraGridNote()

        Dim sheetTable As New DataTable
        ' A book already chosen in DocumentType_Sheet is loaded directly within the branch scope,
        ' and its DocumentType sets FormType_Number.
        If DocumentType_Sheet <> 0 Then
            sheetTable = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND SheetID=" & DocumentType_Sheet & VelratoBranchScope.BookCondition("BranchID"))
            If IsNothing(sheetTable) OrElse sheetTable.Rows.Count = 0 Then
                XtraMessageBox.Show("يجـب تكوين دفـتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.Close()
                Exit Sub
            Else
                FormType_Number = OBJ.ToDec(sheetTable.Rows(0).Item("DocumentType"), Nothing)
                SelectedSheetName = sheetTable.Rows(0).Item("SheetName")
                TblFatoraNo = sheetTable.Rows(0).Item("TblNoName")
            End If
        ElseIf FormType_Number <> 0 Then
            ' bookWhere limits the books to the branch scope and, when User is non-zero, to the
            ' books of that user's group. The same filter feeds both the lookup and the picker
            ' query.
            Dim bookWhere As String = VelratoBranchScope.BookCondition("BranchID")
            If OBJ.ToDec(User, Nothing) <> 0 Then
                bookWhere &= " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & User & "))"
            End If
            sheetTable = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND DocumentType=" & FormType_Number & bookWhere)
            If IsNothing(sheetTable) OrElse sheetTable.Rows.Count = 0 Then
                XtraMessageBox.Show("لا يـوجد دفـاتر لإختيـارها, يجـب إنشاء دفاتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.Close()
                Exit Sub
            Else
                Dim SheetCountTemp As Integer = sheetTable.Rows.Count
                ' With several books the user picks one. A ReturnedNo of 0 means nothing was
                ' chosen and the form closes. The chosen book is then read again because the
                ' picker returns only its id, name and TblNoName, while later steps need the full
                ' row.
                If SheetCountTemp > 1 Then
                    Dim searchForm As New FrmSearch
                    searchForm.Query = "SELECT SheetID AS i, SheetID AS no, SheetName AS name, TblNoName AS Col5 FROM TblSheet WHERE Del<>1 AND DocumentType=" & FormType_Number & bookWhere & VelratoInvoiceStartupCache.BookOrderBy("BranchID", "SheetID")
                    searchForm.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"
                    searchForm.Height = 400

                    searchForm.Text = "الـرجـاء إخـتـيـار دفـتـر"
                    searchForm.ShowDialog()
                    If searchForm.ReturnedNo = 0 Then
                        Me.Close()
                        Exit Sub
                    Else
                        DocumentType_Sheet = OBJ.ToDec(searchForm.ReturnedNo, Nothing)
                        SelectedSheetName = searchForm.ReturnedName
                        TblFatoraNo = searchForm.ReturnedCol5
                        sheetTable = OBJ.GetDataTable("SELECT * FROM TblSheet WHERE Del<>1 AND SheetID=" & DocumentType_Sheet & VelratoBranchScope.BookCondition("BranchID"))
                        If IsNothing(sheetTable) OrElse sheetTable.Rows.Count = 0 Then
                            XtraMessageBox.Show("يجـب إختـيار دفـتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Me.Close()
                            Exit Sub
                        End If
                    End If
                ElseIf SheetCountTemp = 1 Then
                    DocumentType_Sheet = OBJ.ToDec(sheetTable.Rows(0).Item("SheetID"), Nothing)
                    SelectedSheetName = sheetTable.Rows(0).Item("SheetName")
                    TblFatoraNo = sheetTable.Rows(0).Item("TblNoName")
                End If
            End If
        Else
            XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.Close()
            Exit Sub
        End If
        ' This final guard covers every branch above. The form continues only with a book row, a
        ' document type, a book id and a TblNoName.
        If (IsNothing(sheetTable) OrElse sheetTable.Rows.Count = 0) Or FormType_Number = 0 Or DocumentType_Sheet = 0 Or TblFatoraNo = "" Then
            XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.Close()
            Exit Sub
        End If

        Try
            Dim tempDocumentType As Long = OBJ.ToDec(DocumentType_Sheet, Nothing)
            ' BranchID is read only when the column exists and is not null; otherwise 0 is used.
            Dim tempSheetBranchID As Long = If(sheetTable.Columns.Contains("BranchID") AndAlso Not IsDBNull(sheetTable.Rows(0).Item("BranchID")), OBJ.ToDec(sheetTable.Rows(0).Item("BranchID"), Nothing), 0L)
            If VelratoBranchScope.IsOtherBranchBook(tempSheetBranchID) Then
                ' BeginInvoke queues the message until Load has returned, so it appears once the
                ' form is up instead of interrupting loading. Any error in this check is ignored.
                Me.BeginInvoke(New Action(AddressOf ShowMasterBookBranchModeMessage))
            End If
        Catch
        End Try

        LblTitel.Text = SelectedSheetName
        ' The identity is built by a lambda from FatoraID.Text and the book id, so the
        ' classification follows whichever document is loaded later.
        VelratoDocumentClassificationBinding.Attach(Me, ClassificationEditor,
            Function() New VelratoDocumentClassificationIdentity("invoice", OBJ.ToDec(FatoraID.Text, Nothing), OBJ.ToDec(DocumentType_Sheet, Nothing)),
            Function() "",
            Sub(ByVal stored As SilaDocumentClassificationLevel)
            End Sub, FatoraID)

        With sheetTable.Rows(0)
            Sheet_StopFatoraQaid = OBJ.ToDec(.Item("StopFatoraQaid"), Nothing)
            ' TreeID_AjezFaiedStore is read only when StopFatoraQaid is 0, and a 0 on the book
            ' falls back to the value in TreeDr.
            If Sheet_StopFatoraQaid = 0 Then
                Sheet_TreeID_AjezFaiedStore = OBJ.ToDec(.Item("TreeID_AjezFaiedStore"), Nothing)
                If Sheet_TreeID_AjezFaiedStore = 0 Then Sheet_TreeID_AjezFaiedStore = TreeDr("TreeID_AjezFaiedStore")
            End If
            Sheet_FatoraStoreID = OBJ.ToDec(.Item("FatoraStoreID"), Nothing)
            Sheet_FatoraTreeCostID = OBJ.ToDec(.Item("FatoraTreeCostID"), Nothing)
            Sheet_AllowFatoraItemGroupSheet = OBJ.ToDec(.Item("AllowFatoraItemGroupSheet"), Nothing)
        End With

        'Grid
        GridView1.OptionsView.RowAutoHeight = True 'To set it as true is very important for this technique to work
        ' Each column gets its own memo editor and word wrap. Together with RowAutoHeight this
        ' lets a row grow to fit long text.
        For Each col As GridColumn In GridView1.Columns
            ' Get the column object.
            Dim column As GridColumn = GridView1.Columns.ColumnByName(col.Name)
            ' Enable word-wrapping for a column.
            column.AppearanceCell.TextOptions.WordWrap = WordWrap.Wrap
            ' Next we will setup a repository memo edit.
            Dim memoRepository As New RepositoryItemMemoEdit
            column.ColumnEdit = memoRepository
        Next
        ' The date column keeps its memo editor but shows its value in SysDateFormat.
        With GridView1.Columns.ColumnByName(colDocumentDate.Name)
            .DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
            .DisplayFormat.FormatString = SysDateFormat
        End With

        'Default Store
        If UserDr IsNot Nothing AndAlso UserDr("StoreID") <> 0 Then
            ' The user's store, when set, becomes the default, and its name is looked up by id.
            StoreID.Text = UserDr("StoreID")
            StoreName.Text = OBJ.GetValue("SELECT StoreName FROM TblStore WHERE StoreID=" & UserDr("StoreID"), "StoreName")
        End If
        'Change Store
        If UserDr IsNot Nothing AndAlso UserDr("ChangeStore") = 0 Then StoreName.Enabled = False Else StoreName.Enabled = True

        ' BtnNew_Click is called with Nothing for both arguments. It runs before the date range is
        ' set and before any preselected item or document is loaded.
        BtnNew_Click(Nothing, Nothing)

        If ProgDr("YearStartDate") <> Nothing AndAlso IsDate(ProgDr("YearStartDate")) Then
            FromDate.EditValue = CDate(ProgDr("YearStartDate"))
        Else
            ' The date is built from its parts in the Gregorian calendar, so this gives 1 January of
            ' the current year whatever the culture.
            FromDate.EditValue = New Date(Now.Year, 1, 1)
        End If
        ToDate.EditValue = Now.Date

        'Slahia Date
        IsSlahiaForm = GlobalVariables.FormAccess("تواريخ الصلاحية", False)
        GroupSlahiaDate.Visible = False
        BtnSearchSlahiaDate.Enabled = IsSlahiaForm
        GridView1.Columns.ColumnByName(colSlahiaDate.Name).Visible = True
        GridView1.Columns.ColumnByName(colSlahiaDate.Name).VisibleIndex = GridView1.Columns.ColumnByName(colItemName.Name).VisibleIndex + 1

        ' When work orders are not visible, their fields are disabled and hidden together with
        ' their labels.
        If Not SilaReportDimensions.WorkOrdersVisible() Then
            GarmetraAmalName.Enabled = False
            GarmetraAmalHarakaType.Enabled = False
            GarmetraAmalName.Visible = False
            GarmetraAmalHarakaType.Visible = False
            LabelControl37.Visible = False
            LabelControl56.Visible = False
        End If

        ' A preselected item is entered into ItemID and ItemID_KeyDown is run directly with
        ' Nothing arguments. Focus then moves to UnitName.
        If SelectedItemID <> 0 Then
            ItemID.Text = SelectedItemID
            ItemID_KeyDown(Nothing, Nothing)
            UnitName.Select()
        End If
        ' A preselected document is loaded last, after all defaults above are in place.
        If SelectedFatoraID <> 0 Then
            LoadExistingCount(SelectedFatoraID)
        End If

    End Sub

End Class
