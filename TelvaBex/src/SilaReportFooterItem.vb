' Holds one captioned footer entry of a report, with its value text, kind and highlight flag.
Option Strict On
Option Explicit On


Public Class SilaReportFooterItem
    Public Property Caption As String = ""
    Public Property ValueText As String = ""
    Public Property ValueKind As String = ""
    Public Property Highlight As Boolean = False
End Class
