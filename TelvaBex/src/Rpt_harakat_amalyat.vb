Public Class Rpt_harakat_amalyat
    ''' <summary>
    ''' Operations list printed from the operations screens: one row per operation line, the total of
    ''' DocAlqema passed in SumTotal. FrmAlamalyat relabels XrLabel1 and the number column XrTableCell10.
    ''' </summary>
End Class
