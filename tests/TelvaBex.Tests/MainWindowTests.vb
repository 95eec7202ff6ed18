Imports System.Reflection
Imports System.Windows.Forms
Imports TelvaBex

' The main window's ribbon and workspace catalog. Its Load needs the program settings row from the
' database and ends the process without it, so the window gets its handle without being shown.
Public Class MainWindowTests

    Private Shared Function Inside(root As Control) As IEnumerable(Of Control)
        Return root.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Inside(c)))
    End Function

    <Fact>
    Public Sub RibbonShowsItsPagesAndAClickOnAShownItemRunsItsHandler()
        Using main As New FrmMain()
            Dim ribbonWithoutLoad = main.Ribbon.Handle
            Dim tabs = main.Ribbon.Controls.OfType(Of TabControl)().Single()
            Assert.Equal(main.Ribbon.Pages.Where(Function(p) p.Visible).Select(Function(p) p.Text),
                         tabs.TabPages.Cast(Of TabPage)().Select(Function(t) t.Text))
            Dim shown = Inside(tabs).OfType(Of ToolStrip)().SelectMany(Function(s) s.Items.Cast(Of ToolStripItem)()).
                Single(Function(i) i.Name = "BarLogout")
            Assert.Equal("تسجيل الخروج", shown.Text)
            Assert.Equal(ToolStripItemPlacement.Main, shown.Placement)
            Assert.Equal({"تسجيل الخروج"}, Noting(main, AddressOf shown.PerformClick))
        End Using
    End Sub

    <Fact>
    Public Sub PermissionLayoutListsTheSettingsCommandsDisabledAndOnlyForADetachedWindow()
        Using main As New FrmMain()
            Dim layout = GetType(FrmMain).GetMethod("GetWorkspacePermissionLayout", BindingFlags.Instance Or BindingFlags.NonPublic)
            Dim modules = CType(layout.Invoke(main, Nothing), List(Of VelratoWorkspaceModuleDefinition))
            Dim settings = modules.Single(Function(m) m.Key = "Settings").Groups.SelectMany(Function(g) g.Commands)
            Assert.Equal("التحديثات", settings.Single(Function(c) c.Key = "BarUpdate").Caption)
            Assert.DoesNotContain(modules.SelectMany(Function(m) m.Groups).SelectMany(Function(g) g.Commands), Function(c) c.Enabled)
            Dim windowWithoutLoad = main.Handle
            Assert.IsType(Of InvalidOperationException)(Assert.Throws(Of TargetInvocationException)(Sub() layout.Invoke(main, Nothing)).InnerException)
        End Using
    End Sub

    ' The main window as a refused licence leaves it (hidden, no one signed in) closes without the exit questions,
    ' so closing the company screen ends the program.
    <Fact>
    Public Sub AMainWindowNoOneIsSignedIntoClosesWithoutAsking()
        Dim finalExit = VelratoStartupCoordinator.IsFinalExitRequested
        ' (a window another test left open would count as asked)
        For Each open In Application.OpenForms.Cast(Of Form)().ToList() : open.Close() : Next
        Try
            Using main As New FrmMain()
                Dim windowWithoutLoad = main.Handle, cancelled = True
                AddHandler main.FormClosing, Sub(sender, e) cancelled = e.Cancel
                Assert.Empty(Noting(main, AddressOf main.Close))
                Assert.False(cancelled)
            End Using
        Finally
            VelratoStartupCoordinator.IsFinalExitRequested = finalExit
        End Try
    End Sub

    ' A branch profile is kept on this machine and the company answers the connection check: the
    ' main window asks nothing about working on the branch.
    <Fact>
    Public Sub AHealthyConnectionCheckDoesNotOfferToWorkOnTheBranch()
        Dim root = IO.Path.Combine(IO.Path.GetTempPath(), "branch-" & Guid.NewGuid().ToString("N")), asked As New List(Of String)
        Environment.SetEnvironmentVariable("VELRATO_BRANCH_PROFILE_ROOT", root)
        VelratoOfflineDialogs.TestAskOne = Function(caption, text)
                                               asked.Add(caption)
                                               Return False
                                           End Function
        Try
            ' The service writes the shared profile file (the program's own save sets Windows folder rights).
            Service.VelratoBranchProfileStore.Save(New Service.VelratoBranchLocalProfile With {.CompanyDatabase = "Shop", .Server = "srv", .Database = "ShopLocal"}, "")
            Using main As New FrmMain()
                Dim windowWithoutLoad = main.Handle
                Dim signedIn = GetType(FrmMain).GetField("AuthenticatedSessionInitialized", BindingFlags.Instance Or BindingFlags.NonPublic)
                signedIn.SetValue(main, True)
                GetType(FrmMain).GetMethod("BranchFallbackProbe", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(main, {True, Nothing})
                Application.DoEvents()
                signedIn.SetValue(main, False)
            End Using
            Assert.Empty(asked)
        Finally
            VelratoOfflineDialogs.TestAskOne = Nothing
            Service.VelratoBranchProfileStore.Remove("Shop")
            Environment.SetEnvironmentVariable("VELRATO_BRANCH_PROFILE_ROOT", Nothing)
            If IO.Directory.Exists(root) Then IO.Directory.Delete(root, True)
        End Try
    End Sub
End Class
