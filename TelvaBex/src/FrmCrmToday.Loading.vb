''' <summary>The failure path the background loaders of FrmCrmToday call on the UI thread.</summary>
Partial Public Class FrmCrmToday

    ''' <summary>
    ''' Puts the message in the status bar, shows the error dialog, then offers to run the loader
    ''' again.
    ''' </summary>
    Private Sub CommandFailed(ByVal ex As Exception, ByVal message As String, ByVal retry As System.Action)
        StatusLabel.Text = message
        FrmVelratoErrorDetails.ShowFailureWithSeverity(message, ex, NameOf(FrmCrmToday), Me, ex.Message, System.Windows.Forms.MessageBoxIcon.Error, "")
        If retry IsNot Nothing AndAlso DevExpress.XtraEditors.XtraMessageBox.Show(Me, "هل تريد إعادة المحاولة؟", message, MessageBoxButtons.RetryCancel, MessageBoxIcon.Question) = DialogResult.Retry Then retry()
    End Sub

    ''' <summary>The first load of the day's work, run once the window is shown so the refresh timer can start.</summary>
    Private Sub LoadWhenShown()
        LoadData()
    End Sub

    ''' <summary>Shows one field day's visits and their summary line.</summary>
    Private Sub FillRoute(route As DataTable)
        RouteGrid.DataSource = route
        FormatExtraGrid(RouteView)
        RouteSummary.Text = RouteSummaryText(route)
        UpdateActions()
    End Sub

End Class
