Public Class RptItemSale
    ''' <summary>
    ''' Item sales (or unsold items) report printed from FrmMakhzonHaraka; RptTitel names which list it is.
    ''' </summary>
End Class
