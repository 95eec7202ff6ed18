Imports System.Reflection
Imports System.Windows.Forms
Imports DevExpress.XtraBars
Imports TelvaBex

' Events of the main screens reach the handlers that their names call for.
Public Class EventJoinMainTests
    ''' <summary>A key as the keyboard delivers it to the form (under Xvfb no window takes focus).</summary>
    Private Shared Sub PressKey(target As Control, keyData As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, {New KeyEventArgs(keyData)})
    End Sub

    <Fact>
    Public Sub LoginRefusesTheCloseThatAltF4Starts()
        Using login As New FrmLogin() With {.ReturnToCompanySelectionOnCancel = True}
            Dim windowWithoutLoad = login.Handle
            PressKey(login, Keys.Alt Or Keys.F4)
            login.Close()
            Assert.False(login.IsDisposed)
            login.Close()
            Assert.True(login.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub ReceiptsCardSettlementAsksForTheCardSettlement()
        Using receipts As New FrmWorkspaceReceipts()
            Dim asked As String = Nothing
            AddHandler receipts.TaswyaRequested, Sub(owner, taswyaType, title) asked = taswyaType
            Dim ribbon = CType(receipts.Controls.Find("ribbonReceiptCommands", True).Single(), DevExpress.XtraBars.Ribbon.RibbonControl)
            ribbon.Items.Cast(Of BarItem)().Single(Function(i) i.Name = "barSettlementCard").PerformClick()
            Assert.Equal("QaidTaswyaCard", asked)
        End Using
    End Sub
End Class
