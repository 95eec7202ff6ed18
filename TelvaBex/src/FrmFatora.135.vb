' Shows the current invoice's profit on demand. The click and mouse-enter handlers call
' ShowInvoiceProfitAsync. It snapshots the form's invoice id, document types, rate and net total,
' then loads the summed item cost and the extra charge rows in one batch query. A counter shared
' through Interlocked, together with the shortcut document version, lets only the newest request
' whose snapshot still matches the form write to ShowFatoraRebah.
Imports System.Drawing.Text
Imports System.Threading
Imports DevExpress.DXperience
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Primitives
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraRichEdit.Commands
Imports ZaldaTor
Imports System.Data.SqlClient

Partial Public Class FrmFatora
    Inherits XtraForm

    Private Async Sub ShowCost_Click(sender As Object, e As EventArgs) Handles ShowCost.Click
        ' The timer is enabled only after the item cost display has been awaited.
        Await ShowItemCostAsync()
        Me.TimerShowItemCost.Enabled = True
    End Sub

    Private Async Function ShowInvoiceProfitAsync() As Task
        ' The counter is bumped before the permission check, so even a request that returns early
        ' makes any older request that is still loading stale.
        Dim requestVersion = Interlocked.Increment(_invoiceProfitDisplayVersion)
        ' Work continues only when there is no user row or the user's BarMojmalDakhl flag equals
        ' 1.
        If Not (IsNothing(UserDr) OrElse UserDr("BarMojmalDakhl") = 1) Then Return

        ' A zero rate becomes 1 here, so the later ItemCost / currSarf division cannot divide by
        ' zero.
        If OBJ.ToDec(Me.CurrSarf.Text) = 0 Then
            Me.CurrSarf.Text = 1
        End If

        Dim shortcutVersion = _shortcutDocumentVersion
        Dim fatoraId As Object = OBJ.ToDec(Me.FatoraID.Text)
        Dim docType As Object = OBJ.ToDec(Me.DocumentType.Text)
        Dim docTypeSheet As Object = Me.DocumentType_Sheet
        Dim currSarf As Object = OBJ.ToDec(Me.CurrSarf.Text)
        Dim currFatoraAlsafy As Object = OBJ.ToDec(Me.CurrFatoraAlsafy.Text)

        ' The display is reset before loading, so a failed query, which returns in the Catch,
        ' leaves 0.000 rather than an older invoice's profit.
        Me.ShowFatoraRebah.Text = "0.000"

        ' Each line's cost is InventoryCostTotal, or ItemCost * Kmia when that is null. Deleted
        ' invoices are excluded.
        Dim SQLItemCost As String =
"SELECT SUM(COALESCE(b.InventoryCostTotal,b.ItemCost*b.Kmia)) AS ItemCost FROM TblFatora a JOIN TblFatoraHaraka b ON ( a.FatoraID=b.FatoraID AND a.DocumentType=" & docTypeSheet & " AND b.DocumentType=" & docTypeSheet & " ) " &
"WHERE a.Del<>1 AND a.FatoraID=" & fatoraId

        Dim SQLNisba As String = "SELECT * FROM TblFatoraNisba WHERE FatoraID=" & fatoraId &
                " AND DocumentType=" & docType

        Dim pageDs As DataSet = Nothing
        Try
            pageDs = Await VelratoReadOnlyDataLoader.ExecuteDataSetBatchAsync(
                {SQLItemCost, SQLNisba}, InvoiceMinimumRowHeight, Nothing)
        Catch
            Return
        End Try

        Using pageDs
            ' After the await, the result is dropped if a newer request started, the form is
            ' closing, or any snapshot value no longer matches the form.
            If requestVersion <> Interlocked.Read(_invoiceProfitDisplayVersion) OrElse Me.IsDisposed OrElse Me.Disposing Then Return
            If shortcutVersion <> _shortcutDocumentVersion Then Return
            If fatoraId <> OBJ.ToDec(Me.FatoraID.Text) OrElse
                docType <> OBJ.ToDec(Me.DocumentType.Text) OrElse
                docTypeSheet <> Me.DocumentType_Sheet OrElse
                currSarf <> OBJ.ToDec(Me.CurrSarf.Text) OrElse
                currFatoraAlsafy <> OBJ.ToDec(Me.CurrFatoraAlsafy.Text) Then Return

            Dim ItemCost As Decimal = 0
            If pageDs.Tables.Count > 0 AndAlso pageDs.Tables(0).Rows.Count > 0 Then
                If Not IsDBNull(pageDs.Tables(0).Rows(0)("ItemCost")) _
                    Then ItemCost = OBJ.ToDec(pageDs.Tables(0).Rows(0)("ItemCost"))
            End If

            ' Cost is converted by the rate before it is subtracted. For example, a net total of
            ' 150, a cost of 200 and a rate of 2 give 150 - 100 = 50.
            Dim ShowItemCost As Object = OBJ.ToDec(currFatoraAlsafy - (ItemCost / currSarf), "n3")

            If pageDs.Tables.Count > 1 Then
                Dim DtNisba As DataTable = pageDs.Tables(1)
                If DtNisba.Rows.Count > 0 Then
                    Dim NisbaQemaTotal As Double = 0
                    Dim QemaVal As Object
                    For I As Integer = 0 To DtNisba.Rows.Count - 1
                        Dim Val_NisbaQema As Double = 0
                        Dim NisbaQema As Object = DtNisba.Rows(I)("NisbaQema")

                        ' A value like "10%" is a share of the net total (15 of 150), and any
                        ' other value is a fixed amount. Their sum is subtracted, so 50 becomes
                        ' 35.
                        If NisbaQema.Contains("%") Then
                            Val_NisbaQema = currFatoraAlsafy * (OBJ.ToDec(NisbaQema.Split("%")(0)) / 100)
                        Else
                            Val_NisbaQema = OBJ.ToDec(NisbaQema)
                        End If
                        NisbaQemaTotal = NisbaQemaTotal + Val_NisbaQema
                    Next
                    QemaVal = OBJ.ToDec(NisbaQemaTotal, "n3")
                    ShowItemCost = OBJ.ToDec(OBJ.ToDec(ShowItemCost) - QemaVal, "n3")
                End If
            End If
            Me.ShowFatoraRebah.Text = ShowItemCost
        End Using
    End Function

    Private Async Sub ShowFatoraRebah_MouseEnter(sender As Object, e As EventArgs) Handles ShowFatoraRebah.MouseEnter
        ' Hovering recomputes the profit each time, and the version check drops stale overlapping
        ' results.
        Await Me.ShowInvoiceProfitAsync()
    End Sub

    Private Async Sub ShowRebah_Click(sender As Object, e As EventArgs) Handles ShowRebah.Click
        Await ShowInvoiceProfitAsync()
        Me.TimerShowFatoraRebah.Enabled = True
    End Sub

End Class
