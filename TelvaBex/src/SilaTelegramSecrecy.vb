' The refusal that the Telegram analysis and batch-print services give a reader whose document
' clearance is restricted: they read totals across all documents, secret ones included, so such a
' reader gets no answer at all. A clearance that cannot be read is treated as restricted.
Partial Friend NotInheritable Class SilaTelegramSecrecy

    Friend Const RefusalText As String = "هذا الطلب غير متاح لحسابك؛ صلاحية الاطلاع على المستندات السرية مقيدة."

    Private Sub New()
    End Sub

    ' Nothing when the reader may go on; otherwise the failure to send back.
    Friend Shared Function RestrictedReaderRefusal() As SilaProcessResult
        Dim restricted As Boolean
        Try
            ' A level of 0 or above marks a restricted reader; a negative level restricts nothing.
            restricted = SilaDocumentReaderClearance.CurrentTelegramLevel(SilaSqlExecutor.GetConnectionString()) >= 0
        Catch ex As Exception
            restricted = True
        End Try
        Return If(restricted, SilaProcessResult.CreateFailure(RefusalText, "RESTRICTED_READER"), Nothing)
    End Function
End Class
