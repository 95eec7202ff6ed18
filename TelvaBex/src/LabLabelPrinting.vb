' Reads and saves two lab-label settings that live on the company-wide TblProgSetting row
' (ProgGroupNo null or 0): the label printer name and whether labels print at reception. Both
' readers prefer the cached settings row in TelvaBexModule.ProgDr when it carries the column, fall
' back to the public queries otherwise, and turn any exception into "" or False. ResolveMode
' combines the configured name with InstalledPrinters to choose between silent printing and
' preview. SaveSettings writes both columns and then copies the new values into ProgDr, so later
' reads see them without a reload.
Imports System.Data.SqlClient
Imports System.Drawing.Printing

Public NotInheritable Class LabLabelPrinting
    ''' <summary>
    ''' TOP(1) with ORDER BY IDNumber reads the lowest-ID company-wide row when several exist.
    ''' SaveSettings updates all of them, so they stay equal.
    ''' </summary>
    Public Const PrinterQuery As String = "SELECT TOP(1) LabLabelPrinter FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber"
    Public Const ReceptionQuery As String = "SELECT TOP(1) LabLabelsAtReception FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Blank, "0", or a null printer list gives Preview. Otherwise the trimmed name is matched
    ''' against each trimmed installed name, ignoring case. For example, " hp laser " matches "HP
    ''' Laser" and gives SilentPrintDialog, while a name not installed falls back to Preview.
    ''' </summary>
    Public Shared Function ResolveMode(printerName As String, installedPrinters As IEnumerable(Of String)) As LabLabelPrintMode
        Dim selected = If(printerName, "").Trim()
        If selected.Length = 0 OrElse selected = "0" OrElse installedPrinters Is Nothing Then Return LabLabelPrintMode.Preview
        Return If(installedPrinters.Any(Function(installed) String.Equals(If(installed, "").Trim(), selected, StringComparison.OrdinalIgnoreCase)), LabLabelPrintMode.SilentPrintDialog, LabLabelPrintMode.Preview)
    End Function

    Public Shared Function InstalledPrinters() As List(Of String)
        Dim printers As New List(Of String)()
        ' An exception while enumerating is swallowed, so the caller gets the names gathered so
        ' far, possibly an empty list, rather than an error.
        Try
            For Each printer As String In PrinterSettings.InstalledPrinters
                printers.Add(printer)
            Next
        Catch
        End Try
        Return printers
    End Function

    Public Shared Function ConfiguredPrinter() As String
        Try
            ' The column check lets an older cached row without the column fall through to the
            ' database query instead of throwing on an unknown column.
            If TelvaBexModule.ProgDr IsNot Nothing AndAlso TelvaBexModule.ProgDr.Table.Columns.Contains("LabLabelPrinter") Then
                Return If(TelvaBexModule.ProgDr.IsNull("LabLabelPrinter"), "", Convert.ToString(TelvaBexModule.ProgDr("LabLabelPrinter")).Trim())
            End If
            ' A null result from GetValue becomes "", which ResolveMode treats as Preview.
            Return If(TelvaBexModule.OBJ.GetValue(PrinterQuery, "LabLabelPrinter"), "").Trim()
        Catch
            Return ""
        End Try
    End Function

    Public Shared Function LabelsAtReception() As Boolean
        Try
            If TelvaBexModule.ProgDr IsNot Nothing AndAlso TelvaBexModule.ProgDr.Table.Columns.Contains("LabLabelsAtReception") Then
                ' A NULL column, an empty value, or any read failure counts as off. Only values
                ' that SilaExpiryDateSettings.IsOn accepts count as on.
                Return Not TelvaBexModule.ProgDr.IsNull("LabLabelsAtReception") AndAlso SilaExpiryDateSettings.IsOn(Convert.ToString(TelvaBexModule.ProgDr("LabLabelsAtReception")))
            End If
            Dim value As String = TelvaBexModule.OBJ.GetValue(ReceptionQuery, "LabLabelsAtReception")
            Return value <> "" AndAlso SilaExpiryDateSettings.IsOn(value)
        Catch
            Return False
        End Try
    End Function

    Public Shared Sub SaveSettings(cs As String, printerName As String, atReception As Boolean, user As Long)
        ' The caller must pass the current user's number and hold laboratory-configuration
        ' permission. Otherwise nothing is written.
        If user <> MedicalClinicalSql.UserNo() OrElse Not MedicalSpecialtySettingsService.CanConfigureLaboratory() Then
            Throw New UnauthorizedAccessException("إعدادات الملصقات تتطلب صلاحية إعداد المختبر.")
        End If
        Dim selected = If(printerName, "").Trim()
        ' The 100-character limit matches the NVarChar(100) parameter below, so longer names are
        ' rejected instead of truncated.
        If selected.Length > 100 Then Throw New ArgumentException("اسم الطابعة أطول من 100 حرف.")
        Using connection As New SqlConnection(cs)
            connection.Open()
            ' Confirms both columns exist before the UPDATE, so a database that has not been
            ' upgraded yields a clear message rather than an invalid-column SQL error.
            Using check As New SqlCommand("SELECT CASE WHEN COL_LENGTH(N'dbo.TblProgSetting',N'LabLabelPrinter') IS NULL OR COL_LENGTH(N'dbo.TblProgSetting',N'LabLabelsAtReception') IS NULL THEN 0 ELSE 1 END", connection)
                If Convert.ToInt32(check.ExecuteScalar(), System.Globalization.CultureInfo.InvariantCulture) <> 1 Then Throw New InvalidOperationException("قاعدة البيانات لم تُحدَّث بعد لإعدادات الملصقات؛ أعد تشغيل البرنامج بعد التحديث.")
            End Using
            Using command As New SqlCommand("UPDATE dbo.TblProgSetting SET LabLabelPrinter=@printer,LabLabelsAtReception=@reception WHERE ISNULL(ProgGroupNo,0)=0", connection)
                ' An empty name is stored as NULL, which ConfiguredPrinter reads back as "".
                command.Parameters.Add("@printer", SqlDbType.NVarChar, 100).Value = If(selected.Length = 0, DBNull.Value, CType(selected, Object))
                command.Parameters.Add("@reception", SqlDbType.Bit).Value = atReception
                ' Zero affected rows means there is no company-wide settings row to hold the
                ' values.
                If command.ExecuteNonQuery() = 0 Then Throw New InvalidOperationException("لا يوجد صف إعدادات عام للشركة.")
            End Using
        End Using

        ' The cache is touched only after the database write succeeded. A throw above leaves
        ' ProgDr unchanged.
        If TelvaBexModule.ProgDr IsNot Nothing Then
            If TelvaBexModule.ProgDr.Table.Columns.Contains("LabLabelPrinter") Then TelvaBexModule.ProgDr("LabLabelPrinter") = If(selected.Length = 0, DBNull.Value, CType(selected, Object))
            If TelvaBexModule.ProgDr.Table.Columns.Contains("LabLabelsAtReception") Then TelvaBexModule.ProgDr("LabLabelsAtReception") = atReception
        End If
    End Sub
End Class
