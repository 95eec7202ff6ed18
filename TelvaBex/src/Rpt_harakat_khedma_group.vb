Public Class Rpt_harakat_khedma_group
    ''' <summary>
    ''' Service movement report grouped by service, printed from FrmHarakatKhedma, with the totals of
    ''' amount, count and discount that the caller passes.
    ''' </summary>
End Class
