''' <summary>
''' Parsed form of a report's years value: distinct years, or all years.
''' </summary>
Friend NotInheritable Class SilaReportDefinitionYears
    Friend ReadOnly Years As New List(Of Integer)
    Friend AllYears As Boolean
End Class
