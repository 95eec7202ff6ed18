''' <summary>Kind of field offered in the report field catalog.</summary>
Public Enum SilaReportFieldKind
    Data
    Parameter
    Value
    Element
End Enum
