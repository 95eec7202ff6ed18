' When a reference mode is active and refuses this screen, the form closes itself during load, and
' the shown, activated, closing and closed overrides then skip their base handling. Otherwise
' every lifecycle step runs normally. The public properties hold a selected ID and a set of
' temporary values for callers to read or set.
Partial Public Class FrmEsalHajez
    Inherits DevExpress.XtraEditors.XtraForm

    Protected Overrides Sub OnLoad(e As EventArgs)
        If SilaReferenceMode.Active AndAlso SilaReferenceMode.RefuseScreen(Me) Then
            ' The flag is set before Close so the closing and closed overrides that Close triggers
            ' already see it and skip the base handlers.
            _referenceRefused = True
            MyBase.Close()
            Return
        End If

        ' Reached only when the screen is not refused, so the Load event is raised only for
        ' screens that stay open.
        MyBase.OnLoad(e)
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        If _referenceRefused Then Return
        MyBase.OnShown(e)
    End Sub

    Protected Overrides Sub OnActivated(e As EventArgs)
        If _referenceRefused Then Return
        MyBase.OnActivated(e)
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        If _referenceRefused Then Return
        MyBase.OnFormClosing(e)
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        If _referenceRefused Then Return
        MyBase.OnFormClosed(e)
    End Sub

    Public Property SelectedEsalID As Long
    Public Property TempTreeID As Long
    Public Property TempAlqema As Decimal
    Public Property TempAlkasm As Decimal
    Public Property TempNote As String
    Public Property TempFatoraID As Long
    Public Property TempFatoraMasrofID As Long
    Public Property TempFatoraType As Long
    Public Property TempCurrID As Long
    Public Property TempCurrName As String
    Public Property TempCurrSarf As Decimal

End Class
