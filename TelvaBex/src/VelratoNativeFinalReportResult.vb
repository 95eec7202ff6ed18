''' <summary>
''' Holds the values produced for one final report (a data table, a report object, a scope label,
''' gross and net income and opening-stock details) as plain read-write properties with no logic of
''' their own.
''' </summary>
Friend Class VelratoNativeFinalReportResult
    Private _Table As System.Data.DataTable
    Private _Report As Global.TelvaBex.SilaGenericTableReport
    Private _ScopeLabel As String
    ''' <summary>
    ''' GrossIncome and NetIncome are stored separately; setting one never recomputes the other, so
    ''' each holds whatever was last assigned.
    ''' </summary>
    Private _GrossIncome As Decimal
    Private _NetIncome As Decimal
    ''' <summary>
    ''' The opening-stock account ID and the HasOpeningStockRow flag are independent fields; nothing
    ''' here sets the flag from the ID, so a zero ID can sit beside a true flag.
    ''' </summary>
    Private _OpeningStockAccountID As Long
    Private _HasOpeningStockRow As Boolean

    Friend Property Table As System.Data.DataTable
        Get
            Return _Table
        End Get
        Set(ByVal value As System.Data.DataTable)
            _Table = value
        End Set
    End Property

    Friend Property Report As Global.TelvaBex.SilaGenericTableReport
        Get
            Return _Report
        End Get
        Set(ByVal value As Global.TelvaBex.SilaGenericTableReport)
            _Report = value
        End Set
    End Property

    Friend Property ScopeLabel As String
        Get
            Return _ScopeLabel
        End Get
        Set(ByVal value As String)
            _ScopeLabel = value
        End Set
    End Property

    Friend Property GrossIncome As Decimal
        Get
            Return _GrossIncome
        End Get
        Set(ByVal value As Decimal)
            _GrossIncome = value
        End Set
    End Property

    Friend Property NetIncome As Decimal
        Get
            Return _NetIncome
        End Get
        Set(ByVal value As Decimal)
            _NetIncome = value
        End Set
    End Property

    Friend Property OpeningStockAccountID As Long
        Get
            Return _OpeningStockAccountID
        End Get
        Set(ByVal value As Long)
            _OpeningStockAccountID = value
        End Set
    End Property

    Friend Property HasOpeningStockRow As Boolean
        Get
            Return _HasOpeningStockRow
        End Get
        Set(ByVal value As Boolean)
            _HasOpeningStockRow = value
        End Set
    End Property
End Class
