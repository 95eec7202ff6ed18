Public Class RptMakhzonHarakaGroup
    ''' <summary>
    ''' Grouped stock movement report printed from FrmMakhzonHaraka: one row per item with the quantities
    ''' in and out and their difference.
    ''' </summary>
End Class
