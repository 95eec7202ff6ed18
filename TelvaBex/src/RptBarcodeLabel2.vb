''' <summary>
''' Declares a public class whose body here defines no fields or methods.
''' </summary>
Public Class RptBarcodeLabel2

End Class
