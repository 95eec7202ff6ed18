' Handles quantity and unit edits typed into the invoice grid. Each Dispatch method is a
' fire-and-forget Async Sub that passes its update to RunTrackedUserItemEntryAsync as a lambda, so
' the real work runs inside that tracked wrapper. The quantity path first asks
' BlockMarbleGeometryMutationAsync whether the line may change. It then applies the quantity
' through SetKmiaCoreAsync. Under one sheet setting, it also clears four stored columns on the
' line's rows.
Imports System.Timers
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid
Imports System.Data.SqlClient
Imports System.Runtime.ExceptionServices

Partial Public Class FrmFatora
    Inherits XtraForm

    Private Async Sub DispatchGridQuantityUpdate(ByVal TempItemId As Long, ByVal TempIDNumber As Long, ByVal AddingFatoraKmia As Decimal, ByVal OriTempKmia As Decimal)

        ' The lambda delays creating the update task until the wrapper calls it, so the wrapper
        ' controls when the update starts.
        Await RunTrackedUserItemEntryAsync(Function()
                                               Return UpdateGridQuantityFromUserAsync(TempItemId, TempIDNumber, AddingFatoraKmia, OriTempKmia)
                                           End Function)

    End Sub

    Private Async Function UpdateGridQuantityFromUserAsync(ByVal TempItemId As Long, ByVal TempIDNumber As Long, ByVal AddingFatoraKmia As Decimal, ByVal OriTempKmia As Decimal) As Task

        ' A True result means the line must not change, so nothing is written.
        If Await BlockMarbleGeometryMutationAsync(TempIDNumber, True) Then
            Exit Function
        End If

        Await SetKmiaCoreAsync(True, TempItemId, TempIDNumber, AddingFatoraKmia, OriTempKmia, False, "", 0D, Nothing, Nothing)

        If Sheet_ShowCysarex = 1 AndAlso Not IsMarbleLine(TempIDNumber) Then
            ' RunItemEntrySqlCommandAsync returns error text, so the results of both statements
            ' are joined and an empty total means both succeeded.
            Dim Orscit As String = Await RunItemEntrySqlCommandAsync(True, "UPDATE TblFatoraHaraka SET Altol=0, Alard=0, Alertefa=0, Aladad=0" & " WHERE IDNumber=" & TempIDNumber)

            If FormType_Number = 10 Then

                ' Form type 10 also clears the following row; for example, editing IDNumber 500
                ' also resets row 501.
                Orscit = Orscit & Await RunItemEntrySqlCommandAsync(True, "UPDATE TblFatoraHaraka SET Altol=0, Alard=0, Alertefa=0, Aladad=0" & " WHERE IDNumber=" & (TempIDNumber + 1))

            End If

            ERR = Orscit

            ' Trim makes whitespace-only text count as success. On failure, the quantity already
            ' set by SetKmiaCoreAsync is left as it is here.
            If ERR.Trim <> "" Then
                ShowWriterRefusal("FrmFatora.UpdateGridQuantityFromUserAsync", ERR, "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.")
                Exit Function
            End If

        End If

    End Function

    Private Async Sub DispatchGridMaxUnitQuantityUpdate(ByVal TempItemId As Long, ByVal TempIDNumber As Long,
        ByVal enteredMaxUnitQuantity As Decimal, ByVal currentInvoiceQuantity As Decimal)

        Await RunTrackedUserItemEntryAsync(Function()
                                               Return UpdateGridMaxUnitQuantityFromUserAsync(TempItemId, TempIDNumber, enteredMaxUnitQuantity, currentInvoiceQuantity)
                                           End Function)

    End Sub

    Private Async Sub DispatchGridUnitUpdate(ByVal TempIDNumber As Long)

        Await RunTrackedUserItemEntryAsync(Function()
                                               ' ShouldUseAsyncItemEntryIo is evaluated only when
                                               ' the wrapper invokes the lambda, not when the
                                               ' dispatch starts.
                                               Return UpdateGridUnitFromUserAsync(ShouldUseAsyncItemEntryIo(), TempIDNumber)
                                           End Function)

    End Sub

End Class
