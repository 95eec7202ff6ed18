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
End Class
