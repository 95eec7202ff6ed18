' Declares data holders only: KitchenPrint pairs a printer and role with an XtraReport,
' KitchenTicket pairs them with a page count and PDF bytes, and KitchenResult collects tickets
' alongside a Skipped string.
Imports System.Collections.Generic
Imports DevExpress.XtraReports.UI

Partial Public NotInheritable Class SilaWebPrints
    Friend NotInheritable Class KitchenTicket
        Public Printer As String = ""
        Public Role As String = ""
        Public Pages As Integer
        Public Pdf() As Byte
    End Class

    Friend NotInheritable Class KitchenResult
        ''' <summary>
        ''' ReadOnly fixes only the list reference; tickets can still be added to it.
        ''' </summary>
        Public ReadOnly Tickets As New List(Of KitchenTicket)
        Public Skipped As String
    End Class

    Private NotInheritable Class KitchenPrint
        Public Printer As String = ""
        Public Role As String = ""
        Public Report As XtraReport
    End Class

End Class
