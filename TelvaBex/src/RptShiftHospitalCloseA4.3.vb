' Declares a nested container of auto-implemented properties inside the partial report class; it
' has no logic, so any formatting or parsing of these values happens wherever they are assigned or
' read.
Imports DevExpress.XtraPrinting.Native.ExportOptionsPropertiesNames
Imports DevExpress.Utils.Text.Internal.CharacterSequenceValidationData

Partial Public Class RptShiftHospitalCloseA4
    Inherits DevExpress.XtraReports.UI.XtraReport

    Public Class HospitalCloseValues


        ''' <summary>
        ''' BankCells is the only array property; it stays Nothing until assigned, so readers must
        ''' check it before indexing.
        ''' </summary>
        Public Property BankCells() As String()
        ''' <summary>
        ''' Each string property likewise defaults to Nothing, not an empty string, until set.
        ''' </summary>
        Public Property CashAjez As String
        Public Property CashFaied As String
        Public Property BankAjez As String
        Public Property BankFaied As String
        Public Property NetCaption As String
        Public Property NetValue As String
        Public Property FatoraTotal As String
        Public Property FatoraByPayKind As String
        Public Property ReceiptIn As String
        Public Property ReceiptOut As String
        Public Property ReceiptSettlement As String
        Public Property PrintedBy As String
    End Class


End Class
