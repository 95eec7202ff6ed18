' Loads into GridControl2 the non-deleted TblFatora rows linked through TblEsalAndFatora to the
' receipt number and document type typed on the form, and approves a receipt before printing it.
' FillGrid uses the shared EsalGridLoadVersion counter so that only the latest of several
' overlapping loads reaches the grid.
Imports System.Threading

Partial Public Class FrmEsal
    Inherits DevExpress.XtraEditors.XtraForm

    Public Async Sub FillGrid()
        Dim esalNumber = OBJ.ToDec(EsalID.Text)
        Dim docType = OBJ.ToDec(DocumentType.Text)

        Dim strSql As Object
        ' A zero or unparsable number or type clears the grid; bumping the version makes any load
        ' still in flight drop its result.
        If esalNumber = 0 OrElse docType = 0 Then
            Interlocked.Increment(EsalGridLoadVersion)
            GridControl2.DataSource = Nothing
            Return
        End If

        ' Each load keeps its own version number to compare against once the query returns.
        Dim loadVersion = Interlocked.Increment(EsalGridLoadVersion)
        strSql = "SELECT b.IDNumber, *, " &
                         "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID) AS TreeName, " &
                         "(SELECT UserName FROM TblUser WHERE UserNo=a.SaveUser) AS UserName, " &
                         "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_Mandob) AS TreeName_Mandob, " &
                         "(SELECT ShippingComName FROM TblShippingCompany WHERE ShippingComID=a.ShippingComID) AS ShippingComName " &
                         "FROM TblFatora a JOIN TblEsalAndFatora b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.FatoraDocumentType) " &
                         " WHERE (b.EsalID=" & esalNumber & " AND b.EsalDocumentType=" & docType & ")  " &
                         "AND   a.Del<>1 " &
                        " ORDER BY a.FatoraID DESC"

        Try
            Dim dtEsal As DataTable = Await VelratoReadOnlyDataLoader.ExecuteDataTableAsync(strSql, 30, CancellationToken.None)
            ' If the form has closed or a later FillGrid has raised the counter, this older result
            ' is dropped instead of overwriting newer rows.
            If IsDisposed OrElse loadVersion <> EsalGridLoadVersion Then
                Return
            End If

            ' IsBindingEsalGrid marks the rebinding, and the Finally block ends the data update
            ' and clears the flag even if assigning DataSource throws.
            IsBindingEsalGrid = True
            GridView2.BeginDataUpdate()
            Try
                GridControl2.DataSource = dtEsal
            Finally
                GridView2.EndDataUpdate()
                IsBindingEsalGrid = False
            End Try
        Catch ex As Exception
            If Not IsDisposed Then
                FrmVelratoErrorDetails.ShowFailure("تعذر عرض البيانات. أعد فتح الشاشة ثم حاول مرة أخرى.", ex, "FrmEsal.FillGrid", Me, "", "")
            End If
        End Try

    End Sub


    Private Async Sub ApproveThenPrint()
        Try
            ' The lambdas pass the current receipt number, user and pending-save state; printing
            ' runs only when approval returns True.
            If Not Await SilaReceiptLifecycle.ApproveBeforePrintAsync(Me, Function() CLng(OBJ.ToDec(EsalID.Text)), Function() UserNo, Function() FastSaveGate.Pending) Then
                Return
            End If
            PrintAfterShortcut()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure("تعذر اعتماد الإيصال وطباعته.", ex, "FrmEsal.ApproveThenPrint", Me, "", "")
        End Try
    End Sub

End Class
