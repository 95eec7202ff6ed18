''' <summary>
''' Holds plain settable state for one cost accounting draft: source text, a mode starting as
''' "profitability", a date range, a default-date flag, two cost-center slots and a work order id.
''' </summary>
Public Class SilaCostAccountingDraft

    Public Property OriginalText As String = ""
    Public Property Mode As String = "profitability"
    Public Property MissingTarget As String = ""
    ''' <summary>
    ''' Both dates are kept as strings, and nothing in this class checks their format or order.
    ''' </summary>
    Public Property FromDate As String = ""
    Public Property ToDate As String = ""
    Public Property UsedDefaultDate As Boolean = False

    Public Property CostCenterId As Integer = 0
    Public Property CostCenterName As String = ""
    Public Property CostCenterText As String = ""

    Public Property SecondCostCenterId As Integer = 0
    Public Property SecondCostCenterName As String = ""
    Public Property SecondCostCenterText As String = ""

    Public Property WorkOrderId As Integer = 0

End Class
