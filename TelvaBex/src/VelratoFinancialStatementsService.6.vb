' Declares private data holders nested in the service for the figures met while building financial
' statements: groups of unconfirmed mappings, statement line definitions, current and comparative
' totals for performance and position, equity amounts split by component and movement, a cash
' build result, and an imported comparative package with its display scale. Apart from
' EquityValues, which sums and buckets its own amounts, the types carry no logic.
Imports System.Collections.Generic
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaFinancialStatementsService

    Partial Private Class UnconfirmedMappingGroup
        ''' <summary>
        ''' The properties below read and write these fields directly with no checks, so any value,
        ''' including Nothing or a negative count, is kept as given.
        ''' </summary>
        Private _StatementCode As String
        Private _TreeName As String
        Private _AccountCount As Integer
        Private _GrossAmount As Decimal

        Public Property StatementCode As String
            Get
                Return _StatementCode
            End Get
            Set(value As String)
                _StatementCode = value
            End Set
        End Property

        Public Property TreeName As String
            Get
                Return _TreeName
            End Get
            Set(value As String)
                _TreeName = value
            End Set
        End Property

        Public Property AccountCount As Integer
            Get
                Return _AccountCount
            End Get
            Set(value As Integer)
                _AccountCount = value
            End Set
        End Property

        Public Property GrossAmount As Decimal
            Get
                Return _GrossAmount
            End Get
            Set(value As Decimal)
                _GrossAmount = value
            End Set
        End Property
    End Class
    Private Class LineDefinition
        Public Property LineCode As String
        Public Property Caption As String
        Public Property NoteCode As String
        Public Property RowKind As String
        Public Property SortOrder As Integer
    End Class
    Private Class PerformanceTotals
        Public Property CurrentProfit As Decimal
        Public Property ComparativeProfit As Decimal
        Public Property CurrentOci As Decimal
        Public Property ComparativeOci As Decimal
        ''' <summary>
        ''' Code keys match without regard to case, so "Cash" and "CASH" share one entry. Each
        ''' instance starts with its own empty dictionary.
        ''' </summary>
        Public Property CurrentByCode As New Dictionary(Of String, Decimal)(StringComparer.OrdinalIgnoreCase)
        Public Property ComparativeByCode As New Dictionary(Of String, Decimal)(StringComparer.OrdinalIgnoreCase)
    End Class
    Private Class PositionTotals
        ''' <summary>
        ''' Same case-insensitive keying as PerformanceTotals. Each instance gets fresh
        ''' dictionaries, so a current-period entry never appears in the comparative map.
        ''' </summary>
        Public Property CurrentByCode As New Dictionary(Of String, Decimal)(StringComparer.OrdinalIgnoreCase)
        Public Property ComparativeByCode As New Dictionary(Of String, Decimal)(StringComparer.OrdinalIgnoreCase)
        Public Property CurrentAssets As Decimal
        Public Property CurrentLiabilities As Decimal
        Public Property CurrentEquity As Decimal
        Public Property ComparativeAssets As Decimal
        Public Property ComparativeLiabilities As Decimal
        Public Property ComparativeEquity As Decimal
    End Class
    Private Class EquityValues
        Public Property Capital As Decimal
        Public Property Reserves As Decimal
        Public Property Retained As Decimal
        Public Property Partners As Decimal
        Public Property Other As Decimal
        ''' <summary>
        ''' Only the final sum is rounded; each component keeps its unrounded running value. For
        ''' example, Capital 100 plus Reserves 20.5 gives RoundMoney(120.5).
        ''' </summary>
        Public Function Total() As Decimal
            Return RoundMoney(Capital + Reserves + Retained + Partners + Other)
        End Function
        Public Sub Add(componentCode As String, value As Decimal)
            ' A code of Nothing becomes an empty string and lands in Other. Padding and case are
            ' ignored, so " retained " counts as RETAINED. Any unrecognised code also goes to
            ' Other instead of raising an error. Calls add, so repeated calls accumulate and
            ' negative values reduce the bucket.
            Select Case (If(componentCode, "")).Trim().ToUpperInvariant()
                Case "CAPITAL" : Capital += value
                Case "RESERVES" : Reserves += value
                Case "RETAINED" : Retained += value
                Case "PARTNERS" : Partners += value
                Case Else : Other += value
            End Select
        End Sub
    End Class
    ''' <summary>
    ''' Each movement gets its own EquityValues instance, so adding to one bucket never changes
    ''' another.
    ''' </summary>
    Private Class EquityPeriodResult
        Public Property Opening As New EquityValues()
        Public Property Contributions As New EquityValues()
        Public Property Distributions As New EquityValues()
        Public Property Transfers As New EquityValues()
        Public Property OtherMovements As New EquityValues()
        Public Property Profit As New EquityValues()
        Public Property Oci As New EquityValues()
        Public Property Reconciliation As New EquityValues()
        Public Property Closing As New EquityValues()
    End Class
    Private Class CashBuild
        ''' <summary>
        ''' Each CashBuild gets a new table named "CashPart" from the package result's table
        ''' factory.
        ''' </summary>
        Public Property Lines As DataTable = SilaFinancialStatementPackageResult.CreateStatementTable("CashPart")
        Public Property OpeningCash As Decimal
        Public Property ClosingCash As Decimal
        Public Property CanPrint As Boolean
        Public Property Message As String
    End Class
    Private Class ImportedComparativeSnapshot
        Public Property Package As SilaFinancialStatementPackageResult
        ''' <summary>
        ''' Holds the Decimal default of zero until a value is assigned.
        ''' </summary>
        Public Property DisplayScale As Decimal
    End Class

End Class
