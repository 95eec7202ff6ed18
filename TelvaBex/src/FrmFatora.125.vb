' Finds which existing invoice line a new gift line should link to. The schema probe's result is
' cached in _giftLinkReadyFor and _giftLinkReady, so the database is only queried again when the
' connection string changes.
Imports System.Data.SqlClient
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Function GiftLinkColumnReadyAsync(ByVal useAsyncHeader As Boolean) As Task(Of Boolean)
        Dim connectionString As String = TelvaBexModule.OBJ.SQLconn.ConnectionString
        ' The cached flag only applies to the connection it was measured on, so a different
        ' connection string reruns the probe.
        If String.Equals(_giftLinkReadyFor, connectionString, StringComparison.Ordinal) Then
            Return _giftLinkReady
        End If

        ' COL_LENGTH gives NULL for a missing column, so this returns 0 or 1.
        Dim value As String = Await GetItemEntryValueAsync(useAsyncHeader, _
            "SELECT CASE WHEN COL_LENGTH(N'dbo.TblFatoraHaraka',N'GiftOfIDNumber') IS NULL THEN 0 ELSE 1 END AS ColumnReady", _
            "ColumnReady")

        _giftLinkReadyFor = connectionString
        _giftLinkReady = (TelvaBexModule.OBJ.ToDec(value) = 1)
        Return _giftLinkReady
    End Function

    Private Async Function ReadGiftParentIDNumberAsync(ByVal useAsyncHeader As Boolean) As Task(Of Long)
        ' AndAlso binds before OrElse, so form type 3 returns 0, as does AllowGift other than 1.
        If TelvaBexModule.OBJ.ToDec(TelvaBexModule.ProgDr("AllowGift")) <> 1 OrElse Me.FormType_Number <> 1 AndAlso Me.FormType_Number <> 5 Then
            Return 0L
        End If

        Dim columnReady As Boolean = Await GiftLinkColumnReadyAsync(useAsyncHeader)
        If Not columnReady Then
            Return 0L
        End If

        ' MAX takes the highest-numbered non-gift line for this invoice, document type and item.
        Dim dt As DataTable = Await GetItemEntryDataTableAsync(useAsyncHeader, _
            "SELECT MAX(IDNumber) AS ParentIDNumber FROM TblFatoraHaraka WHERE FatoraID=" & TelvaBexModule.OBJ.ToDec(Me.FatoraID.Text) & " AND DocumentType=" & Me.DocumentType_Sheet & " AND ItemID=" & TelvaBexModule.OBJ.ToDec(Me.ItemID.Text) & " AND ISNULL(GiftOfIDNumber,0)=0", Nothing)

        ' When no line matches, MAX still returns one row, holding NULL, which falls through to 0.
        If Not IsNothing(dt) AndAlso dt.Rows.Count > 0 AndAlso Not IsDBNull(dt.Rows(0)("ParentIDNumber")) Then
            Return CLng(TelvaBexModule.OBJ.ToDec(dt.Rows(0)("ParentIDNumber")))
        End If

        Return 0L
    End Function

End Class
