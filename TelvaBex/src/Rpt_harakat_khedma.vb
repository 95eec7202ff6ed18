Public Class Rpt_harakat_khedma
    ''' <summary>
    ''' Service movement report printed from FrmHarakatKhedma over the grid's rows, with the totals of
    ''' amount, count and discount that the caller passes.
    ''' </summary>
End Class
