' Checks that an invoice is ready to save: pending invoice totals must be applied, and an item's
' stock in a store must cover the requested quantity. Both methods are async and return Boolean,
' where True means the caller may go on. The totals check takes its state from
' PendingFatoraGridRead. The stock check uses a prefetched item row when it fits and otherwise
' reads the item from the database. When the AutoFatoraTempShra setting is on, the stock check can
' also queue a reorder line.
Imports TelvaBex.TelvaBexModule.MeValue
Imports ZaldaTor
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting

Imports DevExpress.XtraEditors.Filtering.Templates
Imports System.Media
Imports DevExpress.Xpo.DB.Helpers
Imports System.Net.Http
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json

Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Data.SqlClient
Imports DevExpress.Utils
Imports DevExpress.CodeParser
Imports DevExpress.Utils.Extensions
Imports DevExpress.XtraBars
Imports Telegram.Bot.Types
Imports MessagingToolkit.QRCode.Codec.Data
Imports System.Web
Imports System.Drawing.Imaging
Imports DevExpress.Model
Imports DevExpress.XtraPrinting.BarCode
Imports DevExpress.XtraGrid
Imports DevExpress.Penguin.Wizards.Internal
Imports System.Data.Common
Imports SilaPopup

Partial Public Class FrmFatora

    ''' <summary>
    ''' Returns True when there is nothing left to wait for. Otherwise it awaits whichever read is
    ''' pending, applies its totals, and returns whether they were applied.
    ''' </summary>
    Private Async Function EnsurePendingFatoraTotalsBeforeSaveAsync() As Task(Of Boolean)
        Dim FatoraTotalsRead As FatoraGridReadState = PendingFatoraGridRead
        ' A read that is no longer current, or one whose totals are already applied, does not hold
        ' up the save.
        If Not IsCurrentFatoraGridRead(FatoraTotalsRead) OrElse FatoraTotalsRead.TotalsApplied Then
            Return True
        End If

        Try
            If FatoraTotalsRead.TotalsRead IsNot Nothing Then
                ' A dedicated totals read takes priority over the full rows read.
                ApplyFatoraTotalsForRead(FatoraTotalsRead, Await FatoraTotalsRead.TotalsRead)
            ElseIf FatoraTotalsRead.RowsRead IsNot Nothing Then
                ' With only the rows read, the totals come from the second table of the returned
                ' DataSet.
                Dim FatoraRows As DataSet = Await FatoraTotalsRead.RowsRead
                ApplyFatoraTotalsForRead(FatoraTotalsRead, FatoraRows.Tables(1))
            Else
                ' If neither read was started, this throws inside the Try, so it ends in the same
                ' failure report and False result as a failed read.
                Throw New InvalidOperationException("لم تبدأ قراءة مجاميع الفاتورة.")
            End If
        Catch ex As Exception
            ' Any failure, including an awaited task that faulted, is reported against this read
            ' state and blocks the save.
            ReportFatoraGridReadFailure(FatoraTotalsRead, ex)
            Return False
        End Try

        ' The result is the state's TotalsApplied flag after applying, not a fixed True.
        Return FatoraTotalsRead.TotalsApplied
    End Function
    ''' <summary>
    ''' Returns False when the item is not found or its store balance is below TempKmia. It may
    ''' queue a reorder line on the way.
    ''' </summary>
    Private Async Function CheackItemMelsavelInStoreAsync(useAsyncReader As Boolean,
                                                       TempItemID As Long,
                                                       TempKmia As Decimal,
                                                       prefetchedItemRow As DataRow,
                                                       storeOverride As Long) As Task(Of Boolean)

        ' These form types skip the stock check entirely.
        If FormType_Number = 2 Or FormType_Number = 3 Or FormType_Number = 5 Or FormType_Number = 17 Or FormType_Number = 6 Or FormType_Number = 13 Or FormType_Number = 18 Or FormType_Number = 16 Then Return True
        ' A negative quantity passes without any check.
        If TempKmia < 0 Then Return True
        If Sheet_SkipCheackItemMelsavel = 1 Then Return True

        ' A positive storeOverride wins over the store typed in the StoreID box.
        Dim TempStoreID As Object = If(storeOverride > 0, CDec(storeOverride), OBJ.ToDec(StoreID.Text, Nothing))
        Dim NeededColumns As String() = {
            "SilaEntryItemID",
            "SilaEntryStoreID",
            "SilaEntryItemType",
            "SilaEntryItemMelsavelLow",
            "SilaEntryItemCost",
            "SilaEntryStoreMelsavel",
            "SilaEntryDefaultUnitCount",
            "SilaEntryDefaultUnitID",
            "SilaEntryDefaultUnitKmia"
        }

        Dim canReuseEntryRow As Boolean = (prefetchedItemRow IsNot Nothing)

        ' The prefetched row can be used only if it carries every needed column.
        If canReuseEntryRow Then
            For Each columnName As String In NeededColumns
                If Not prefetchedItemRow.Table.Columns.Contains(columnName) Then
                    canReuseEntryRow = False
                    Exit For
                End If
            Next
        End If

        Dim TempItemType As Decimal
        Dim TempItemMelsavelLow As Decimal
        Dim TempItemCost As Decimal
        Dim TempUnitID As Decimal
        Dim TempUnitKmia As Decimal
        Dim TempStoreMelsavel As Decimal

        ' The row must also match this item and this store, and its default unit count must be
        ' exactly 1. Otherwise the values are read fresh from the database.
        If canReuseEntryRow AndAlso OBJ.ToDec(prefetchedItemRow("SilaEntryItemID"), Nothing) = TempItemID AndAlso OBJ.ToDec(prefetchedItemRow("SilaEntryStoreID"), Nothing) = TempStoreID AndAlso OBJ.ToDec(prefetchedItemRow("SilaEntryDefaultUnitCount"), Nothing) = 1 Then
            TempItemType = OBJ.ToDec(prefetchedItemRow("SilaEntryItemType"), Nothing)
            TempItemMelsavelLow = OBJ.ToDec(prefetchedItemRow("SilaEntryItemMelsavelLow"), Nothing)
            TempItemCost = OBJ.ToDec(prefetchedItemRow("SilaEntryItemCost"), Nothing)
            TempUnitID = OBJ.ToDec(prefetchedItemRow("SilaEntryDefaultUnitID"), Nothing)
            TempUnitKmia = OBJ.ToDec(prefetchedItemRow("SilaEntryDefaultUnitKmia"), Nothing)
            TempStoreMelsavel = OBJ.ToDec(prefetchedItemRow("SilaEntryStoreMelsavel"), Nothing)
        Else
            ' Reads the item with its default unit, plus its balance in the chosen store, taking
            ' the first matching store row.
            Dim ItemSql As String =
                "SELECT a.ItemID, a.ItemType, a.ItemMelsavelLow, a.ItemCost, c.UnitID, c.UnitKmia, " &
                "(SELECT TOP(1) StoreMelsavel FROM TblStoreItem WHERE ItemID=a.ItemID AND StoreID=" & TempStoreID & ") AS StoreMelsavel " &
                "FROM TblItem a " &
                "JOIN TblUnity c On ( a.ItemID=c.ItemID And UnitDefult=1 ) " &
                "WHERE a.ItemID=" & TempItemID

            Dim ItemData As DataTable = Await GetItemEntryDataTableAsync(useAsyncReader, ItemSql, Nothing)

            ' An item with no default unit row, or no item at all, fails the check.
            If IsNothing(ItemData) OrElse ItemData.Rows.Count = 0 Then Return False

            With ItemData.Rows(0)
                TempItemType = OBJ.ToDec(.Item("ItemType"), Nothing)
                TempItemMelsavelLow = OBJ.ToDec(.Item("ItemMelsavelLow"), Nothing)
                TempItemCost = OBJ.ToDec(.Item("ItemCost"), Nothing)
                TempUnitID = OBJ.ToDec(.Item("UnitID"), Nothing)
                TempUnitKmia = OBJ.ToDec(.Item("UnitKmia"), Nothing)
                TempStoreMelsavel = OBJ.ToDec(.Item("StoreMelsavel"), Nothing)
            End With

        End If

        ' An item of type 1 passes without checking stock or reorder.
        If TempItemType = 1 Then Return True

        ' The reorder queue is used only when the program setting AutoFatoraTempShra equals 1.
        If OBJ.ToDec(ProgDr("AutoFatoraTempShra"), Nothing) = 1 Then
            Dim rase As Decimal = TempStoreMelsavel
            Dim Sharaa As Decimal = TempItemMelsavelLow


            ' A threshold of zero turns off reordering for the item.
            If Sharaa <> 0 Then
                ' Example: StoreMelsavel 10, TempKmia 4, ItemMelsavelLow 8 gives a total of 6, which is
                ' below 8, so a line is queued.
                Dim total As Decimal = rase - TempKmia

                If total < Sharaa Then


                    ' Queues the item in its default unit with a quantity of 1 at the item's cost.
                    AddToFatoraTempShra(TempItemID, DBNull.Value.ToString, TempUnitID, TempUnitKmia, OBJ.ToDec(1, Nothing), OBJ.ToDec(1, Nothing), TempItemCost, False)
                End If
            End If
        End If
        ' The final check runs even after a line was queued. Example: a balance of 3 and a
        ' quantity of 4 gives False.
        If TempStoreMelsavel < TempKmia Then Return False

        Return True
    End Function

End Class
