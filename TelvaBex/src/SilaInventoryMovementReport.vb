' Carries one item's movement report (header, quantity, value and cost totals, row counts and
' detail rows) as plain properties; nothing here derives totals or balances from Lines, so they
' hold only what is assigned.
Option Strict On

Imports System.Collections.Generic

Public Class SilaInventoryMovementReport
    Public Property Title As String = "كشف حركة الصنف"
    Public Property Subtitle As String = ""
    Public Property ExecutedAt As Date = Date.Now
    Public Property SelectedItemId As Integer = 0
    Public Property SelectedItemName As String = ""

    Public Property OpeningBalance As Decimal = 0D
    Public Property TotalIncomingQuantity As Decimal = 0D
    Public Property TotalOutgoingQuantity As Decimal = 0D
    Public Property FinalBalance As Decimal = 0D

    Public Property TotalIncomingValue As Decimal = 0D
    Public Property TotalOutgoingValue As Decimal = 0D
    Public Property NetValue As Decimal = 0D
    ''' <summary>
    ''' Both flags lack an initializer, so they start False.
    ''' </summary>
    Public Property CostsAvailable As Boolean
    Public Property ValuesAvailable As Boolean

    Public Property TotalIncomingCost As Decimal = 0D
    Public Property TotalOutgoingCost As Decimal = 0D
    Public Property NetCost As Decimal = 0D

    Public Property SourceRowCount As Integer = 0
    ''' <summary>
    ''' AppliedRowCap defaults to Nothing, and no code here ties it, WasTruncated or SourceRowCount
    ''' to Lines.Count.
    ''' </summary>
    Public Property AppliedRowCap As Integer? = Nothing
    Public Property WasTruncated As Boolean = False
    ''' <summary>
    ''' Lines starts as an empty list rather than Nothing.
    ''' </summary>
    Public Property Lines As New List(Of InventoryMovementReportRow)()
End Class
