''' <summary>
''' One rendered paper: its kind, the printer it goes to, its page count
''' and its PDF bytes.
''' </summary>
Public NotInheritable Class SilaOfflinePrintPaper

    Public Kind As String = String.Empty
    Public SilaPrinter As String = String.Empty
    Public Pages As Integer
    Public Pdf As Byte()

End Class

''' <summary>
''' The rendered papers of one print, with the kitchen papers that were
''' skipped reported in <see cref="SkippedKitchen"/>.
''' </summary>
Public NotInheritable Class SilaOfflineRenderResult

    ''' <summary>
    ''' Read-only reference: add to this list in place.
    ''' </summary>
    Public ReadOnly Papers As New List(Of SilaOfflinePrintPaper)()
    Public SkippedKitchen As String = String.Empty
    Public Code As String = String.Empty

End Class

''' <summary>
''' The outcome of sending one paper to its printer, by kind and printer.
''' </summary>
Public NotInheritable Class SilaOfflinePrintJob

    Public Kind As String = String.Empty
    Public Printer As String = String.Empty
    Public Printed As Boolean
    Public Code As String = String.Empty
    Public Pages As Integer
    Public Pdf As Byte()

End Class

''' <summary>
''' The options of one print command: copies, the cash-drawer signal,
''' reprint, the official number, the paper families and the paper printer.
''' </summary>
Public NotInheritable Class SilaOfflinePrintOptions

    ''' <summary>
    ''' Copies starts at 1, and both paper families are on unless cleared.
    ''' </summary>
    Public Copies As Integer = 1
    Public OpenDrawer As Boolean
    Public Reprint As Boolean
    Public OfficialNumber As String = String.Empty
    Public Paper As Boolean = True
    Public Kitchen As Boolean = True
    Public PaperPrinter As String = String.Empty

End Class

''' <summary>
''' The outcome of a print command, job by job, so partial success is
''' reported as it is.
''' </summary>
Public NotInheritable Class SilaOfflinePrintResult

    Public ReadOnly Jobs As New List(Of SilaOfflinePrintJob)()
    Public SkippedKitchen As String = String.Empty
    Public NumberUsed As String = String.Empty
    Public DrawerOpened As Boolean
    ''' <summary>
    ''' Both counts are recomputed from Jobs on every read and always add up to Jobs.Count.
    ''' </summary>
    Public ReadOnly Property PrintedCount As Integer
        Get
            Dim n = 0
            For Each j In Jobs
                If j.Printed Then n += 1
            Next
            Return n
        End Get
    End Property
    Public ReadOnly Property FailedCount As Integer
        Get
            Dim n = 0
            For Each j In Jobs
                If Not j.Printed Then n += 1
            Next
            Return n
        End Get
    End Property

End Class

''' <summary>
''' A printing failure carrying a short code, so a UI catches one type and
''' reads the code.
''' </summary>
Public NotInheritable Class SilaOfflinePrintException
    Inherits Exception

    Public ReadOnly Property Code As String

    Public Sub New(code As String)
        ' The code also becomes the exception Message.
        MyBase.New(code)
        Me.Code = code
    End Sub

End Class
