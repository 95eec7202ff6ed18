''' <summary>
''' Prepares a report from title, header and footer text, chosen parts and a paper name.
''' </summary>
Public Interface IShiftAllDetailsReport
    Sub PrepareReport(ByVal titleText As String, ByVal headerText As String, ByVal footerText As String, ByVal selectedParts As IEnumerable(Of String), ByVal paperName As String)
End Interface
