''' <summary>
''' Declares a public class that has no members or behavior here.
''' </summary>
Public Class RptBarcodeLabelHozmaSlab

End Class
