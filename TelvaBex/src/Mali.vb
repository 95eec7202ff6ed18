Imports System.Data.SqlClient

''' <summary>
''' Account balances read straight from the journal on a connection the caller gives, so they can
''' be computed off the UI thread.
''' </summary>
Friend NotInheritable Class Mali

    ''' <summary>Which journal lines count toward a balance.</summary>
    Friend Enum TreeInitMode
        ''' <summary>Posted and waiting lines.</summary>
        All
        ''' <summary>Posted lines only (DocumentWait is not 1).</summary>
        SahehOnly
    End Enum

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The account's balance in one currency (Currma - Currda) at the end of toDate: the opening
    ''' before fromDate plus the movement up to toDate. A currency of 0 means the system currency.
    ''' </summary>
    Friend Shared Function MaliCurrTree(currencyID As Long, treeID As Long, sysCurrencyID As Long, fromDate As Date, toDate As Date, mode As TreeInitMode, source As String) As Decimal
        If fromDate.Date > toDate.Date Then Throw New ArgumentException("تاريخ البداية يجب ألا يكون بعد تاريخ النهاية.")
        Dim sql = "SELECT ISNULL(SUM(ISNULL(q.Currma,0)-ISNULL(q.Currda,0)),0) FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID " &
                  "WHERE q.TreeID=@TreeID AND q.CurrID=@CurrID AND q.Del<>1 AND n.DocumentDate<DATEADD(day,1,@ToDate)" &
                  If(mode = TreeInitMode.SahehOnly, " AND q.DocumentWait<>1", "")
        Using connection As New SqlConnection(source), command As New SqlCommand(sql, connection)
            command.Parameters.Add("@TreeID", SqlDbType.BigInt).Value = treeID
            command.Parameters.Add("@CurrID", SqlDbType.BigInt).Value = If(currencyID > 0, currencyID, sysCurrencyID)
            command.Parameters.Add("@ToDate", SqlDbType.Date).Value = toDate.Date
            connection.Open()
            Return Convert.ToDecimal(command.ExecuteScalar())
        End Using
    End Function
End Class
