' Copies item lines from a source table (sales or purchase returns, invoice cancellation, purchase
' order) into the current invoice's movement table, and starts the form's initial load when the
' form opens. The copy runs in a fixed order: it checks the book and store, reads unit factors and
' default-unit items in one batch, builds one field string per qualifying row while collecting
' skip reasons, and saves the header to get FatoraID. Only then does it prefix that ID, insert all
' lines in one batch, log history, refresh the grid and report. The header is saved only when at
' least one row qualifies.
Imports System.Data.SqlClient
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraTreeList.Columns
Imports ZaldaTor.Core
Imports System.Web
Imports Newtonsoft.Json

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>نسخ أصناف من فاتورة (مرد/إلغاء) أو أمر شراء (طلبية) إلى فاتورة متحركة.</summary>
    Private Async Function SaveFatoraHarakaAsync(MainFormType As Long, TarkebaDT As DataTable, Optional DocumentType_Sheet As Long = 0) As Task

        ' When either guard returns True the copy stops here, before the book and store checks.
        If BlockManufacturingBatchLegacyReplacement(MainFormType) OrElse BlockMarbleLegacyCopyOrReplacement(TarkebaDT) Then Exit Function
        ' A zero sheet, a zero form type or an empty invoice number stops the copy before any
        ' database read.
        If DocumentType_Sheet = 0 OrElse FormType_Number = 0 OrElse TblFatoraNo = "" Then
            XtraMessageBox.Show("لم يتم إختيار دفتر", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Function
        End If

        ' هذه الدالة لنسخ أصناف من الفاتورة أو مرد الفاتورة أو إلغاء الفاتورة أو تعديل حركة من فاتورة
        ' MainFormType=15 -->  مرد مبيعات
        ' MainFormType=16 -->  مرد مشتريات
        ' MainFormType=9999 -->  إلغاء فاتورة
        ' MainFormType=7 -->  طلبية شراء

        Dim StoreID As Long = OBJ.ToDec(Me.StoreID.Text)
        ' A zero store stops the copy before any read; the same message is reused later when the
        ' header save yields no FatoraID.
        If StoreID = 0 Then
            XtraMessageBox.Show("لم يُحفظ رأس الإذن، فلم تُنسخ الأصناف. راجع المخزن ومركز التكلفة والوردية ثم أعد المحاولة.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Exit Function
        End If
        Dim TreeCostID = OBJ.ToDec(Me.TreeCostID.Text)
        ' The fragment is joined straight after the TreeCostID value with no separator added here,
        ' so its own text decides how it fits into each row string.
        Dim BarcodeQaid = SilaDimensionTags.QaidFragment(Me.ProjectID.Text, Me.BranchID.Text, Me.ProjectItemID.Text)
        Dim CurrID As Long = OBJ.ToDec(Me.CurrID.Text)
        Dim CurrSarf As Decimal = OBJ.ToDec(Me.CurrSarf.Text)
        ' Note is never assigned, so every row writes an empty "Note=" field.
        Dim Note As String = ""

        ' The HashSet keeps each positive item ID once, so idList has no duplicates; if it stays
        ' empty, the lookups below are skipped and every row is later skipped.
        Dim ItemIDsForUnits As New HashSet(Of Long)()
        For iU = 0 To TarkebaDT.Rows.Count - 1
            Dim itemIdForUnit As Long = OBJ.ToDec(TarkebaDT.Rows(iU)("ItemID"))
            If itemIdForUnit > 0 Then ItemIDsForUnits.Add(itemIdForUnit)
        Next

        ' Keys have the form "ItemID|UnitID", so item 12 with unit 3 maps "12|3" to that unit's
        ' UnitKmia.
        Dim MAP_KarbonFefo As New Dictionary(Of String, Decimal)()
        Dim DefaultSetOfItems As New HashSet(Of Long)()
        If ItemIDsForUnits.Count > 0 Then
            Dim idList = String.Join(",", ItemIDsForUnits)
            ' The three queries must stay in this order: result tables 0, 1 and 2 are read by
            ' index as book check, unit factors and items that have a default unit.
            Dim SSQL = "SELECT SheetID FROM TblSheet WHERE Del<>1 AND SheetID=" & DocumentType_Sheet & VelratoBranchScope.BookCondition("BranchID")
            Dim _dsNsx As DataSet = Nothing
            Try
                _dsNsx = Await VelratoReadOnlyDataLoader.ExecuteDataSetBatchAsync({SSQL,
                    "SELECT ItemID,UnitID,UnitKmia FROM TblUnity WHERE ItemID IN (" & idList & ")",
                    "SELECT a.ItemID FROM TblItem a JOIN TblUnity c ON (a.ItemID=c.ItemID AND c.UnitDefult=1) WHERE a.ItemID IN (" & idList & ")"}, InvoiceMinimumRowHeight)
            Catch ex As Exception
                FrmVelratoErrorDetails.ShowFailure("تعذر قراءة وحدات الأصناف. لم تُنسخ الأصناف؛ أعد المحاولة.", ex, "FrmFatora.SaveFatoraHarakaAsync", Me, "", "")
                Exit Function
            End Try
            ' Fewer than three tables, or no matching book for the branch scope, closes the form
            ' without copying.
            If _dsNsx Is Nothing OrElse _dsNsx.Tables.Count < 3 OrElse _dsNsx.Tables(0).Rows.Count = 0 Then
                XtraMessageBox.Show("يجـب تكوين دفـتـر أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Me.Close()
                Exit Function
            End If
            For Each dRow As DataRow In _dsNsx.Tables(1).Rows
                MAP_KarbonFefo(CLng(OBJ.ToDec(dRow("ItemID"))).ToString & "|" & CLng(OBJ.ToDec(dRow("UnitID"))).ToString) = OBJ.ToDec(dRow("UnitKmia"))
            Next
            For Each dRow As DataRow In _dsNsx.Tables(2).Rows
                DefaultSetOfItems.Add(OBJ.ToDec(dRow("ItemID")))
            Next
        End If

        ' The yyMMddHHmmss stamp is 12 digits and is written to RecNote on every row of this copy;
        ' two copies started within the same second share it.
        Dim RecId = Format(Now, "yyMMddHHmmss")

        'TblFatoraHaraka : FatoraID , DocumentType , TreeCostID , BarcodeQaid , BrandID 
        'ItemID ItemName UnitID UnitKmia FatoraKmia  Kmia KmiaShra KmiaPay CurrSar ,Sar , Sum,ItemCost , Note , RecNote ,  CurrID , CurrSarf
        Dim sheetRowList As New List(Of String)
        Dim skipReasons As New List(Of String)
        For i = 0 To TarkebaDT.Rows.Count - 1

            Dim ItemID As Long = OBJ.ToDec(TarkebaDT.Rows(i)("ItemID"))
            ' Commas in the name become spaces because each row string separates its fields with
            ' commas.
            Dim ItemName As String = TarkebaDT.Rows(i)("ItemName").ToString.Trim.Replace(",", " ")
            Dim UnitID As Long = OBJ.ToDec(TarkebaDT.Rows(i)("UnitID"))
            If ItemID = 0 OrElse UnitID = 0 Then
                skipReasons.Add("[ " & ItemID & " - " & ItemName & " ] : بيانات الصنف أو الوحدة ناقصة")
                Continue For
            End If
            ' Items absent from the default-unit query are skipped with a reason instead of being
            ' inserted.
            If Not DefaultSetOfItems.Contains(ItemID) Then
                skipReasons.Add("[ " & ItemID & " - " & ItemName & " ] : لا توجد له وحدة افتراضية")
                Continue For
            End If

            Dim UnitKmia As Decimal = 0
            ' When the item/unit pair is not in the map, TryGetValue sets UnitKmia to 0 and the
            ' row is still inserted.
            MAP_KarbonFefo.TryGetValue(ItemID.ToString & "|" & UnitID.ToString, UnitKmia)
            Dim FatoraKmia As Decimal = OBJ.ToDec(TarkebaDT.Rows(i)("FatoraKmia"))

            Dim Kmia As Decimal = OBJ.ToDec(TarkebaDT.Rows(i)("Kmia"))
            Dim KmiaShra As Decimal = 0
            Dim KmiaPay As Decimal = 0

            ' Only types 15 and 16 fill KmiaPay or KmiaShra from Kmia; types 9999 and 7 leave both
            ' at zero.
            If MainFormType = 15 Then ' مرد مبيعات
                KmiaPay = Kmia
            ElseIf MainFormType = 16 Then ' مرد مشتريات
                KmiaShra = Kmia
            End If
            Dim Sar As Decimal = OBJ.ToDec(TarkebaDT.Rows(i)("Sar"))
            ' Sum uses FatoraKmia, not Kmia, at the source price. With Sar 10, FatoraKmia 3 and
            ' CurrSarf 1.5, the row gets CurrSar=10, Sar=15 and Sum=30.
            Dim LinePrice = Sar * FatoraKmia
            Dim ItemCost As Decimal = OBJ.ToDec(TarkebaDT.Rows(i)("ItemCost"))

            ' FatoraID is left out here because the header is not saved yet; it is prefixed after
            ' the save.
            sheetRowList.Add("DocumentType=" & DocumentType_Sheet & ", TreeCostID=" & TelvaBexModule.OBJ.ToDec(TreeCostID) &
                             BarcodeQaid & ", ItemID=" & TelvaBexModule.OBJ.ToDec(ItemID) & ", ItemName=" & ItemName &
                             ", UnitID=" & TelvaBexModule.OBJ.ToDec(UnitID) & ", UnitKmia=" & TelvaBexModule.OBJ.ToDec(UnitKmia) &
                             ", FatoraKmia=" & TelvaBexModule.OBJ.ToDec(FatoraKmia) & ", Kmia=" & TelvaBexModule.OBJ.ToDec(Kmia) &
                             ", KmiaShra=" & TelvaBexModule.OBJ.ToDec(KmiaShra) & ", KmiaPay=" & TelvaBexModule.OBJ.ToDec(KmiaPay) &
                             ", CurrSar=" & TelvaBexModule.OBJ.ToDec(Sar) & ", Sar=" & TelvaBexModule.OBJ.ToDec(Sar * CurrSarf) &
                             ", Sum=" & TelvaBexModule.OBJ.ToDec(LinePrice) & ", ItemCost=" & TelvaBexModule.OBJ.ToDec(ItemCost) &
                             ", Note=" & Note &
                             ", RecNote=" & RecId &
                             ", CurrID=" & TelvaBexModule.OBJ.ToDec(CurrID) & ", CurrSarf=" & TelvaBexModule.OBJ.ToDec(CurrSarf) &
                             ", StoreID=" & StoreID &
                             ", IsEntajRow=0, HideRow=0 ")
        Next
        ' With no qualifying row, all skip reasons are shown and nothing is saved, not even the
        ' header.
        If sheetRowList.Count = 0 Then
            XtraMessageBox.Show("لم يُدرج أي صنف:" & vbCrLf & String.Join(vbCrLf, skipReasons), "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Function
        End If

        ' The header must be saved before FatoraID is read; a zero ID afterwards means the save
        ' did not produce a header.
        Me.ClearItemDetails(False)
        Await Me.SaveItemCoreAsync(True, False, Nothing)

        Dim FatoraID As Long = OBJ.ToDec(Me.FatoraID.Text)
        If FatoraID = 0 Then
            XtraMessageBox.Show("لم يُحفظ رأس الإذن، فلم تُنسخ الأصناف. راجع المخزن ومركز التكلفة والوردية ثم أعد المحاولة.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Exit Function
        End If

        Dim itemListFatora As New List(Of String)(sheetRowList.Count)
        For Each rowRest In sheetRowList
            itemListFatora.Add("FatoraID=" & FatoraID & ", " & rowRest)
        Next

        ' An empty or blank return means the batch succeeded; any text is treated as the whole
        ' batch failing.
        Dim errBatch As String = Await OBJ.AddInvoiceLinesBatchAsync("TblFatoraHaraka", itemListFatora, FatoraID, DocumentType_Sheet)

        ' History is recorded only after a successful batch.
        If errBatch.Trim = "" Then
            Dim UserHistoryHead As String = ""
            Dim UserHistoryBody As Object = ""

            UserHistoryHead = "إدراج أصناف فاتورة"
            UserHistoryBody = "إدراج أصناف  في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(Me.FatoraID.Text) & " ]  عند الساعة: " & Now & " "
            TelvaBexModule.SetUserHistory(DocumentType_Sheet, FatoraID, UserHistoryHead, UserHistoryBody)
        End If
        SetFatoraBusy(OBJ.ToDec(Me.FatoraID.Text), 0, False)
        Me.FatoraID.Text = FatoraID
        FillGrid("", -1, False, FatoraGridRefreshMode.Full)
        ' FillGrid's work is awaited through _gridPresentationTask; its result decides whether the
        ' skip report is shown.
        Dim gridOK As Boolean = Await _gridPresentationTask

        If errBatch.Trim = "" Then SetItemMelsavel(0, 0, False)

        ' Batch errors are always shown; skip reports are shown only when the grid refresh succeeded.
        If errBatch.Trim <> "" Then
            ' Batch errors are reported after the grid refresh and end the method before the skip
            ' report.
            FrmVelratoErrorDetails.ShowFailure("تعذر إدراج أصناف الفاتورة؛ لم يُدرج أي صنف. أعد المحاولة.", New InvalidOperationException(errBatch), "FrmFatora.SaveFatoraHarakaAsync", Me, errBatch, "")
            Exit Function
        End If

        ' Skipped rows are listed together with the inserted count, e.g. "5 inserted" followed by
        ' the reasons for the other rows.
        If gridOK AndAlso skipReasons.Count > 0 Then
            XtraMessageBox.Show("تم إدراج " & sheetRowList.Count & " صنفًا. لم يُدرج:" & vbCrLf & String.Join(vbCrLf, skipReasons), "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Function

    ''' <summary>
    ''' The load task is stored in InvoiceInitialLoadTask so other code can await the initial state
    ''' before relying on it.
    ''' </summary>
    Private Async Sub FrmFatora_LoadEvent(sender As Object, e As EventArgs) Handles MyBase.Load
        InvoiceInitialLoadTask = LoadInvoiceInitialStateAsync(sender, e)
        Await InvoiceInitialLoadTask
    End Sub

End Class
