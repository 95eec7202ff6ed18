''' <summary>
''' Declares a public class that adds no members or behavior here.
''' </summary>
Public Class Rpt_prescription_A4

End Class
