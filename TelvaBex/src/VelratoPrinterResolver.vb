Imports System.Drawing.Printing

''' <summary>
''' Pure printer-name resolution for the cashier thermal devices: mapping a
''' configured printer name to an installed printer, and composing the
''' operator-facing failure/unavailable messages.
''' </summary>
Friend NotInheritable Class VelratoPrinterResolver
    ''' <summary>
    ''' Only shared members, so no instances are created.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>Names of the printers currently installed on this machine.</summary>
    Friend Shared Function InstalledPrinters() As List(Of String)
        Dim list As New List(Of String)()
        For Each p As String In PrinterSettings.InstalledPrinters
            list.Add(p)
        Next
        Return list
    End Function

    ''' <summary>
    ''' Resolve a requested printer name to an installed printer name (case-insensitive
    ''' exact match). A blank or "0" request is resolved against
    ''' <paramref name="defaultPrinter"/>. Returns Nothing when the effective request
    ''' is blank or names a printer that isn't installed.
    ''' </summary>
    Friend Shared Function Resolve(requested As String,
                                   installed As IEnumerable(Of String),
                                   Optional defaultPrinter As String = Nothing) As String
        Dim req As String = If(requested, "").Trim()
        ' "0" means the same as blank: fall back to the default printer. If that is also blank,
        ' the next line returns Nothing.
        If req = "" OrElse req = "0" Then req = If(defaultPrinter, "").Trim()
        If req = "" Then Return Nothing

        For Each p As String In installed
            ' Returns the installed spelling rather than the requested one, so later lookups use
            ' the exact system name.
            If String.Equals(p, req, StringComparison.OrdinalIgnoreCase) Then Return p
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Whether a printer name can actually be used to print: installed and with a
    ''' default paper size. This catches a name that Resolve maps to an entry which
    ''' nonetheless fails on its own (a stale or broken driver entry). A blank or "0"
    ''' name is not usable. An invalid printer returns False; any other failure while
    ''' probing is treated as usable so a spooler hiccup doesn't block printing to a
    ''' valid installed printer.
    ''' </summary>
    Friend Shared Function IsUsable(printerName As String) As Boolean
        Dim name As String = If(printerName, "").Trim()
        If name = "" OrElse name = "0" Then Return False

        Try
            Dim ps As New PrinterSettings() With {.PrinterName = name}
            If Not ps.IsValid Then Return False
            ' Reading the paper size can throw for a broken driver entry; the catches below handle
            ' that.
            Return ps.DefaultPageSettings.PaperSize IsNot Nothing
        Catch ex As InvalidPrinterException
            Return False
        Catch ex As Exception
            ' Any failure other than an invalid printer counts as usable, so a spooler error on an
            ' installed printer does not block printing. Only ps.IsValid or
            ' InvalidPrinterException can reject a name.
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Message shown when printing to a resolved device fails. Names the configured
    ''' printer (or just "the printer" when none is configured) and directs the
    ''' operator to the print settings; reassures them the invoice is saved.
    ''' </summary>
    Friend Shared Function PrintFailureMessage(printerName As String) As String
        Dim name As String = If(printerName, "").Trim()
        ' Uses the same blank or "0" rule as Resolve, so an unset printer is not shown by name.
        Dim who As String = If(name = "" OrElse name = "0", "الطابعة", "الطابعة «" & name & "»")
        Return "تعذرت الطباعة على " & who &
               ". تأكد أنها متصلة ومعرّفة في ويندوز، أو اختر طابعة أخرى من إعدادات الطباعة. الفاتورة محفوظة."
    End Function

    ''' <summary>
    ''' Message for the case where the configured cashier printer could not be
    ''' resolved at all. A blank or "0" request refers to the Windows default printer.
    ''' <paramref name="approved"/> adjusts the closing line for an approved invoice.
    ''' </summary>
    Friend Shared Function CashierUnavailableMessage(requested As String, approved As Boolean) As String
        Dim req As String = If(requested, "").Trim()
        Dim head As String
        If req = "" OrElse req = "0" Then
            head = "طابعة ويندوز الافتراضية غير متاحة. تحقق منها أو اختر طابعة الكاشير من الإعدادات."
        Else
            head = "طابعة الكاشير ""%REQ%"" غير متاحة. تأكد من تشغيلها وتوصيلها."
        End If
        ' Only the named-printer text holds the %REQ% placeholder, so this replace does nothing in
        ' the default-printer case.
        head = head.Replace("%REQ%", req)
        Dim tail As String
        If approved Then
            tail = " الفاتورة محفوظة ومعتمدة، واضغط طباعة لإعادتها."
        Else
            tail = " الفاتورة محفوظة. اضغط طباعة لإعادتها."
        End If
        Return head & tail
    End Function
End Class
