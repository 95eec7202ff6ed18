Imports System.Data.SqlClient

' Reads of an invoice's hospital admission link (TblInvoiceAdmissionLink) in one company and book,
' for work off the UI thread.
Public NotInheritable Class clsFatoras

    Public Property ConnectionString As String
    Public Property DocumentType As Long

    ' The admission number linked to the invoice in this book: the linked entry number, or the
    ' admission id as text; "" when there is none (or no link table).
    Public Function SelectAdmissionNoText(fatoraId As Long) As String
        Dim value = ReadLinks("SELECT TOP (1) ISNULL(NULLIF(LTRIM(RTRIM(EnterNo)), N''), CONVERT(nvarchar(50), EwaID)) FROM dbo.TblInvoiceAdmissionLink WHERE DocumentType = @doctype AND FatoraID = @fatora AND ISNULL(Del, 0) <> 1", fatoraId)
        Return If(value.Rows.Count = 0 OrElse value.Rows(0).IsNull(0), "", Convert.ToString(value.Rows(0)(0), Globalization.CultureInfo.InvariantCulture))
    End Function

    ' Every live admission link of an invoice number, whatever its book: TYPE is the book and
    ' COST_CENTER1 the admission number.
    Public Function SelectDocLocalVisit(fatoraId As Long) As DataTable
        Return ReadLinks("SELECT DocumentType AS [TYPE], EwaID AS COST_CENTER1 FROM dbo.TblInvoiceAdmissionLink WHERE FatoraID = @fatora AND ISNULL(Del, 0) <> 1", fatoraId)
    End Function

    Private Function ReadLinks(sql As String, fatoraId As Long) As DataTable
        Dim table As New DataTable
        Using connection As New SqlConnection(ConnectionString),
              command As New SqlCommand("IF OBJECT_ID(N'dbo.TblInvoiceAdmissionLink', N'U') IS NOT NULL " & sql, connection),
              adapter As New SqlDataAdapter(command)
            command.Parameters.Add("@doctype", SqlDbType.BigInt).Value = DocumentType
            command.Parameters.Add("@fatora", SqlDbType.BigInt).Value = fatoraId
            adapter.Fill(table)
        End Using
        Return table
    End Function

End Class
