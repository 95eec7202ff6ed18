Imports DevExpress.XtraEditors
Imports System.Data.SqlClient

''' <summary>
''' The customer account linked to a CRM record: its caption, its balance per currency (for
''' users allowed to see amounts and account movements) and its latest sales documents.
''' </summary>
Public Class FrmCrmAccount
    Public Property accountId As Long

    Private Sub FrmCrmAccount_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Throws when the account is outside the user's scope, before anything is read.
            LabelAccount.Text = SilaCrmDesktop.AccountCaption(accountId)
            Text = LabelAccount.Text
            Using c As New SqlConnection(OBJ.SQLconn.ConnectionString)
                c.Open()
                If CanSeeBalances() Then
                    GridBalances.DataSource = SilaCrmService.Table(c, Nothing, "SELECT c.CurrName, SUM(r.TreeCurrMelsavel) AS Balance FROM dbo.TblTreeMelsavel r LEFT JOIN dbo.TblCurrency c ON c.CurrID=r.CurrID WHERE r.TreeID=@tree GROUP BY r.CurrID, c.CurrName", "@tree", accountId)
                Else
                    GridBalances.Visible = False
                End If
                GridDocuments.DataSource = SilaCrmService.Table(c, Nothing, "SELECT TOP(500) f.FatoraID, s.SheetName, f.DocumentNo, f.DocumentDate, f.FatoraAlsafy FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.TreeID=@tree AND ISNULL(f.Del,0)<>1" & VelratoSalesWorkspaceDataService.RelatedInvoiceAccessFilter("f") & " ORDER BY f.DocumentDate DESC", "@tree", accountId)
            End Using
        Catch ex As UnauthorizedAccessException
            XtraMessageBox.Show(ex.Message, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            BeginInvoke(New MethodInvoker(AddressOf Close))
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر تحميل الحساب.", ex, "FrmCrmAccount.Load", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Shared Function CanSeeBalances() As Boolean
        If Not VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts() Then Return False
        Try
            SilaCrmDesktop.DemandPermission("BarTreeHaraka")
            Return True
        Catch ex As UnauthorizedAccessException
            Return False
        End Try
    End Function
End Class
