' Tests EvnolorLibalary's list, field-parsing, control and database helpers. The database tests
' need a reachable SQL Server at 127.0.0.1. For each one, ScratchDatabase drops and recreates a
' named database through master and runs a setup script, and Read or StoredQuantities then query
' what was stored. Grid tests feed detail rows from either a WinForms DataGridView or a DevExpress
' GridView. The scratch database names are reused: dbPrivaFenGrid and dbPrivaFenSave each serve
' two tests, so each recreation wipes what the earlier test left.
Imports PrivaFen.MainLibalary

Public Class ListTests

    ''' <summary>
    ''' Key "a" appears twice; only its first row (V=1) survives, and the row order is kept.
    ''' </summary>
    <Fact>
    Public Sub RemoveDuplicateRowsKeepsTheFirstOfEachKey()
        Dim table As New DataTable()
        table.Columns.Add("K")
        table.Columns.Add("V")
        table.Rows.Add("a", "1")
        table.Rows.Add("b", "2")
        table.Rows.Add("a", "3")
        Dim result = New EvnolorLibalary().RemoveDuplicateRows(table, "K")
        ' Cast is needed because DataRowCollection is not a generic sequence.
        Assert.Equal({"1", "2"}, result.Rows.Cast(Of DataRow).Select(Function(row) CStr(row("V"))))
    End Sub

    <Fact>
    Public Sub GetIndexOfItemFindsAnItemByItsDisplayText()
        ' Items are MyList1 objects; GetIndexOfItem matches the first argument given to MyList1,
        ' giving index 1 for "two" and -1 when nothing matches.
        Dim combo As New DevExpress.XtraEditors.ComboBoxEdit()
        combo.Properties.Items.Add(New EvnolorLibalary.MyList1("one", "1"))
        combo.Properties.Items.Add(New EvnolorLibalary.MyList1("two", "2"))
        Dim library As New EvnolorLibalary()
        Assert.Equal(1, library.GetIndexOfItem(combo, "two"))
        Assert.Equal(-1, library.GetIndexOfItem(combo, "three"))
    End Sub

    <Fact>
    Public Sub LegacyFieldTextBecomesNamedValues()
        ' Spaces around names and values are trimmed, and the trailing comma adds no empty entry.
        Dim values = EvnolorLibalary.ParseLegacyFieldValues("Name = Ali, Qty=3,")
        Assert.Equal({"Name", "Qty"}, values.Select(Function(item) item.Key))
        Assert.Equal({"Ali", "3"}, values.Select(Function(item) CStr(item.Value)))
    End Sub

    <Fact>
    Public Sub RepeatedOrBadFieldNamesAreRefused()
        ' Names compare without regard to case, so A and a count as a repeat; a name containing a
        ' space is a format error.
        Assert.Throws(Of ArgumentException)(Function() EvnolorLibalary.ParseLegacyFieldValues("A=1,a=2"))
        Assert.Throws(Of FormatException)(Function() EvnolorLibalary.ParseLegacyFieldValues("A B=1"))
    End Sub

    <Fact>
    Public Sub ApplyFieldValuesFillsTheRowAndRefusesAReadOnlyColumn()
        Dim table As New DataTable()
        table.Columns.Add("Qty", GetType(Integer))
        ' Columns.Add returns the new column, so ReadOnly is set on Code in the same statement.
        table.Columns.Add("Code").ReadOnly = True
        Dim row = table.NewRow()
        ' Qty takes the Integer 3, while the read-only Code column is refused with
        ' ArgumentException.
        EvnolorLibalary.ApplyFieldValues(row, {New KeyValuePair(Of String, Object)("Qty", 3)})
        Assert.Equal(3, row("Qty"))
        Assert.Throws(Of ArgumentException)(Sub() EvnolorLibalary.ApplyFieldValues(row, {New KeyValuePair(Of String, Object)("Code", "x")}))
    End Sub

    <Fact>
    Public Sub ClearControlsEmptiesOnlyTheTaggedControls()
        ' The tagged box sits inside a panel, so ClearControls has to reach child controls; the
        ' untagged box on the form keeps its text.
        Dim panel As New Panel()
        Dim tagged As New TextBox With {.Tag = "CLEAR", .Text = "x"}
        Dim kept As New TextBox With {.Text = "y"}
        panel.Controls.Add(tagged)
        Using form As New Form()
            form.Controls.AddRange({panel, kept})
            ' Call is needed because a VB statement cannot begin with New.
            Call New EvnolorLibalary().ClearControls(form, "CLEAR")
        End Using
        Assert.Equal("", tagged.Text)
        Assert.Equal("y", kept.Text)
    End Sub

    ' A database of the SQL Server replacement (start.sh's SQLSERVER_PORT where one is set).
    Private Shared Function StandIn(database As String) As String
        ' The port is appended after a comma only when SQLSERVER_PORT is set. Pooling=false closes
        ' each connection fully when its Using ends, so a later DROP DATABASE meets no pooled
        ' connection.
        Return "Data Source=127.0.0.1" & If(Environment.GetEnvironmentVariable("SQLSERVER_PORT") Is Nothing, "", "," & Environment.GetEnvironmentVariable("SQLSERVER_PORT")) & ";Initial Catalog=" & database & ";User ID=sa;Password=Telva.Local1;Pooling=false;"
    End Function

    ' A new database on the SQL Server replacement, made by the script.
    Private Shared Function ScratchDatabase(name As String, script As String) As String
        ' The name goes in as a parameter and QUOTENAME brackets it. The dynamic SQL drops an
        ' existing database of that name before creating it, so every run starts empty.
        Using c As New SqlClient.SqlConnection(StandIn("master")), cmd As New SqlClient.SqlCommand("DECLARE @q nvarchar(300)=QUOTENAME(@n),@s nvarchar(max); SET @s=CASE WHEN DB_ID(@n) IS NULL THEN N'' ELSE N'DROP DATABASE '+@q+N'; ' END+N'CREATE DATABASE '+@q; EXEC(@s);", c)
            cmd.Parameters.AddWithValue("@n", name)
            c.Open()
            cmd.ExecuteNonQuery()
        End Using
        Dim cs = StandIn(name)
        ' The setup script runs as one batch in the newly created database.
        Using c As New SqlClient.SqlConnection(cs), cmd As New SqlClient.SqlCommand(script, c)
            c.Open()
            cmd.ExecuteNonQuery()
        End Using
        Return cs
    End Function

    Private Shared Function Read(cs As String, sql As String) As String
        Using c As New SqlClient.SqlConnection(cs), cmd As New SqlClient.SqlCommand(sql, c)
            c.Open()
            ' Convert.ToString turns a DBNull or null scalar into an empty string, so an empty
            ' table yields "" rather than throwing.
            Return Convert.ToString(cmd.ExecuteScalar())
        End Using
    End Function

    <Fact>
    Public Sub UpdateThroughTheGridReplacesTheLinesThatTheRecordAlreadyHas()
        ' Order 7 starts with one line of Qty 1, and the grid holds lines of 4 and 5. Replacing
        ' gives 2 lines summing to 9, while appending would give 3 lines summing to 10.
        Dim cs = ScratchDatabase("dbPrivaFenUpdateLines", "CREATE TABLE TblOrder (OrderID int PRIMARY KEY, Note nvarchar(50)); CREATE TABLE TblOrderLine (OrderID int, Qty int); INSERT INTO TblOrder VALUES (7, N'x'); INSERT INTO TblOrderLine VALUES (7, 1);")
        Dim library As New EvnolorLibalary With {.SQLconn = New SqlClient.SqlConnection(cs)}
        ' With the new-entry row off, the grid holds exactly the two lines added below.
        Dim grid As New DataGridView With {.AllowUserToAddRows = False}
        grid.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "ColOrder", .DataPropertyName = "OrderID"})
        grid.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "ColQty", .DataPropertyName = "Qty"})
        grid.Rows.Add(7, 4)
        grid.Rows.Add(7, 5)
        Dim order = "TblOrder"
        ' TblOrder and its key fill the repeated master slots; only the last table, TblOrderLine,
        ' is taken from the grid. An empty string means success.
        Assert.Equal("", library.UpdateRowMultiTable(order, order, order, order, order, order, "TblOrderLine", "OrderID", "OrderID", "OrderID", "OrderID", "OrderID", "OrderID", "OrderID",
                                                     "7", "7", "7", "7", "7", "7", "7", New Panel(), LastTable_IS_DGV:=True, GridView:=grid))
        Assert.Equal("2", Read(cs, "SELECT COUNT(*) FROM TblOrderLine"))
        Assert.Equal("9", Read(cs, "SELECT SUM(Qty) FROM TblOrderLine WHERE OrderID = 7"))
    End Sub

    <Fact>
    Public Sub DeleteByANameWithAnApostropheDeletesThatRowOnly()
        ' The doubled quote in the script stores a single apostrophe; the delete must remove that
        ' row and leave Other.
        Dim cs = ScratchDatabase("dbPrivaFenDeleteName", "CREATE TABLE TblCustomer (Name nvarchar(50)); INSERT INTO TblCustomer VALUES (N'Dar Al-Ma''arif'); INSERT INTO TblCustomer VALUES (N'Other');")
        Dim library As New EvnolorLibalary With {.SQLconn = New SqlClient.SqlConnection(cs)}
        Assert.Equal("", library.DeleteRowByTableName("TblCustomer", "Name", "Dar Al-Ma'arif", Nothing, True))
        Assert.Equal("1", Read(cs, "SELECT COUNT(*) FROM TblCustomer"))
        Assert.Equal("Other", Read(cs, "SELECT Name FROM TblCustomer"))
    End Sub

    Private Shared Function NewGridDatabase() As EvnolorLibalary
        ' Line's key is (HeadId, Qty), so old and new lines with different quantities could
        ' coexist; only the replacement removes Qty 5.
        Dim cs = ScratchDatabase("dbPrivaFenGrid", "CREATE TABLE Head (HeadId int NOT NULL PRIMARY KEY, HeadName nvarchar(50) NULL); " &
            "CREATE TABLE Line (HeadId int NOT NULL, Qty int NOT NULL, PRIMARY KEY (HeadId, Qty)); " &
            "INSERT INTO Head (HeadId, HeadName) VALUES (1, N'a'); INSERT INTO Line (HeadId, Qty) VALUES (1, 5)")
        Return New EvnolorLibalary With {.SQLconn = New SqlClient.SqlConnection(cs)}
    End Function

    Private Shared Function StoredQuantities(ByVal library As EvnolorLibalary) As Integer()
        Dim table As New DataTable()
        ' Ordering by Qty lets the array be compared in a fixed order; the adapter opens its own
        ' connection from the string.
        Using adapter As New SqlClient.SqlDataAdapter("SELECT Qty FROM Line WHERE HeadId = 1 ORDER BY Qty", library.SQLconn.ConnectionString)
            adapter.Fill(table)
        End Using
        Return table.Rows.Cast(Of DataRow).Select(Function(row) CInt(row("Qty"))).ToArray()
    End Function

    <Fact>
    Public Sub GridModeUpdateReplacesTheStoredDetailLines()
        Dim library = NewGridDatabase()
        Dim panel As New Panel()
        ' The text box is named after Head's HeadName column.
        panel.Controls.Add(New TextBox With {.Name = "HeadName", .Text = "b"})
        Dim grid As New DataGridView()
        grid.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "colHead", .DataPropertyName = "HeadId"})
        grid.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "colQty", .DataPropertyName = "Qty"})
        grid.Rows.Add(1, 7)
        grid.Rows.Add(1, 8)
        Dim result = library.UpdateRowMultiTable("Head", "Head", "Head", "Line", "HeadId", "HeadId", "HeadId", "HeadId", "1", "1", "1", "1", panel,
                                                 LastTable_IS_DGV:=True, GridView:=grid)
        Assert.Equal("", result)
        ' {7, 8} rather than {5, 7, 8} shows the stored line of Qty 5 was removed.
        Assert.Equal({7, 8}, StoredQuantities(library))
    End Sub

    <Fact>
    Public Sub GridModeUpdateStoresTheCellValueOfAFormattedColumn()
        Dim library = NewGridDatabase()
        Dim lines As New DataTable()
        lines.Columns.Add("HeadId", GetType(Integer))
        lines.Columns.Add("Qty", GetType(Integer))
        lines.Rows.Add(1, 1500)
        Dim view As New DevExpress.XtraGrid.Views.Grid.GridView()
        view.Columns.AddField("HeadId")
        Dim qty = view.Columns.AddField("Qty")
        qty.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        ' n0 adds group separators to the shown text, for example 1,500 in English cultures;
        ' storing 1500 shows the raw cell value is saved, not the display text.
        qty.DisplayFormat.FormatString = "n0"
        view.DataSource = lines
        Dim result = library.UpdateRowMultiTable("Head", "Line", "HeadId", "HeadId", "1", "1", New Panel(),
                                                 LastTable_IS_DGV:=True, GridView:=view)
        Assert.Equal("", result)
        Assert.Equal({1500}, StoredQuantities(library))
    End Sub

    ' Saves a master row from a text box named Id and the detail rows from the given grid, then hands back the
    ' result and the stored detail rows.
    Private Shared Function SaveMasterAndGrid(ByVal key As String, ByVal grid As Object, ByRef stored As DataTable) As String
        ' PfDetail.Qty allows NULL so that an empty grid cell can be stored.
        Dim cs = ScratchDatabase("dbPrivaFenSave", "CREATE TABLE PfMaster (Id nvarchar(20) NOT NULL); CREATE TABLE PfDetail (Id nvarchar(20) NOT NULL, Qty int NULL);")
        Dim panel As New Panel()
        panel.Controls.Add(New TextBox With {.Name = "Id", .Text = key})
        Dim library As New EvnolorLibalary With {.SQLconn = New SqlClient.SqlConnection(cs)}
        ' The grid is passed as Object, so both a DataGridView and a DevExpress GridView reach
        ' AddNewRowMultiTable the same way.
        Dim result = library.AddNewRowMultiTable("PfMaster", "PfDetail", "Id", "Id", key, key, panel, True, True, True, grid)
        stored = New DataTable()
        Using adapter As New SqlClient.SqlDataAdapter("SELECT Id, Qty FROM PfDetail", cs)
            adapter.Fill(stored)
        End Using
        Return result
    End Function

    <Fact>
    Public Sub SaveOnAnUnreachableServerReturnsAMessage()
        Dim library As New EvnolorLibalary()
        ' Only the connection string of the library's own SQLconn is replaced; Connect Timeout=3
        ' bounds the wait, and the failure comes back as a non-empty message rather than an
        ' exception.
        library.SQLconn.ConnectionString = "Data Source=127.0.0.1,1;Initial Catalog=master;User ID=sa;Password=Telva.Local1;Connect Timeout=3"
        Dim result = library.AddNewRowMultiTable("PfMaster", "PfDetail", "Id", "Id", "A1", "A1", New Panel())
        Assert.NotEqual("", result)
    End Sub

    <Fact>
    Public Sub GridSaveLeavesOutTheEmptyNewEntryRow()
        Dim grid As New DataGridView()
        grid.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "colId", .DataPropertyName = "Id"})
        grid.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "colQty", .DataPropertyName = "Qty"})
        grid.Rows.Add("A1", 5)
        ' The new-entry row stays on, so the grid ends with an empty row; the single stored row
        ' shows the save skipped it.
        Assert.True(grid.AllowUserToAddRows)
        Dim stored As DataTable = Nothing
        Assert.Equal("", SaveMasterAndGrid("A1", grid, stored))
        Assert.Equal({"A1"}, stored.Rows.Cast(Of DataRow).Select(Function(row) CStr(row("Id"))))
        Assert.Equal(5, stored.Rows(0)("Qty"))
    End Sub

    <Fact>
    Public Sub GridSaveStoresCellValuesAndEmptyCellsAsNull()
        Dim lines As New DataTable()
        lines.Columns.Add("Id", GetType(String))
        lines.Columns.Add("Qty", GetType(Integer))
        lines.Rows.Add("B1", 1500)
        ' DBNull in the bound table should be stored as NULL, not as 0 or an empty string.
        lines.Rows.Add("B1", DBNull.Value)
        Dim view As New DevExpress.XtraGrid.Views.Grid.GridView()
        view.DataSource = lines
        Dim stored As DataTable = Nothing
        Assert.Equal("", SaveMasterAndGrid("B1", view, stored))
        Assert.Equal(2, stored.Rows.Count)
        Assert.Single(stored.Select("Qty = 1500"))
        Assert.Single(stored.Select("Qty IS NULL"))
    End Sub

    ' The library against the SQL Server replacement's master database.
    Private Shared Function ConnectedLibrary() As EvnolorLibalary
        Return New EvnolorLibalary With {.SQLconn = New SqlClient.SqlConnection(StandIn("master"))}
    End Function

    <Fact>
    Public Sub FillDxListKeepsARowWithAnEmptyValue()
        Dim combo As New DevExpress.XtraEditors.ComboBoxEdit()
        ' The second row's V is NULL; the row is kept and its Value1 becomes an empty string.
        Assert.Equal("", ConnectedLibrary().FillDxList(combo, "SELECT N'one' AS D, N'1' AS V UNION ALL SELECT N'two', NULL", "D", "V"))
        Assert.Equal(2, combo.Properties.Items.Count)
        Assert.Equal("", CType(combo.Properties.Items(1), EvnolorLibalary.MyList1).Value1)
    End Sub

    <Fact>
    Public Sub FillMyListEmptiesTheListWhenNoRowsComeBack()
        Dim list As New ListBox()
        list.Items.Add("old")
        ' WHERE 1 = 0 returns the column with no rows, and the old item is still cleared.
        Assert.Equal("", ConnectedLibrary().FillMyList(list, "SELECT N'x' AS D WHERE 1 = 0", "D"))
        Assert.Equal(0, list.Items.Count)
    End Sub

    <Fact>
    Public Sub CheckRecordExsistPassesOnAFailingQuery()
        ' A query against a missing table lets the exception reach the caller instead of being
        ' turned into a result.
        Assert.ThrowsAny(Of Exception)(Function() ConnectedLibrary().CheckRecordExsist("SELECT 1 FROM TblNoSuchTable"))
    End Sub

End Class
