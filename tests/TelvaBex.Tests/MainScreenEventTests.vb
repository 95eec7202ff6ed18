' Drives the main screens' timers, keys and ribbon items by reflection instead of user input, then
' checks what the handlers produced. TickAndComplete raises a timer's Tick, waits for the
' background worker that tick starts, and returns its completion arguments. The ad test caches an
' ad first and deletes it in Finally.
Imports System.Reflection
Imports System.Windows.Forms
Imports DevExpress.XtraBars
Imports TelvaBex

' Events of the main screens reach the handlers that their names call for.
Public Class MainScreenEventTests
    ''' <summary>A key as the keyboard delivers it to the form (under Xvfb no window takes focus).</summary>
    Private Shared Sub PressKey(target As Control, keyData As Keys)
        ' OnKeyDown is protected on Control, so it is invoked by reflection to reach the form's
        ' key handling without focus.
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, {New KeyEventArgs(keyData)})
    End Sub

    ''' <summary>
    ''' Raises a main-window timer's Tick and pumps messages until the worker it starts completes; the
    ''' activation server's address is emptied first, so no check leaves this machine.
    ''' </summary>
    Private Shared Function TickAndComplete(main As FrmMain, timerName As String, workerName As String) As System.ComponentModel.RunWorkerCompletedEventArgs
        GetType(FrmMain).Assembly.GetType("TelvaBex.TelvaBexModule").GetField("ServerConnectionString").SetValue(Nothing, "")
        Dim member = Function(name As String) GetType(FrmMain).GetProperty(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(main)
        Dim completed As System.ComponentModel.RunWorkerCompletedEventArgs = Nothing
        ' The handler is attached before the tick starts the worker, so even a fast completion is
        ' caught.
        AddHandler CType(member(workerName), System.ComponentModel.BackgroundWorker).RunWorkerCompleted, Sub(s, e) completed = e
        GetType(Timer).GetMethod("OnTick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(member(timerName), {EventArgs.Empty})
        ' Pumps messages for at most 20 seconds so a completion posted back to this thread can be
        ' delivered. If it never comes, completed stays Nothing and Assert.NotNull fails.
        Dim until = DateTime.UtcNow.AddSeconds(20)
        While completed Is Nothing AndAlso DateTime.UtcNow < until
            Application.DoEvents()
        End While
        Assert.NotNull(completed)
        Return completed
    End Function

    <Fact>
    Public Sub AdCheckShowsTheCachedAdInItsWindowWhereTheServerCantBeReachedOnceADayAsItAsks()
        AdStorageHelper.SaveAdToLocal(New AdInfo With {.AdID = 7, .AdType = "notification", .AdText = "عرض اليوم", .AdUrl = "", .Active = True, .ShowPerDay = 1, .StartDay = Date.Today})
        Try
            Using main As New FrmMain()
                ' The first tick must show the cached ad. The second, after that window is
                ' disposed, must show none, since the ad asks for one showing per day.
                Assert.Null(TickAndComplete(main, "Timer_CheckAd", "BackgroundWorker_AdManager").Error)
                Dim shown = Application.OpenForms.OfType(Of frmAdNotification)().Single()
                Assert.Equal("عرض اليوم", shown.Controls.Find("lblAdText", True).Single().Text)
                shown.Dispose()
                TickAndComplete(main, "Timer_CheckAd", "BackgroundWorker_AdManager")
                Assert.Empty(Application.OpenForms.OfType(Of frmAdNotification)())
            End Using
        Finally
            AdStorageHelper.DeleteCachedAd()
        End Try
    End Sub

    <Fact>
    Public Sub PermissionUpdateCheckWithoutAnActivationChangesNothing()
        Using main As New FrmMain()
            Dim completed = TickAndComplete(main, "Timer_CheckPermissionUpdate", "Background_checkPermissionUpdate")
            Assert.Null(completed.Error)
            Assert.Null(completed.Result)
        End Using
    End Sub

    <Fact>
    Public Sub LoginRefusesTheCloseThatAltF4Starts()
        Using login As New FrmLogin() With {.ReturnToCompanySelectionOnCancel = True}
            ' Reading Handle creates the window without raising Load.
            Dim windowWithoutLoad = login.Handle
            PressKey(login, Keys.Alt Or Keys.F4)
            ' After Alt+F4 this first Close is refused and the form lives on; the next Close
            ' disposes it.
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
