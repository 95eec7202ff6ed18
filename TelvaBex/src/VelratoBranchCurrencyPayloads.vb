Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>One side of a simple currency dispenser captured offline.</summary>
Public NotInheritable Class VelratoBranchCurrencySide

    ''' <summary>The account selected on this side.</summary>
    Public AccountId As Long

    ''' <summary>The currency used on this side.</summary>
    Public CurrencyId As Integer

    ''' <summary>The exchange rate used while capturing.</summary>
    Public Rate As String = String.Empty

    ''' <summary>The amount entered on this side.</summary>
    Public Amount As String = String.Empty

    ''' <summary>The locally carried value.</summary>
    Public LocalValue As String = String.Empty

    ''' <summary>The selected cost-center ID.</summary>
    Public CostCenterId As Long

End Class

''' <summary>One open estimate withdrawal captured while offline.</summary>
Public NotInheritable Class VelratoBranchCurrencyCharge

    ''' <summary>The withdrawn amount.</summary>
    Public Amount As String = String.Empty

    ''' <summary>The charged account.</summary>
    Public AccountId As Long

    ''' <summary>The cash account paying the withdrawal.</summary>
    Public PayAccountId As Long

    ''' <summary>Whether the withdrawal is loaded on cost.</summary>
    Public LoadOnCost As Boolean

    ''' <summary>The withdrawal currency.</summary>
    Public CurrencyId As Integer

    ''' <summary>The withdrawal rate stored with the row.</summary>
    Public Rate As String = String.Empty
    ''' <summary>The free note carried with the withdrawal.</summary>
    Public Note As String

End Class

''' <summary>Carries one currency dispenser record captured offline.</summary>
Public NotInheritable Class VelratoBranchCurrencyCapture

    ''' <summary>The simple dispenser kind.</summary>
    Public Kind As Integer

    ''' <summary>When greater than zero, post this capture to the same accounting
    ''' sheet as an already uploaded branch queue batch.</summary>
    Public SheetId As Long

    ''' <summary>The debit side.</summary>
    Public Debit As New VelratoBranchCurrencySide()

    ''' <summary>The credit side.</summary>
    Public Credit As New VelratoBranchCurrencySide()

    ''' <summary>The customer when the purchase or sale is direct.</summary>
    Public CustomerId As Long

    ''' <summary>Whether the purchase or sale is direct.</summary>
    Public Direct As Boolean?

    ''' <summary>The simple dispenser note.</summary>
    Public Note As String = String.Empty

    ''' <summary>The selected branch.</summary>
    Public BranchId As Long

    ''' <summary>The selected project.</summary>
    Public ProjectId As Long

    ''' <summary>The selected project item.</summary>
    Public ProjectItemId As Long

    ''' <summary>The open estimate withdrawals.</summary>
    Public Charges As List(Of VelratoBranchCurrencyCharge)

    ''' <summary>The record classification.</summary>
    Public Classification As Integer

    ''' <summary>The offline reference.</summary>
    Public [Ref] As String = String.Empty

    ''' <summary>The device identifier.</summary>
    Public Device As String = String.Empty

    ''' <summary>The original UTC capture time supplied by the client.</summary>
    Public CapturedUtc As DateTime

    ''' <summary>The original local calendar date supplied by the client.</summary>
    Public LocalDate As String = String.Empty

End Class
