Partial Public Class FrmSickEwa
    ''' <summary>A patient chosen by the opener; the form loads it when no stay is given.</summary>
    Public Property SelectedSickNo As Long = 0
End Class
