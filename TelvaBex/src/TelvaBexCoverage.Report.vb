''' <summary>
''' Gives the fiscal year start for inventory reports: the stored YearStartDate setting when it is
''' usable, otherwise January 1 of the reference date's year.
''' </summary>
Public NotInheritable Class SilaInventoryReportDateDefaults
    Private Sub New()
    End Sub

    Public Shared Function FiscalYearStart(ByVal programSettings As DataRow, ByVal referenceDate As Date) As Date
        If programSettings IsNot Nothing AndAlso programSettings.Table IsNot Nothing AndAlso
           programSettings.Table.Columns.Contains("YearStartDate") Then
            Dim yearStartValue As Object = programSettings("YearStartDate")
            ' A DBNull or non-date value falls through to the fallback, and any time part of a
            ' valid date is dropped.
            If yearStartValue IsNot Nothing AndAlso yearStartValue IsNot DBNull.Value AndAlso IsDate(yearStartValue) Then
                Return CDate(yearStartValue).Date
            End If
        End If

        ' This is reached when the settings row, its table or the column is missing, or when the
        ' value is unusable.
        Return New Date(referenceDate.Year, 1, 1)
    End Function
End Class
