''' <summary>
''' Declares the class with no fields, methods or state in this declaration.
''' </summary>
Public Class RptFatora

End Class
