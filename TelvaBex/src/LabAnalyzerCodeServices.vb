''' <summary>
''' Turns one analyzer code received from a lab device into a result field: the field is added to
''' the chosen template, then the device code is mapped to it.
''' </summary>
Public NotInheritable Class LabAnalyzerCodeServices

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Adds a numeric field (keyed by the analyzer's code when the catalog knows it) to the
    ''' template and maps the device code row to it with the unit factor and decimals given; the
    ''' mapping reprocesses the results that wait for this code. Returns the new field's id.
    ''' </summary>
    Public Shared Function CreateFieldAndMappingFromAnalyzerCode(cs As String, templateId As Long, deviceCodeId As Long, deviceName As String, deviceCode As String,
                                                                 fieldName As String, analyzerCode As String, deviceUnit As String, expectedText As String,
                                                                 unitFactor As Decimal, fieldUnit As String, decimalPlaces As Integer?,
                                                                 instrumentId As Long, user As Long) As Long
        Dim fieldId = LabTemplateSettingsService.AppendField(cs, templateId, analyzerCode, fieldName, "Numeric", fieldUnit, Nothing, Nothing, expectedText, user)
        LabDeviceConfigurationService.SaveCodeMap(cs, user, deviceCodeId, instrumentId, deviceCode, deviceName, fieldId, deviceUnit, unitFactor, decimalPlaces, True)
        Return fieldId
    End Function

End Class
