''' <summary>
''' Declares a public class that has no members, fields or behavior.
''' </summary>
Public Class Rpt_final_khedma

End Class
