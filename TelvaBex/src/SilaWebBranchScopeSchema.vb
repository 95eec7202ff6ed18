' Loads a fixed, ordered set of embedded SQL scripts and either hashes them into one stamp or runs
' them batch by batch on a caller's connection and transaction.
Option Strict On

Imports System.Data.SqlClient
Imports System.IO
Imports System.Text

Friend NotInheritable Class SilaWebBranchScopeSchema

    ''' <summary>
    ''' Order matters: ContractStamp hashes the scripts in this order and ApplyAfterWebUpgrade runs
    ''' them in it.
    ''' </summary>
    Private Shared ReadOnly Resources() As String = {
        "SilaWebNativeReadScope.sql",
        "SilaWebStockLookup.sql",
        "SilaWebFinancialScope.sql",
        "SilaWebChart.sql",
        "AiArtifactAuthority.sql",
        "SilaWebReportStudio.sql",
        "SilaWebNativeStatementShare.sql",
        "SilaWebCapturedReports.sql",
        "SilaWebShareAvailability.sql"}

    Private Sub New()

    End Sub

    Private Shared Function ReadScript(name As String) As String
        ' Resources are looked up under the TelvaBex.Database prefix; a missing one throws instead
        ' of applying a partial set.
        Using stream As Stream = GetType(SilaWebBranchScopeSchema).Assembly.GetManifestResourceStream("TelvaBex.Database." & name)
            If stream Is Nothing Then Throw New InvalidOperationException("ملفات تحديث نطاق الأرصدة غير مكتملة.")
            Using reader As New StreamReader(stream, Encoding.UTF8)
                Return reader.ReadToEnd()
            End Using
        End Using
    End Function

    Friend Shared Function ContractStamp() As String
        Dim builder As New StringBuilder()
        ' Each name and its script text go into the hash, so renaming or editing any script
        ' changes the stamp.
        For Each resource As String In Resources
            builder.Append(resource).Append(vbLf).Append(ReadScript(resource)).Append(vbLf)
        Next
        Return SilaWebRepository.ScriptHash(builder.ToString())
    End Function

    Friend Shared Sub ApplyAfterWebUpgrade(connection As SqlConnection, transaction As SqlTransaction)
        For Each resource As String In Resources
            For Each sql As String In SilaWebRepository.SplitBatches(ReadScript(resource))
                VelratoStoreRepository.Exec(connection, transaction, sql)
            Next
        Next
    End Sub

End Class
