''' <summary>
''' Holds the result of refreshing invoice item ratios: an expected snapshot string, schema and
''' automatic-row flags, the resulting rows, and an error message.
''' </summary>
Public NotInheritable Class VelratoInvoiceItemRatioRefreshResult
    Public Property ExpectedSnapshot As String
    Public Property HasAutomaticRows As Boolean
    Public Property SchemaReady As Boolean
    Public Property Rows As DataTable
    Public Property ErrorMessage As String
End Class
