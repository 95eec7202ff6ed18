''' <summary>
''' Holds one metric's name, domain, default action, detail level, description and synonyms.
''' </summary>
Public Class SilaMetricDefinition
    Public Property Name As String
    Public Property Domain As String
    Public Property DefaultAction As String
    Public Property DefaultDetailLevel As String
    Public Property Description As String
    Public Property Synonyms As String()
End Class
