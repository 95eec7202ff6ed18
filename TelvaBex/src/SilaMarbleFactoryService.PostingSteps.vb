Imports System.Data.SqlClient

' The marble steps the invoice posting runs inside its own save transaction.
Partial Public NotInheritable Class SilaMarbleFactoryService

    ''' <summary>Sets the invoice header's marble flag inside the caller's transaction.</summary>
    Public Sub SetInvoiceHeaderHasMarbleDetails(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, hasDetails As Boolean)
        RequireTransaction(con, tx) : AssertContext()
        Execute(con, tx, "UPDATE dbo.TblFatora SET HasMarbleDetails=@flag WHERE FatoraID=@invoice AND DocumentType=@sheet",
            "@flag", If(hasDetails, 1, 0), "@invoice", invoice, "@sheet", sheet)
    End Sub

    ''' <summary>
    ''' Writes the sizes the invoice grid holds onto the invoice's live groups (a changed size raises
    ''' the group's version), then brings the technicians' wage accrual, which is worked out from
    ''' those sizes, in line with the save: a waiting save reverses it, an approved one posts it in
    ''' the base currency.
    ''' </summary>
    Public Sub ReplaceCumulativeGroups(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, waitState As Decimal,
                                       drafts As IEnumerable(Of VelratoMarbleGroupDraft), baseCurrency As Long)
        RequireTransaction(con, tx) : AssertContext()
        For Each draft In If(drafts, Enumerable.Empty(Of VelratoMarbleGroupDraft)())
            VelratoMarbleMath.ValidateGroupDimensions(draft)
            Execute(con, tx, "UPDATE dbo.TblMarbleGroup SET LengthCm=@length,WidthCm=@width,PieceCount=@count,Version=Version+1,EditUser=@user," &
                "EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time,GETDATE()) WHERE GroupID=@group AND FatoraID=@invoice AND DocumentType=@sheet AND Del=0 " &
                "AND (LengthCm<>@length OR WidthCm<>@width OR PieceCount<>@count)",
                "@length", draft.LengthCm, "@width", draft.WidthCm, "@count", draft.PieceCount, "@user", _actorID,
                "@group", draft.GroupID, "@invoice", invoice, "@sheet", sheet)
        Next
        If waitState <> 0D Then
            CancelAccrual(con, tx, invoice, sheet)
        Else
            SynchronizeAccrual(con, tx, invoice, sheet, baseCurrency)
        End If
    End Sub

    ''' <summary>
    ''' Runs the caller's probe for waste still allocated in the older form (a source line with no
    ''' production line) inside the invoice transaction. Such waste cannot be posted by this save,
    ''' so a row back refuses it; a company without the older allocation table has nothing to probe.
    ''' </summary>
    Public Sub InvokeWasteTranslationProbe(con As SqlConnection, tx As SqlTransaction, probeSql As String)
        RequireTransaction(con, tx) : AssertContext()
        If Scalar(con, tx, "SELECT OBJECT_ID(N'dbo.TblMarbleWasteAllocation',N'U')") Is DBNull.Value Then Return
        Dim found = Scalar(con, tx, probeSql)
        If found IsNot Nothing AndAlso found IsNot DBNull.Value Then
            Throw New InvalidOperationException("في الفاتورة هدر رخام مسجّل بالطريقة السابقة دون سطر إنتاج؛ راجع توزيع الهدر قبل الحفظ.")
        End If
    End Sub

End Class
