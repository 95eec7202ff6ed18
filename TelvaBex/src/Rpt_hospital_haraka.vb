Public Class Rpt_hospital_haraka
    ''' <summary>
    ''' Hospital movement report printed from FrmHarakatEsteqbal: one row per doctor with cash and company
    ''' totals; SumErad is the revenue the caller works out.
    ''' </summary>
End Class
