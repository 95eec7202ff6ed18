' Drives screens through their own event wiring. Each test binds a DataTable built in the test, or
' shows a form, and then fires a click or a cell format. It then checks the display text, the
' colour, the windows opened or the event raised. Controls are found by name through Find, so the
' tests depend on those names staying unique.
Imports System.Drawing
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports TelvaBex

' Events of the statements, stock count, sync desk and workspace home reach the handlers that their names call for.
Public Class ScreenEventTests
    ''' <summary>
    ''' Searches the whole control tree. Single throws when the name matches no control or more than
    ''' one, so a renamed or duplicated control fails at lookup instead of at an assertion.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(parent As Control, name As String) As T
        Return CType(parent.Controls.Find(name, True).Single(), T)
    End Function

    <Fact>
    Public Sub StatementNotesShowTheNotApplicableReasonAfterTheText()
        Dim notes As New DataTable()
        notes.Columns.Add("NoteText") : notes.Columns.Add("IsNotApplicable", GetType(Boolean)) : notes.Columns.Add("NotApplicableReason")
        notes.Rows.Add("Leases", True, "none held")
        notes.Rows.Add("Cash", False, "")
        ' Not shown: opening reads the periods from the company's database.
        Using form As New FrmFinancialStatements()
            Dim grid = Find(Of GridControl)(form, "GridNotes")
            grid.DataSource = notes
            Dim view = CType(grid.MainView, GridView)
            ' The row flagged not applicable shows its text, a separator and its reason. The row
            ' with False keeps the bare text.
            Assert.Equal("Leases - لا ينطبق: none held", view.GetRowCellDisplayText(0, "NoteText"))
            Assert.Equal("Cash", view.GetRowCellDisplayText(1, "NoteText"))
        End Using
    End Sub

    <Fact>
    Public Sub StockCountShowsAShortageInRed()
        Dim lines As New DataTable()
        lines.Columns.Add("DiffUnit", GetType(Decimal)) : lines.Columns.Add("JardDone", GetType(Decimal))
        lines.Rows.Add(-2D, 1D)
        ' Not shown: opening loads the store's items from the company's database.
        Using form As New FrmItemJardMemo()
            Dim grid = Find(Of GridControl)(form, "GridControl1")
            grid.DataSource = lines
            Dim cells = grid.Controls.OfType(Of DataGridView)().Single()
            Dim colour As Color
            ' The handler records only the fore colour chosen for the difference column.
            AddHandler cells.CellFormatting, Sub(s, e) If cells.Columns(e.ColumnIndex).Name = "colDiffUnit" Then colour = e.CellStyle.ForeColor
            ' Reading FormattedValue raises CellFormatting for this cell, and that is what fills
            ' colour. The value read is not checked; the DiffUnit of -2 is the shortage.
            Dim shown = cells.Rows(0).Cells("colDiffUnit").FormattedValue
            Assert.Equal(Color.Firebrick, colour)
        End Using
    End Sub

    <Fact>
    Public Sub SyncDeskStopAsksBeforeStoppingTheFocusedDevice()
        Dim devices As New DataTable()
        devices.Columns.Add("DeviceKey", GetType(Guid)) : devices.Columns.Add("DeviceCode", GetType(Integer))
        devices.Columns.Add("IsDesktop") : devices.Columns.Add("Stopped")
        devices.Rows.Add(Guid.NewGuid(), 5, "True", "False")
        Using desk As New FrmSilaSyncCenter()
            ' The single device row is bound after the desk is shown, so it is the focused device
            ' when stop is pressed.
            Noting(desk, AddressOf desk.Show)
            Find(Of GridControl)(desk, "DevicesGrid").DataSource = devices
            ' The rail shows the device commands to a user who manages the desk.
            Dim stopButton = Find(Of SimpleButton)(desk, "StopDeviceButton")
            stopButton.Visible = True : stopButton.Enabled = True
            ' The click must open exactly one window, with the expected title.
            Assert.Equal({"إيقاف الجهاز"}, Noting(desk, AddressOf stopButton.PerformClick))
        End Using
    End Sub

    <Fact>
    Public Sub HomeWarningsButtonAsksForTheWarnings()
        Using host As New Form(), home As New UcSilaWorkspaceHome() With {.Dock = DockStyle.Fill}
            host.Controls.Add(home)
            host.Show()
            home.SetAlertCounts(2, 0, 0)
            Dim asked = 0
            ' Counting raises instead of setting a flag shows that one click raises
            ' WarningRequested once, not twice.
            AddHandler home.WarningRequested, Sub() asked += 1
            Find(Of SimpleButton)(home, "btnWarnings").PerformClick()
            Assert.Equal(1, asked)
        End Using
    End Sub
End Class
