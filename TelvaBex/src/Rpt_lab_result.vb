Public Class Rpt_lab_result
    ''' <summary>
    ''' Lab result sheet of one visit, printed from FrmLabResult and FrmSickFatora: one row per analysed
    ''' item with its result and normal value; the patient's age comes in the age parameter.
    ''' </summary>
End Class
