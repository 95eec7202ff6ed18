Public Class Rpt_doctor_reased
    ''' <summary>
    ''' Doctors' daily report printed from FrmDoctorMelsavel over the grid's rows. Titel and titel2 carry
    ''' the filters; XrTableSum, shown on request, holds the cash and deferred totals the caller passes.
    ''' </summary>
End Class
