Partial Public Class FrmEsal

    ''' <summary>
    ''' After the smart import dialog closes: when the import saved receipts, the last one opens in
    ''' the form (loaded as an existing voucher), so the new accounts and numbers show at once.
    ''' </summary>
    Private Shared Sub ReceiptSmartCreateProductLookup(form As FrmEsal, profile As VelratoReceiptsImportProfile)
        If form Is Nothing OrElse form.IsDisposed OrElse profile Is Nothing OrElse profile.SavedReceipts.Count = 0 Then Return
        form.EsalID.Text = profile.SavedReceipts(profile.SavedReceipts.Count - 1).Item1
        form.EsalID_KeyDown(Nothing, Nothing, False)
    End Sub
End Class
