' Holds three settings: SchemaReady, Enabled and PickMode, which default to False, False and 0.
Imports System

Public NotInheritable Class SilaSubLedgerCompanySettings
    Public Sub New()
    End Sub

    Public Property SchemaReady As Boolean
    Public Property Enabled As Boolean
    Public Property PickMode As Integer
End Class
