Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' The authorization a production document's effective lifecycle (restore or delete of its
''' correction) runs inside the posting transaction, at each stage the lifecycle names.
''' </summary>
Friend NotInheritable Class SilaInvoiceDocumentPostingAuthorization

    Private Sub New()
    End Sub

    ''' <summary>
    ''' True when the captured authority still belongs to the acting user, the supplied header
    ''' names the locked source document, the review recipient (if any) is a known user, and the
    ''' source and correction book pass the production-correction checks for this stage
    ''' (restore approves, delete cancels).
    ''' </summary>
    Friend Shared Function AuthorizeWithinTransaction(ByVal con As SqlConnection, ByVal tx As SqlTransaction,
                                                      ByVal headerValues As IDictionary(Of String, Object),
                                                      ByVal source As DataRow, ByVal target As DataRow,
                                                      ByVal authority As SilaQaidDocumentCommandService.CurrentAuthority,
                                                      ByVal operation As String, ByVal stage As String,
                                                      ByVal deleting As Boolean, ByVal reviewRecipientUserNo As Long,
                                                      ByVal actor As Long) As Boolean
        ' Only the invoice save operation is authorized here.
        If Not String.Equals(operation, "SAVE_INVOICE", StringComparison.Ordinal) Then Return False
        If con Is Nothing OrElse tx Is Nothing OrElse source Is Nothing OrElse target Is Nothing OrElse
           authority Is Nothing OrElse actor <= 0 OrElse authority.Actor <> actor Then Return False
        If headerValues IsNot Nothing Then
            For Each key In {"FatoraID", "DocumentType"}
                Dim supplied As Object = Nothing
                If headerValues.TryGetValue(key, supplied) AndAlso supplied IsNot Nothing AndAlso supplied IsNot DBNull.Value AndAlso
                   source.Table.Columns.Contains(key) AndAlso
                   Convert.ToInt64(supplied, CultureInfo.InvariantCulture) <> Convert.ToInt64(source(key), CultureInfo.InvariantCulture) Then Return False
            Next
        End If
        If reviewRecipientUserNo > 0 Then
            Using command As New SqlCommand("SELECT COUNT(*) FROM dbo.TblUser WITH(HOLDLOCK) WHERE UserNo=@user", con, tx)
                command.Parameters.Add("@user", SqlDbType.BigInt).Value = reviewRecipientUserNo
                If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) <> 1 Then Return False
            End Using
        End If
        Return authority.AllowsManufacturingCorrection(con, tx, source, target, Nothing, Nothing, stage, Not deleting)
    End Function
End Class
