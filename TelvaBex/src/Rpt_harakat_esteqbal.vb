Public Class Rpt_harakat_esteqbal
    ''' <summary>
    ''' Reception movement report printed from FrmHarakatEsteqbal over the grid's rows; the four cash and
    ''' deferred totals and SumAll are the texts shown on the screen.
    ''' </summary>
End Class
